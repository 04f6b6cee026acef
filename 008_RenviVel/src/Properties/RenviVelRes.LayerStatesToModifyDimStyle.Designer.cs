namespace RenviVel.Properties {
    public partial class RenviVelRes {
        
        /// <summary>
        ///   查找类似 当前 的本地化字符串。
        /// </summary>
        public static string ID_LayerStates_tb_current {
            get {
                return ResourceManager.GetString("ID_LayerStates_tb_current", resourceCulture);
            }
        }
        
        /// <summary>
        ///   查找类似 (未保存) 的本地化字符串。
        /// </summary>
        public static string ID_LayerStates_tb_unsaved {
            get {
                return ResourceManager.GetString("ID_LayerStates_tb_unsaved", resourceCulture);
            }
        }
        
        /// <summary>
        ///   查找类似 图层状态管理器 的本地化字符串。
        /// </summary>
        public static string ID_LayerStates_Title {
            get {
                return ResourceManager.GetString("ID_LayerStates_Title", resourceCulture);
            }
        }
        
        /// <summary>
        ///   查找类似 未命名图层状态 的本地化字符串。
        /// </summary>
        public static string ID_LayerStates_UnnamedState {
            get {
                return ResourceManager.GetString("ID_LayerStates_UnnamedState", resourceCulture);
            }
        }
        
        /// <summary>
        ///   查找类似 yes 的本地化字符串。
        /// </summary>
        public static string ID_LayerStates_Yes {
            get {
                return ResourceManager.GetString("ID_LayerStates_Yes", resourceCulture);
            }
        }
        
        /// <summary>
        ///   查找类似 相对于(_R) 的本地化字符串。
        /// </summary>
        public static string ID_lb_RelativeTo {
            get {
                return ResourceManager.GetString("ID_lb_RelativeTo", resourceCulture);
            }
        }
        
        /// <summary>
        ///   查找类似 X&apos; 的本地化字符串。
        /// </summary>
        public static string ID_lb_x {
            get {
                return ResourceManager.GetString("ID_lb_x", resourceCulture);
            }
        }
        
        /// <summary>
        ///   查找类似 Y&apos; 的本地化字符串。
        /// </summary>
        public static string ID_lb_y {
            get {
                return ResourceManager.GetString("ID_lb_y", resourceCulture);
            }
        }
        
        /// <summary>
        ///   查找类似 Z&apos; 的本地化字符串。
        /// </summary>
        public static string ID_lb_z {
            get {
                return ResourceManager.GetString("ID_lb_z", resourceCulture);
            }
        }
        
        /// <summary>
        ///   查找类似 当前 的本地化字符串。
        /// </summary>
        public static string ID_Linetype_ButtonCurrent {
            get {
                return ResourceManager.GetString("ID_Linetype_ButtonCurrent", resourceCulture);
            }
        }
        
        /// <summary>
        ///   查找类似 反向(_)  的本地化字符串。
        /// </summary>
        public static string ID_Linetype_cb_invert {
            get {
                return ResourceManager.GetString("ID_Linetype_cb_invert", resourceCulture);
            }
        }
        
        /// <summary>
        ///   查找类似 图纸空间单位换算(_U) 的本地化字符串。
        /// </summary>
        public static string ID_Linetype_cb_pspaceunit {
            get {
                return ResourceManager.GetString("ID_Linetype_cb_pspaceunit", resourceCulture);
            }
        }
        
        /// <summary>
        ///   查找类似 详细信息 的本地化字符串。
        /// </summary>
        public static string ID_Linetype_gb_details {
            get {
                return ResourceManager.GetString("ID_Linetype_gb_details", resourceCulture);
            }
        }
        
        /// <summary>
        ///   查找类似 过滤器 的本地化字符串。
        /// </summary>
        public static string ID_Linetype_gb_filters {
            get {
                return ResourceManager.GetString("ID_Linetype_gb_filters", resourceCulture);
            }
        }
        
        /// <summary>
        ///   查找类似 外观 的本地化字符串。
        /// </summary>
        public static string ID_Linetype_HeaderAppear {
            get {
                return ResourceManager.GetString("ID_Linetype_HeaderAppear", resourceCulture);
            }
        }
        
        /// <summary>
        ///   查找类似 描述 的本地化字符串。
        /// </summary>
        public static string ID_Linetype_HeaderDescript {
            get {
                return ResourceManager.GetString("ID_Linetype_HeaderDescript", resourceCulture);
            }
        }
        
        /// <summary>
        ///   查找类似 线型 的本地化字符串。
        /// </summary>
        public static string ID_Linetype_HeaderLinetype {
            get {
                return ResourceManager.GetString("ID_Linetype_HeaderLinetype", resourceCulture);
            }
        }
        
        /// <summary>
        ///   查找类似 当前对象缩放比例(_I): 的本地化字符串。
        /// </summary>
        public static string ID_Linetype_lb_currentscale {
            get {
                return ResourceManager.GetString("ID_Linetype_lb_currentscale", resourceCulture);
            }
        }
        
        /// <summary>
        ///   查找类似 描述(_E): 的本地化字符串。
        /// </summary>
        public static string ID_Linetype_lb_descript {
            get {
                return ResourceManager.GetString("ID_Linetype_lb_descript", resourceCulture);
            }
        }
        
        /// <summary>
        ///   查找类似 全局比例因子(_G) 的本地化字符串。
        /// </summary>
        public static string ID_Linetype_lb_globalscale {
            get {
                return ResourceManager.GetString("ID_Linetype_lb_globalscale", resourceCulture);
            }
        }
        
        /// <summary>
        ///   查找类似 名称(_N): 的本地化字符串。
        /// </summary>
        public static string ID_Linetype_lb_name {
            get {
                return ResourceManager.GetString("ID_Linetype_lb_name", resourceCulture);
            }
        }
        
        /// <summary>
        ///   查找类似 当前 的本地化字符串。
        /// </summary>
        public static string ID_Linetype_tb_current {
            get {
                return ResourceManager.GetString("ID_Linetype_tb_current", resourceCulture);
            }
        }
        
        /// <summary>
        ///   查找类似 线型管理器 的本地化字符串。
        /// </summary>
        public static string ID_Linetype_Title {
            get {
                return ResourceManager.GetString("ID_Linetype_Title", resourceCulture);
            }
        }
        
        /// <summary>
        ///   查找类似 显示线宽 的本地化字符串。
        /// </summary>
        public static string ID_Lineweight_cb_display {
            get {
                return ResourceManager.GetString("ID_Lineweight_cb_display", resourceCulture);
            }
        }
        
        /// <summary>
        ///   查找类似 当前线宽 的本地化字符串。
        /// </summary>
        public static string ID_Lineweight_gb_current {
            get {
                return ResourceManager.GetString("ID_Lineweight_gb_current", resourceCulture);
            }
        }
        
        /// <summary>
        ///   查找类似 选项 的本地化字符串。
        /// </summary>
        public static string ID_Lineweight_gb_options {
            get {
                return ResourceManager.GetString("ID_Lineweight_gb_options", resourceCulture);
            }
        }
        
        /// <summary>
        ///   查找类似 比例 的本地化字符串。
        /// </summary>
        public static string ID_Lineweight_gb_scale {
            get {
                return ResourceManager.GetString("ID_Lineweight_gb_scale", resourceCulture);
            }
        }
        
        /// <summary>
        ///   查找类似 单位 的本地化字符串。
        /// </summary>
        public static string ID_Lineweight_gb_units {
            get {
                return ResourceManager.GetString("ID_Lineweight_gb_units", resourceCulture);
            }
        }
        
        /// <summary>
        ///   查找类似 英寸 的本地化字符串。
        /// </summary>
        public static string ID_Lineweight_rb_inch {
            get {
                return ResourceManager.GetString("ID_Lineweight_rb_inch", resourceCulture);
            }
        }
        
        /// <summary>
        ///   查找类似 毫米 的本地化字符串。
        /// </summary>
        public static string ID_Lineweight_rb_mm {
            get {
                return ResourceManager.GetString("ID_Lineweight_rb_mm", resourceCulture);
            }
        }
        
        /// <summary>
        ///   查找类似 当前线宽 的本地化字符串。
        /// </summary>
        public static string ID_Lineweight_tb_current {
            get {
                return ResourceManager.GetString("ID_Lineweight_tb_current", resourceCulture);
            }
        }
        
        /// <summary>
        ///   查找类似 默认线宽 的本地化字符串。
        /// </summary>
        public static string ID_Lineweight_tb_default {
            get {
                return ResourceManager.GetString("ID_Lineweight_tb_default", resourceCulture);
            }
        }
        
        /// <summary>
        ///   查找类似 最大线宽 的本地化字符串。
        /// </summary>
        public static string ID_Lineweight_tb_max {
            get {
                return ResourceManager.GetString("ID_Lineweight_tb_max", resourceCulture);
            }
        }
        
        /// <summary>
        ///   查找类似 最小线宽 的本地化字符串。
        /// </summary>
        public static string ID_Lineweight_tb_min {
            get {
                return ResourceManager.GetString("ID_Lineweight_tb_min", resourceCulture);
            }
        }
        
        /// <summary>
        ///   查找类似 线宽设置 的本地化字符串。
        /// </summary>
        public static string ID_Lineweight_Title {
            get {
                return ResourceManager.GetString("ID_Lineweight_Title", resourceCulture);
            }
        }
        
        /// <summary>
        ///   查找类似 曲面 的本地化字符串。
        /// </summary>
        public static string ID_Loft_gb_surface {
            get {
                return ResourceManager.GetString("ID_Loft_gb_surface", resourceCulture);
            }
        }
        
        /// <summary>
        ///   查找类似 端点角:  的本地化字符串。
        /// </summary>
        public static string ID_Loft_lb_endangle {
            get {
                return ResourceManager.GetString("ID_Loft_lb_endangle", resourceCulture);
            }
        }
        
        /// <summary>
        ///   查找类似 端点幅值:  的本地化字符串。
        /// </summary>
        public static string ID_Loft_lb_endmag {
            get {
                return ResourceManager.GetString("ID_Loft_lb_endmag", resourceCulture);
            }
        }
        
        /// <summary>
        ///   查找类似 起点角:  的本地化字符串。
        /// </summary>
        public static string ID_Loft_lb_startangle {
            get {
                return ResourceManager.GetString("ID_Loft_lb_startangle", resourceCulture);
            }
        }
        
        /// <summary>
        ///   查找类似 起点幅值:  的本地化字符串。
        /// </summary>
        public static string ID_Loft_lb_startmag {
            get {
                return ResourceManager.GetString("ID_Loft_lb_startmag", resourceCulture);
            }
        }
        
        /// <summary>
        ///   查找类似 草图(_D) 的本地化字符串。
        /// </summary>
        public static string ID_Loft_rb_draft {
            get {
                return ResourceManager.GetString("ID_Loft_rb_draft", resourceCulture);
            }
        }
        
        /// <summary>
        ///   查找类似 法线(_O) 的本地化字符串。
        /// </summary>
        public static string ID_Loft_rb_normal {
            get {
                return ResourceManager.GetString("ID_Loft_rb_normal", resourceCulture);
            }
        }
        
        /// <summary>
        ///   查找类似 直纹(_R) 的本地化字符串。
        /// </summary>
        public static string ID_Loft_rb_ruled {
            get {
                return ResourceManager.GetString("ID_Loft_rb_ruled", resourceCulture);
            }
        }
        
        /// <summary>
        ///   查找类似 平滑(_S) 的本地化字符串。
        /// </summary>
        public static string ID_Loft_rb_smooth {
            get {
                return ResourceManager.GetString("ID_Loft_rb_smooth", resourceCulture);
            }
        }
        
        /// <summary>
        ///   查找类似 曲面选项 的本地化字符串。
        /// </summary>
        public static string ID_Loft_Title {
            get {
                return ResourceManager.GetString("ID_Loft_Title", resourceCulture);
            }
        }
        
        /// <summary>
        ///   查找类似 管理单元格式 的本地化字符串。
        /// </summary>
        public static string ID_ManageCellStyles_Title {
            get {
                return ResourceManager.GetString("ID_ManageCellStyles_Title", resourceCulture);
            }
        }
        
        /// <summary>
        ///   查找类似 信息 的本地化字符串。
        /// </summary>
        public static string ID_Message_Title {
            get {
                return ResourceManager.GetString("ID_Message_Title", resourceCulture);
            }
        }
        
        /// <summary>
        ///   查找类似 当前(_C): 的本地化字符串。
        /// </summary>
        public static string ID_MleaderStyle_lb_lists {
            get {
                return ResourceManager.GetString("ID_MleaderStyle_lb_lists", resourceCulture);
            }
        }
        
        /// <summary>
        ///   查找类似 引线样式(_S): 的本地化字符串。
        /// </summary>
        public static string ID_MleaderStyle_lb_styles {
            get {
                return ResourceManager.GetString("ID_MleaderStyle_lb_styles", resourceCulture);
            }
        }
        
        /// <summary>
        ///   查找类似 当前引线样式: 的本地化字符串。
        /// </summary>
        public static string ID_MleaderStyle_tb_current {
            get {
                return ResourceManager.GetString("ID_MleaderStyle_tb_current", resourceCulture);
            }
        }
        
        /// <summary>
        ///   查找类似 预览: ？ 的本地化字符串。
        /// </summary>
        public static string ID_MleaderStyle_tb_preview {
            get {
                return ResourceManager.GetString("ID_MleaderStyle_tb_preview", resourceCulture);
            }
        }
        
        /// <summary>
        ///   查找类似 多重引线样式管理器 的本地化字符串。
        /// </summary>
        public static string ID_MleaderStyle_Title {
            get {
                return ResourceManager.GetString("ID_MleaderStyle_Title", resourceCulture);
            }
        }
        
        /// <summary>
        ///   查找类似 信息 的本地化字符串。
        /// </summary>
        public static string ID_MleaderStyle_Warning_Title {
            get {
                return ResourceManager.GetString("ID_MleaderStyle_Warning_Title", resourceCulture);
            }
        }
        
        /// <summary>
        ///   查找类似 描述 的本地化字符串。
        /// </summary>
        public static string ID_MlineStyle_gb_descript {
            get {
                return ResourceManager.GetString("ID_MlineStyle_gb_descript", resourceCulture);
            }
        }
        
        /// <summary>
        ///   查找类似 预览 的本地化字符串。
        /// </summary>
        public static string ID_MlineStyle_gb_preview {
            get {
                return ResourceManager.GetString("ID_MlineStyle_gb_preview", resourceCulture);
            }
        }
        
        /// <summary>
        ///   查找类似 当前多线样式: 的本地化字符串。
        /// </summary>
        public static string ID_MlineStyle_tb_current {
            get {
                return ResourceManager.GetString("ID_MlineStyle_tb_current", resourceCulture);
            }
        }
        
        /// <summary>
        ///   查找类似 样式(_S): 的本地化字符串。
        /// </summary>
        public static string ID_MlineStyle_tb_styles {
            get {
                return ResourceManager.GetString("ID_MlineStyle_tb_styles", resourceCulture);
            }
        }
        
        /// <summary>
        ///   查找类似 多线样式 的本地化字符串。
        /// </summary>
        public static string ID_MlineStyle_Title {
            get {
                return ResourceManager.GetString("ID_MlineStyle_Title", resourceCulture);
            }
        }
        
        /// <summary>
        ///   查找类似 英尺(_F) 的本地化字符串。
        /// </summary>
        public static string ID_ModifyDimStyle_cb_0Feet {
            get {
                return ResourceManager.GetString("ID_ModifyDimStyle_cb_0Feet", resourceCulture);
            }
        }
        
        /// <summary>
        ///   查找类似 英寸(_T) 的本地化字符串。
        /// </summary>
        public static string ID_ModifyDimStyle_cb_0Inches {
            get {
                return ResourceManager.GetString("ID_ModifyDimStyle_cb_0Inches", resourceCulture);
            }
        }
        
        /// <summary>
        ///   查找类似 强制在之间放置文本(_Q) 的本地化字符串。
        /// </summary>
        public static string ID_ModifyDimStyle_cb_AlwaysBetween {
            get {
                return ResourceManager.GetString("ID_ModifyDimStyle_cb_AlwaysBetween", resourceCulture);
            }
        }
        
        /// <summary>
        ///   查找类似 尺寸线 1(_D) 的本地化字符串。
        /// </summary>
        public static string ID_ModifyDimStyle_cb_DimLine1 {
            get {
                return ResourceManager.GetString("ID_ModifyDimStyle_cb_DimLine1", resourceCulture);
            }
        }
        
        /// <summary>
        ///   查找类似 尺寸线 2(_L) 的本地化字符串。
        /// </summary>
        public static string ID_ModifyDimStyle_cb_DimLine2 {
            get {
                return ResourceManager.GetString("ID_ModifyDimStyle_cb_DimLine2", resourceCulture);
            }
        }
        
        /// <summary>
        ///   查找类似 显示替换单位(_D): 的本地化字符串。
        /// </summary>
        public static string ID_ModifyDimStyle_cb_dispaltunits {
            get {
                return ResourceManager.GetString("ID_ModifyDimStyle_cb_dispaltunits", resourceCulture);
            }
        }
        
        /// <summary>
        ///   查找类似 延伸线 1(_I) 的本地化字符串。
        /// </summary>
        public static string ID_ModifyDimStyle_cb_ExtLine1 {
            get {
                return ResourceManager.GetString("ID_ModifyDimStyle_cb_ExtLine1", resourceCulture);
            }
        }
        
        /// <summary>
        ///   查找类似 延伸线 2(_X) 的本地化字符串。
        /// </summary>
        public static string ID_ModifyDimStyle_cb_ExtLine2 {
            get {
                return ResourceManager.GetString("ID_ModifyDimStyle_cb_ExtLine2", resourceCulture);
            }
        }
        
        /// <summary>
        ///   查找类似 使用固定长度的延伸线(_U)  的本地化字符串。
        /// </summary>
        public static string ID_ModifyDimStyle_cb_fixlen {
            get {
                return ResourceManager.GetString("ID_ModifyDimStyle_cb_fixlen", resourceCulture);
            }
        }
        
        /// <summary>
        ///   查找类似 仅在布局内替(_A) 的本地化字符串。
        /// </summary>
        public static string ID_ModifyDimStyle_cb_LayoutOnly {
            get {
                return ResourceManager.GetString("ID_ModifyDimStyle_cb_LayoutOnly", resourceCulture);
            }
        }
        
        /// <summary>
        ///   查找类似 前导(_L) 的本地化字符串。
        /// </summary>
        public static string ID_ModifyDimStyle_cb_Leading {
            get {
                return ResourceManager.GetString("ID_ModifyDimStyle_cb_Leading", resourceCulture);
            }
        }
        
        /// <summary>
        ///   查找类似 手动放置标注文字(_P) 的本地化字符串。
        /// </summary>
        public static string ID_ModifyDimStyle_cb_Manually {
            get {
                return ResourceManager.GetString("ID_ModifyDimStyle_cb_Manually", resourceCulture);
            }
        }
        
        /// <summary>
        ///   查找类似 超出尺寸线时禁止箭头(_O) 的本地化字符串。
        /// </summary>
        public static string ID_ModifyDimStyle_cb_SuppressArrow {
            get {
                return ResourceManager.GetString("ID_ModifyDimStyle_cb_SuppressArrow", resourceCulture);
            }
        }
        
        /// <summary>
        ///   查找类似 后续(_T) 的本地化字符串。
        /// </summary>
        public static string ID_ModifyDimStyle_cb_Trailing {
            get {
                return ResourceManager.GetString("ID_ModifyDimStyle_cb_Trailing", resourceCulture);
            }
        }
        
        /// <summary>
        ///   查找类似 小数(_D) 的本地化字符串。
        /// </summary>
        public static string ID_ModifyDimStyle_cbi_AlterUintFormat1 {
            get {
                return ResourceManager.GetString("ID_ModifyDimStyle_cbi_AlterUintFormat1", resourceCulture);
            }
        }
        
        /// <summary>
        ///   查找类似 科学(_S) 的本地化字符串。
        /// </summary>
        public static string ID_ModifyDimStyle_cbi_AlterUintFormat2 {
            get {
                return ResourceManager.GetString("ID_ModifyDimStyle_cbi_AlterUintFormat2", resourceCulture);
            }
        }
        
        /// <summary>
        ///   查找类似 工程(_E) 的本地化字符串。
        /// </summary>
        public static string ID_ModifyDimStyle_cbi_AlterUintFormat3 {
            get {
                return ResourceManager.GetString("ID_ModifyDimStyle_cbi_AlterUintFormat3", resourceCulture);
            }
        }
        
        /// <summary>
        ///   查找类似 建筑(_A) 的本地化字符串。
        /// </summary>
        public static string ID_ModifyDimStyle_cbi_AlterUintFormat4 {
            get {
                return ResourceManager.GetString("ID_ModifyDimStyle_cbi_AlterUintFormat4", resourceCulture);
            }
        }
        
        /// <summary>
        ///   查找类似 分数(_F) 的本地化字符串。
        /// </summary>
        public static string ID_ModifyDimStyle_cbi_AlterUintFormat5 {
            get {
                return ResourceManager.GetString("ID_ModifyDimStyle_cbi_AlterUintFormat5", resourceCulture);
            }
        }
        
        /// <summary>
        ///   查找类似 窗口(_W) 的本地化字符串。
        /// </summary>
        public static string ID_ModifyDimStyle_cbi_AlterUintFormat6 {
            get {
                return ResourceManager.GetString("ID_ModifyDimStyle_cbi_AlterUintFormat6", resourceCulture);
            }
        }
        
        /// <summary>
        ///   查找类似 公制结构(_M) 的本地化字符串。
        /// </summary>
        public static string ID_ModifyDimStyle_cbi_AlterUintFormat7 {
            get {
                return ResourceManager.GetString("ID_ModifyDimStyle_cbi_AlterUintFormat7", resourceCulture);
            }
        }
        
        /// <summary>
        ///   查找类似 建筑和分数(_B) 的本地化字符串。
        /// </summary>
        public static string ID_ModifyDimStyle_cbi_AlterUintFormat8 {
            get {
                return ResourceManager.GetString("ID_ModifyDimStyle_cbi_AlterUintFormat8", resourceCulture);
            }
        }
        
        /// <summary>
        ///   查找类似 十进制度数 的本地化字符串。
        /// </summary>
        public static string ID_ModifyDimStyle_cbi_AngUnitFormat1 {
            get {
                return ResourceManager.GetString("ID_ModifyDimStyle_cbi_AngUnitFormat1", resourceCulture);
            }
        }
        
        /// <summary>
        ///   查找类似 度/分/秒 的本地化字符串。
        /// </summary>
        public static string ID_ModifyDimStyle_cbi_AngUnitFormat2 {
            get {
                return ResourceManager.GetString("ID_ModifyDimStyle_cbi_AngUnitFormat2", resourceCulture);
            }
        }
        
        /// <summary>
        ///   查找类似 百分度 的本地化字符串。
        /// </summary>
        public static string ID_ModifyDimStyle_cbi_AngUnitFormat3 {
            get {
                return ResourceManager.GetString("ID_ModifyDimStyle_cbi_AngUnitFormat3", resourceCulture);
            }
        }
        
        /// <summary>
        ///   查找类似 弧度 的本地化字符串。
        /// </summary>
        public static string ID_ModifyDimStyle_cbi_AngUnitFormat4 {
            get {
                return ResourceManager.GetString("ID_ModifyDimStyle_cbi_AngUnitFormat4", resourceCulture);
            }
        }
        
        /// <summary>
        ///   查找类似 句点(.) 的本地化字符串。
        /// </summary>
        public static string ID_ModifyDimStyle_cbi_DecimalSep1 {
            get {
                return ResourceManager.GetString("ID_ModifyDimStyle_cbi_DecimalSep1", resourceCulture);
            }
        }
        
        /// <summary>
        ///   查找类似 逗点(,) 的本地化字符串。
        /// </summary>
        public static string ID_ModifyDimStyle_cbi_DecimalSep2 {
            get {
                return ResourceManager.GetString("ID_ModifyDimStyle_cbi_DecimalSep2", resourceCulture);
            }
        }
        
        /// <summary>
        ///   查找类似 空格( ) 的本地化字符串。
        /// </summary>
        public static string ID_ModifyDimStyle_cbi_DecimalSep3 {
            get {
                return ResourceManager.GetString("ID_ModifyDimStyle_cbi_DecimalSep3", resourceCulture);
            }
        }
        
        /// <summary>
        ///   查找类似 平铺 的本地化字符串。
        /// </summary>
        public static string ID_ModifyDimStyle_cbi_FraFormat1 {
            get {
                return ResourceManager.GetString("ID_ModifyDimStyle_cbi_FraFormat1", resourceCulture);
            }
        }
        
        /// <summary>
        ///   查找类似 水平 的本地化字符串。
        /// </summary>
        public static string ID_ModifyDimStyle_cbi_FraFormat2 {
            get {
                return ResourceManager.GetString("ID_ModifyDimStyle_cbi_FraFormat2", resourceCulture);
            }
        }
        
        /// <summary>
        ///   查找类似 未堆叠 的本地化字符串。
        /// </summary>
        public static string ID_ModifyDimStyle_cbi_FraFormat3 {
            get {
                return ResourceManager.GetString("ID_ModifyDimStyle_cbi_FraFormat3", resourceCulture);
            }
        }
        
        /// <summary>
        ///   查找类似 水平的 的本地化字符串。
        /// </summary>
        public static string ID_ModifyDimStyle_cbi_Hor1 {
            get {
                return ResourceManager.GetString("ID_ModifyDimStyle_cbi_Hor1", resourceCulture);
            }
        }
        
        /// <summary>
        ///   查找类似 在第一条延伸线上（带引线） 的本地化字符串。
        /// </summary>
        public static string ID_ModifyDimStyle_cbi_Hor2 {
            get {
                return ResourceManager.GetString("ID_ModifyDimStyle_cbi_Hor2", resourceCulture);
            }
        }
        
        /// <summary>
        ///   查找类似 在第二条延伸线上（带引线） 的本地化字符串。
        /// </summary>
        public static string ID_ModifyDimStyle_cbi_Hor3 {
            get {
                return ResourceManager.GetString("ID_ModifyDimStyle_cbi_Hor3", resourceCulture);
            }
        }
        
        /// <summary>
        ///   查找类似 第一条延伸线上方 的本地化字符串。
        /// </summary>
        public static string ID_ModifyDimStyle_cbi_Hor4 {
            get {
                return ResourceManager.GetString("ID_ModifyDimStyle_cbi_Hor4", resourceCulture);
            }
        }
        
        /// <summary>
        ///   查找类似 第二条延伸线上 的本地化字符串。
        /// </summary>
        public static string ID_ModifyDimStyle_cbi_Hor5 {
            get {
                return ResourceManager.GetString("ID_ModifyDimStyle_cbi_Hor5", resourceCulture);
            }
        }
        
        /// <summary>
        ///   查找类似 十进制度数 的本地化字符串。
        /// </summary>
        public static string ID_ModifyDimStyle_cbi_TolUnitFormat1 {
            get {
                return ResourceManager.GetString("ID_ModifyDimStyle_cbi_TolUnitFormat1", resourceCulture);
            }
        }
        
        /// <summary>
        ///   查找类似 度/分/秒 的本地化字符串。
        /// </summary>
        public static string ID_ModifyDimStyle_cbi_TolUnitFormat2 {
            get {
                return ResourceManager.GetString("ID_ModifyDimStyle_cbi_TolUnitFormat2", resourceCulture);
            }
        }
        
        /// <summary>
        ///   查找类似 百分度 的本地化字符串。
        /// </summary>
        public static string ID_ModifyDimStyle_cbi_TolUnitFormat3 {
            get {
                return ResourceManager.GetString("ID_ModifyDimStyle_cbi_TolUnitFormat3", resourceCulture);
            }
        }
        
        /// <summary>
        ///   查找类似 弧度 的本地化字符串。
        /// </summary>
        public static string ID_ModifyDimStyle_cbi_TolUnitFormat4 {
            get {
                return ResourceManager.GetString("ID_ModifyDimStyle_cbi_TolUnitFormat4", resourceCulture);
            }
        }
        
        /// <summary>
        ///   查找类似 自动 的本地化字符串。
        /// </summary>
        public static string ID_ModifyDimStyle_cbi_TolUnitFormat5 {
            get {
                return ResourceManager.GetString("ID_ModifyDimStyle_cbi_TolUnitFormat5", resourceCulture);
            }
        }
        
        /// <summary>
        ///   查找类似 标记 的本地化字符串。
        /// </summary>
        public static string ID_ModifyDimStyle_cbi_Type1 {
            get {
                return ResourceManager.GetString("ID_ModifyDimStyle_cbi_Type1", resourceCulture);
            }
        }
        
        /// <summary>
        ///   查找类似 小(_S) 的本地化字符串。
        /// </summary>
        public static string ID_ModifyDimStyle_cbi_Type2 {
            get {
                return ResourceManager.GetString("ID_ModifyDimStyle_cbi_Type2", resourceCulture);
            }
        }
        
        /// <summary>
        ///   查找类似 直线(_L) 的本地化字符串。
        /// </summary>
        public static string ID_ModifyDimStyle_cbi_Type3 {
            get {
                return ResourceManager.GetString("ID_ModifyDimStyle_cbi_Type3", resourceCulture);
            }
        }
        
        /// <summary>
        ///   查找类似 科学 的本地化字符串。
        /// </summary>
        public static string ID_ModifyDimStyle_cbi_UnitFormat1 {
            get {
                return ResourceManager.GetString("ID_ModifyDimStyle_cbi_UnitFormat1", resourceCulture);
            }
        }
        
        /// <summary>
        ///   查找类似 小数 的本地化字符串。
        /// </summary>
        public static string ID_ModifyDimStyle_cbi_UnitFormat2 {
            get {
                return ResourceManager.GetString("ID_ModifyDimStyle_cbi_UnitFormat2", resourceCulture);
            }
        }
        
        /// <summary>
        ///   查找类似 工程 的本地化字符串。
        /// </summary>
        public static string ID_ModifyDimStyle_cbi_UnitFormat3 {
            get {
                return ResourceManager.GetString("ID_ModifyDimStyle_cbi_UnitFormat3", resourceCulture);
            }
        }
        
        /// <summary>
        ///   查找类似 建筑 的本地化字符串。
        /// </summary>
        public static string ID_ModifyDimStyle_cbi_UnitFormat4 {
            get {
                return ResourceManager.GetString("ID_ModifyDimStyle_cbi_UnitFormat4", resourceCulture);
            }
        }
        
        /// <summary>
        ///   查找类似 分数 的本地化字符串。
        /// </summary>
        public static string ID_ModifyDimStyle_cbi_UnitFormat5 {
            get {
                return ResourceManager.GetString("ID_ModifyDimStyle_cbi_UnitFormat5", resourceCulture);
            }
        }
        
        /// <summary>
        ///   查找类似 公制结构 的本地化字符串。
        /// </summary>
        public static string ID_ModifyDimStyle_cbi_UnitFormat6 {
            get {
                return ResourceManager.GetString("ID_ModifyDimStyle_cbi_UnitFormat6", resourceCulture);
            }
        }
        
        /// <summary>
        ///   查找类似 下方(_A) 的本地化字符串。
        /// </summary>
        public static string ID_ModifyDimStyle_cbi_Ver1 {
            get {
                return ResourceManager.GetString("ID_ModifyDimStyle_cbi_Ver1", resourceCulture);
            }
        }
        
        /// <summary>
        ///   查找类似 居中(_C) 的本地化字符串。
        /// </summary>
        public static string ID_ModifyDimStyle_cbi_Ver2 {
            get {
                return ResourceManager.GetString("ID_ModifyDimStyle_cbi_Ver2", resourceCulture);
            }
        }
        
        /// <summary>
        ///   查找类似 外部(_E) 的本地化字符串。
        /// </summary>
        public static string ID_ModifyDimStyle_cbi_Ver3 {
            get {
                return ResourceManager.GetString("ID_ModifyDimStyle_cbi_Ver3", resourceCulture);
            }
        }
        
        /// <summary>
        ///   查找类似 JIS(_J) 的本地化字符串。
        /// </summary>
        public static string ID_ModifyDimStyle_cbi_Ver4 {
            get {
                return ResourceManager.GetString("ID_ModifyDimStyle_cbi_Ver4", resourceCulture);
            }
        }
        
        /// <summary>
        ///   查找类似 上(_L) 的本地化字符串。
        /// </summary>
        public static string ID_ModifyDimStyle_cbi_VerPos1 {
            get {
                return ResourceManager.GetString("ID_ModifyDimStyle_cbi_VerPos1", resourceCulture);
            }
        }
        
        /// <summary>
        ///   查找类似 居中(_E) 的本地化字符串。
        /// </summary>
        public static string ID_ModifyDimStyle_cbi_VerPos2 {
            get {
                return ResourceManager.GetString("ID_ModifyDimStyle_cbi_VerPos2", resourceCulture);
            }
        }
        
        /// <summary>
        ///   查找类似 外部(_X) 的本地化字符串。
        /// </summary>
        public static string ID_ModifyDimStyle_cbi_VerPos3 {
            get {
                return ResourceManager.GetString("ID_ModifyDimStyle_cbi_VerPos3", resourceCulture);
            }
        }
        
        /// <summary>
        ///   查找类似 替换单位(_D) 的本地化字符串。
        /// </summary>
        public static string ID_ModifyDimStyle_gb_AlterUints {
            get {
                return ResourceManager.GetString("ID_ModifyDimStyle_gb_AlterUints", resourceCulture);
            }
        }
        
        /// <summary>
        ///   查找类似 替换单位公差(_T) 的本地化字符串。
        /// </summary>
        public static string ID_ModifyDimStyle_gb_AltUnitTol {
            get {
                return ResourceManager.GetString("ID_ModifyDimStyle_gb_AltUnitTol", resourceCulture);
            }
        }
        
        /// <summary>
        ///   查找类似 角度标注 的本地化字符串。
        /// </summary>
        public static string ID_ModifyDimStyle_gb_AngDim {
            get {
                return ResourceManager.GetString("ID_ModifyDimStyle_gb_AngDim", resourceCulture);
            }
        }
        
        /// <summary>
        ///   查找类似 弧长符号 的本地化字符串。
        /// </summary>
        public static string ID_ModifyDimStyle_gb_ArcLenSym {
            get {
                return ResourceManager.GetString("ID_ModifyDimStyle_gb_ArcLenSym", resourceCulture);
            }
        }
        
        /// <summary>
        ///   查找类似 箭头 的本地化字符串。
        /// </summary>
        public static string ID_ModifyDimStyle_gb_Arrow {
            get {
                return ResourceManager.GetString("ID_ModifyDimStyle_gb_Arrow", resourceCulture);
            }
        }
        
        /// <summary>
        ///   查找类似 圆心标记 的本地化字符串。
        /// </summary>
        public static string ID_ModifyDimStyle_gb_CenMkCir {
            get {
                return ResourceManager.GetString("ID_ModifyDimStyle_gb_CenMkCir", resourceCulture);
            }
        }
        
        /// <summary>
        ///   查找类似 标注打断 的本地化字符串。
        /// </summary>
        public static string ID_ModifyDimStyle_gb_DimBrk {
            get {
                return ResourceManager.GetString("ID_ModifyDimStyle_gb_DimBrk", resourceCulture);
            }
        }
        
        /// <summary>
        ///   查找类似 尺寸线 的本地化字符串。
        /// </summary>
        public static string ID_ModifyDimStyle_gb_DimLine {
            get {
                return ResourceManager.GetString("ID_ModifyDimStyle_gb_DimLine", resourceCulture);
            }
        }
        
        /// <summary>
        ///   查找类似 延伸线 的本地化字符串。
        /// </summary>
        public static string ID_ModifyDimStyle_gb_ExtLine {
            get {
                return ResourceManager.GetString("ID_ModifyDimStyle_gb_ExtLine", resourceCulture);
            }
        }
        
        /// <summary>
        ///   查找类似 换算单位前缀和后缀(_X) 的本地化字符串。
        /// </summary>
        public static string ID_ModifyDimStyle_gb_FineTuning {
            get {
                return ResourceManager.GetString("ID_ModifyDimStyle_gb_FineTuning", resourceCulture);
            }
        }
        
        /// <summary>
        ///   查找类似 调整选项 的本地化字符串。
        /// </summary>
        public static string ID_ModifyDimStyle_gb_FitOpts {
            get {
                return ResourceManager.GetString("ID_ModifyDimStyle_gb_FitOpts", resourceCulture);
            }
        }
        
        /// <summary>
        ///   查找类似 文字位置 的本地化字符串。
        /// </summary>
        public static string ID_ModifyDimStyle_gb_FitTxtPlacement {
            get {
                return ResourceManager.GetString("ID_ModifyDimStyle_gb_FitTxtPlacement", resourceCulture);
            }
        }
        
        /// <summary>
        ///   查找类似 线性标注 的本地化字符串。
        /// </summary>
        public static string ID_ModifyDimStyle_gb_LinearDim {
            get {
                return ResourceManager.GetString("ID_ModifyDimStyle_gb_LinearDim", resourceCulture);
            }
        }
        
        /// <summary>
        ///   查找类似 线性折弯标注 的本地化字符串。
        /// </summary>
        public static string ID_ModifyDimStyle_gb_LinearJogDim {
            get {
                return ResourceManager.GetString("ID_ModifyDimStyle_gb_LinearJogDim", resourceCulture);
            }
        }
        
        /// <summary>
        ///   查找类似 测量单位比例 的本地化字符串。
        /// </summary>
        public static string ID_ModifyDimStyle_gb_MsmScale {
            get {
                return ResourceManager.GetString("ID_ModifyDimStyle_gb_MsmScale", resourceCulture);
            }
        }
        
        /// <summary>
        ///   查找类似 放置位置 的本地化字符串。
        /// </summary>
        public static string ID_ModifyDimStyle_gb_Placement {
            get {
                return ResourceManager.GetString("ID_ModifyDimStyle_gb_Placement", resourceCulture);
            }
        }
        
        /// <summary>
        ///   查找类似 半径折弯标注 的本地化字符串。
        /// </summary>
        public static string ID_ModifyDimStyle_gb_RJogDim {
            get {
                return ResourceManager.GetString("ID_ModifyDimStyle_gb_RJogDim", resourceCulture);
            }
        }
        
        /// <summary>
        ///   查找类似 特性比例 的本地化字符串。
        /// </summary>
        public static string ID_ModifyDimStyle_gb_ScaleForFeature {
            get {
                return ResourceManager.GetString("ID_ModifyDimStyle_gb_ScaleForFeature", resourceCulture);
            }
        }
        
        /// <summary>
        ///   查找类似 公差对齐 的本地化字符串。
        /// </summary>
        public static string ID_ModifyDimStyle_gb_TolAlign {
            get {
                return ResourceManager.GetString("ID_ModifyDimStyle_gb_TolAlign", resourceCulture);
            }
        }
        
        /// <summary>
        ///   查找类似 公差格式 的本地化字符串。
        /// </summary>
        public static string ID_ModifyDimStyle_gb_TolFormat {
            get {
                return ResourceManager.GetString("ID_ModifyDimStyle_gb_TolFormat", resourceCulture);
            }
        }
        
        /// <summary>
        ///   查找类似 文字对齐 的本地化字符串。
        /// </summary>
        public static string ID_ModifyDimStyle_gb_TxtAlign {
            get {
                return ResourceManager.GetString("ID_ModifyDimStyle_gb_TxtAlign", resourceCulture);
            }
        }
        
        /// <summary>
        ///   查找类似 文字外观 的本地化字符串。
        /// </summary>
        public static string ID_ModifyDimStyle_gb_TxtApr {
            get {
                return ResourceManager.GetString("ID_ModifyDimStyle_gb_TxtApr", resourceCulture);
            }
        }
        
        /// <summary>
        ///   查找类似 文字位置 的本地化字符串。
        /// </summary>
        public static string ID_ModifyDimStyle_gb_TxtPlacement {
            get {
                return ResourceManager.GetString("ID_ModifyDimStyle_gb_TxtPlacement", resourceCulture);
            }
        }
        
        /// <summary>
        ///   查找类似 消零 的本地化字符串。
        /// </summary>
        public static string ID_ModifyDimStyle_gb_ZeroSup {
            get {
                return ResourceManager.GetString("ID_ModifyDimStyle_gb_ZeroSup", resourceCulture);
            }
        }
        
        /// <summary>
        ///   查找类似 箭头 1: 的本地化字符串。
        /// </summary>
        public static string ID_ModifyDimStyle_lb_1st {
            get {
                return ResourceManager.GetString("ID_ModifyDimStyle_lb_1st", resourceCulture);
            }
        }
        
        /// <summary>
        ///   查找类似 箭头 2: 的本地化字符串。
        /// </summary>
        public static string ID_ModifyDimStyle_lb_2nd {
            get {
                return ResourceManager.GetString("ID_ModifyDimStyle_lb_2nd", resourceCulture);
            }
        }
        
        /// <summary>
        ///   查找类似 箭头大小(_I): 的本地化字符串。
        /// </summary>
        public static string ID_ModifyDimStyle_lb_ArrowSize {
            get {
                return ResourceManager.GetString("ID_ModifyDimStyle_lb_ArrowSize", resourceCulture);
            }
        }
        
        /// <summary>
        ///   查找类似 基线间距(_A): 的本地化字符串。
        /// </summary>
        public static string ID_ModifyDimStyle_lb_BlSpacing {
            get {
                return ResourceManager.GetString("ID_ModifyDimStyle_lb_BlSpacing", resourceCulture);
            }
        }
        
        /// <summary>
        ///   查找类似 折断大小(_K): 的本地化字符串。
        /// </summary>
        public static string ID_ModifyDimStyle_lb_BrkSize {
            get {
                return ResourceManager.GetString("ID_ModifyDimStyle_lb_BrkSize", resourceCulture);
            }
        }
        
        /// <summary>
        ///   查找类似 小数分隔符(_C): 的本地化字符串。
        /// </summary>
        public static string ID_ModifyDimStyle_lb_DecimalSep {
            get {
                return ResourceManager.GetString("ID_ModifyDimStyle_lb_DecimalSep", resourceCulture);
            }
        }
        
        /// <summary>
        ///   查找类似 颜色(_C): 的本地化字符串。
        /// </summary>
        public static string ID_ModifyDimStyle_lb_DLColor {
            get {
                return ResourceManager.GetString("ID_ModifyDimStyle_lb_DLColor", resourceCulture);
            }
        }
        
        /// <summary>
        ///   查找类似 线宽(_L): 的本地化字符串。
        /// </summary>
        public static string ID_ModifyDimStyle_lb_DLLineweight {
            get {
                return ResourceManager.GetString("ID_ModifyDimStyle_lb_DLLineweight", resourceCulture);
            }
        }
        
        /// <summary>
        ///   查找类似 颜色(_O): 的本地化字符串。
        /// </summary>
        public static string ID_ModifyDimStyle_lb_ELColor {
            get {
                return ResourceManager.GetString("ID_ModifyDimStyle_lb_ELColor", resourceCulture);
            }
        }
        
        /// <summary>
        ///   查找类似 线宽(_G): 的本地化字符串。
        /// </summary>
        public static string ID_ModifyDimStyle_lb_ELLineweight {
            get {
                return ResourceManager.GetString("ID_ModifyDimStyle_lb_ELLineweight", resourceCulture);
            }
        }
        
        /// <summary>
        ///   查找类似 超出尺寸线(_E): 的本地化字符串。
        /// </summary>
        public static string ID_ModifyDimStyle_lb_ExtBonDL {
            get {
                return ResourceManager.GetString("ID_ModifyDimStyle_lb_ExtBonDL", resourceCulture);
            }
        }
        
        /// <summary>
        ///   查找类似 超出标记(_U): 的本地化字符串。
        /// </summary>
        public static string ID_ModifyDimStyle_lb_ExtBonTicks {
            get {
                return ResourceManager.GetString("ID_ModifyDimStyle_lb_ExtBonTicks", resourceCulture);
            }
        }
        
        /// <summary>
        ///   查找类似 分数格式 的本地化字符串。
        /// </summary>
        public static string ID_ModifyDimStyle_lb_FraFormat {
            get {
                return ResourceManager.GetString("ID_ModifyDimStyle_lb_FraFormat", resourceCulture);
            }
        }
        
        /// <summary>
        ///   查找类似 框住文字(_Q) 的本地化字符串。
        /// </summary>
        public static string ID_ModifyDimStyle_lb_FrameText {
            get {
                return ResourceManager.GetString("ID_ModifyDimStyle_lb_FrameText", resourceCulture);
            }
        }
        
        /// <summary>
        ///   查找类似 文字对齐(_H): 的本地化字符串。
        /// </summary>
        public static string ID_ModifyDimStyle_lb_Hor {
            get {
                return ResourceManager.GetString("ID_ModifyDimStyle_lb_Hor", resourceCulture);
            }
        }
        
        /// <summary>
        ///   查找类似 横向线段角度(_J): 的本地化字符串。
        /// </summary>
        public static string ID_ModifyDimStyle_lb_JogAng {
            get {
                return ResourceManager.GetString("ID_ModifyDimStyle_lb_JogAng", resourceCulture);
            }
        }
        
        /// <summary>
        ///   查找类似 折弯高度因子(_J): 的本地化字符串。
        /// </summary>
        public static string ID_ModifyDimStyle_lb_JogHeight {
            get {
                return ResourceManager.GetString("ID_ModifyDimStyle_lb_JogHeight", resourceCulture);
            }
        }
        
        /// <summary>
        ///   查找类似 引线(_R): 的本地化字符串。
        /// </summary>
        public static string ID_ModifyDimStyle_lb_Leader {
            get {
                return ResourceManager.GetString("ID_ModifyDimStyle_lb_Leader", resourceCulture);
            }
        }
        
        /// <summary>
        ///   查找类似 长度(_I): 的本地化字符串。
        /// </summary>
        public static string ID_ModifyDimStyle_lb_Length {
            get {
                return ResourceManager.GetString("ID_ModifyDimStyle_lb_Length", resourceCulture);
            }
        }
        
        /// <summary>
        ///   查找类似 较低公差(_W): 的本地化字符串。
        /// </summary>
        public static string ID_ModifyDimStyle_lb_LowerValue {
            get {
                return ResourceManager.GetString("ID_ModifyDimStyle_lb_LowerValue", resourceCulture);
            }
        }
        
        /// <summary>
        ///   查找类似 基础单位换算因子(_M): 的本地化字符串。
        /// </summary>
        public static string ID_ModifyDimStyle_lb_Multiplier {
            get {
                return ResourceManager.GetString("ID_ModifyDimStyle_lb_Multiplier", resourceCulture);
            }
        }
        
        /// <summary>
        ///   查找类似 尺寸线偏移量(_O): 的本地化字符串。
        /// </summary>
        public static string ID_ModifyDimStyle_lb_OfsFromDL {
            get {
                return ResourceManager.GetString("ID_ModifyDimStyle_lb_OfsFromDL", resourceCulture);
            }
        }
        
        /// <summary>
        ///   查找类似 原点偏移量(_D): 的本地化字符串。
        /// </summary>
        public static string ID_ModifyDimStyle_lb_OfsFromOrg {
            get {
                return ResourceManager.GetString("ID_ModifyDimStyle_lb_OfsFromOrg", resourceCulture);
            }
        }
        
        /// <summary>
        ///   查找类似 精度(_P): 的本地化字符串。
        /// </summary>
        public static string ID_ModifyDimStyle_lb_Precision {
            get {
                return ResourceManager.GetString("ID_ModifyDimStyle_lb_Precision", resourceCulture);
            }
        }
        
        /// <summary>
        ///   查找类似 前缀(_X): 的本地化字符串。
        /// </summary>
        public static string ID_ModifyDimStyle_lb_Prefix {
            get {
                return ResourceManager.GetString("ID_ModifyDimStyle_lb_Prefix", resourceCulture);
            }
        }
        
        /// <summary>
        ///   查找类似 舍入距离(_D): 的本地化字符串。
        /// </summary>
        public static string ID_ModifyDimStyle_lb_RoundDist {
            get {
                return ResourceManager.GetString("ID_ModifyDimStyle_lb_RoundDist", resourceCulture);
            }
        }
        
        /// <summary>
        ///   查找类似 舍入精度(_R): 的本地化字符串。
        /// </summary>
        public static string ID_ModifyDimStyle_lb_RoundOff {
            get {
                return ResourceManager.GetString("ID_ModifyDimStyle_lb_RoundOff", resourceCulture);
            }
        }
        
        /// <summary>
        ///   查找类似 比例因子(S): 的本地化字符串。
        /// </summary>
        public static string ID_ModifyDimStyle_lb_ScaleFactor {
            get {
                return ResourceManager.GetString("ID_ModifyDimStyle_lb_ScaleFactor", resourceCulture);
            }
        }
        
        /// <summary>
        ///   查找类似 固定文字高度(_V): 的本地化字符串。
        /// </summary>
        public static string ID_ModifyDimStyle_lb_ScaleHeight {
            get {
                return ResourceManager.GetString("ID_ModifyDimStyle_lb_ScaleHeight", resourceCulture);
            }
        }
        
        /// <summary>
        ///   查找类似 大小: 的本地化字符串。
        /// </summary>
        public static string ID_ModifyDimStyle_lb_Size {
            get {
                return ResourceManager.GetString("ID_ModifyDimStyle_lb_Size", resourceCulture);
            }
        }
        
        /// <summary>
        ///   查找类似 后缀(_S): 的本地化字符串。
        /// </summary>
        public static string ID_ModifyDimStyle_lb_Surfix {
            get {
                return ResourceManager.GetString("ID_ModifyDimStyle_lb_Surfix", resourceCulture);
            }
        }
        
        /// <summary>
        ///   查找类似 颜色(_C): 的本地化字符串。
        /// </summary>
        public static string ID_ModifyDimStyle_lb_TxtColor {
            get {
                return ResourceManager.GetString("ID_ModifyDimStyle_lb_TxtColor", resourceCulture);
            }
        }
    }
}
