namespace RenviVel.Properties {
    /// <summary>
    ///   一个强类型的资源类，用于查找本地化的字符串等。
    /// </summary>
    // 此类是由 StronglyTypedResourceBuilder
    // 类通过类似于 ResGen 或 Visual Studio 的工具自动生成的。
    // 若要添加或移除成员，请编辑 .ResX 文件，然后重新运行 ResGen
    // (以 /str 作为命令选项)，或重新生成 VS 项目。
    public partial class RenviVelRes {
        
        /// <summary>
        ///   查找类似 标注高度 的本地化字符串。
        /// </summary>
        public static string ID_ModifyDimStyle_lb_TxtHeight {
            get {
                return ResourceManager.GetString("ID_ModifyDimStyle_lb_TxtHeight", resourceCulture);
            }
        }
        
        /// <summary>
        ///   查找类似 标注比例 的本地化字符串。
        /// </summary>
        public static string ID_ModifyDimStyle_lb_TxtScale {
            get {
                return ResourceManager.GetString("ID_ModifyDimStyle_lb_TxtScale", resourceCulture);
            }
        }
        
        /// <summary>
        ///   查找类似 标注样式 的本地化字符串。
        /// </summary>
        public static string ID_ModifyDimStyle_lb_TxtStyle {
            get {
                return ResourceManager.GetString("ID_ModifyDimStyle_lb_TxtStyle", resourceCulture);
            }
        }
        
        /// <summary>
        ///   查找类似 类型 的本地化字符串。
        /// </summary>
        public static string ID_ModifyDimStyle_lb_Type {
            get {
                return ResourceManager.GetString("ID_ModifyDimStyle_lb_Type", resourceCulture);
            }
        }
        
        /// <summary>
        ///   查找类似 单位格式 的本地化字符串。
        /// </summary>
        public static string ID_ModifyDimStyle_lb_UnitFormat {
            get {
                return ResourceManager.GetString("ID_ModifyDimStyle_lb_UnitFormat", resourceCulture);
            }
        }
        
        /// <summary>
        ///   查找类似 高于公差值 的本地化字符串。
        /// </summary>
        public static string ID_ModifyDimStyle_lb_UpperValue {
            get {
                return ResourceManager.GetString("ID_ModifyDimStyle_lb_UpperValue", resourceCulture);
            }
        }
        
        /// <summary>
        ///   查找类似 垂直公差 的本地化字符串。
        /// </summary>
        public static string ID_ModifyDimStyle_lb_Ver {
            get {
                return ResourceManager.GetString("ID_ModifyDimStyle_lb_Ver", resourceCulture);
            }
        }
        
        /// <summary>
        ///   查找类似 垂直位置 的本地化字符串。
        /// </summary>
        public static string ID_ModifyDimStyle_lb_VerPos {
            get {
                return ResourceManager.GetString("ID_ModifyDimStyle_lb_VerPos", resourceCulture);
            }
        }
        
        /// <summary>
        ///   查找类似 在尺寸线上方，留出间距 的本地化字符串。
        /// </summary>
        public static string ID_ModifyDimStyle_rb_Above {
            get {
                return ResourceManager.GetString("ID_ModifyDimStyle_rb_Above", resourceCulture);
            }
        }
        
        /// <summary>
        ///   查找类似 后缀后(S) 的本地化字符串。
        /// </summary>
        public static string ID_ModifyDimStyle_rb_AfterValue {
            get {
                return ResourceManager.GetString("ID_ModifyDimStyle_rb_AfterValue", resourceCulture);
            }
        }
        
        /// <summary>
        ///   查找类似 小数点对齐(D) 的本地化字符串。
        /// </summary>
        public static string ID_ModifyDimStyle_rb_AlignDecimal {
            get {
                return ResourceManager.GetString("ID_ModifyDimStyle_rb_AlignDecimal", resourceCulture);
            }
        }
        
        /// <summary>
        ///   查找类似 上下对齐(V) 的本地化字符串。
        /// </summary>
        public static string ID_ModifyDimStyle_rb_AlignDL {
            get {
                return ResourceManager.GetString("ID_ModifyDimStyle_rb_AlignDL", resourceCulture);
            }
        }
        
        /// <summary>
        ///   查找类似 操作符(O) 的本地化字符串。
        /// </summary>
        public static string ID_ModifyDimStyle_rb_AlignOper {
            get {
                return ResourceManager.GetString("ID_ModifyDimStyle_rb_AlignOper", resourceCulture);
            }
        }
        
        /// <summary>
        ///   查找类似 箭头(A) 的本地化字符串。
        /// </summary>
        public static string ID_ModifyDimStyle_rb_Arrow {
            get {
                return ResourceManager.GetString("ID_ModifyDimStyle_rb_Arrow", resourceCulture);
            }
        }
        
        /// <summary>
        ///   查找类似 前缀(P) 的本地化字符串。
        /// </summary>
        public static string ID_ModifyDimStyle_rb_BelowValue {
            get {
                return ResourceManager.GetString("ID_ModifyDimStyle_rb_BelowValue", resourceCulture);
            }
        }
        
        /// <summary>
        ///   查找类似 在尺寸线旁边 的本地化字符串。
        /// </summary>
        public static string ID_ModifyDimStyle_rb_Beside {
            get {
                return ResourceManager.GetString("ID_ModifyDimStyle_rb_Beside", resourceCulture);
            }
        }
        
        /// <summary>
        ///   查找类似 两者(B) 的本地化字符串。
        /// </summary>
        public static string ID_ModifyDimStyle_rb_Both {
            get {
                return ResourceManager.GetString("ID_ModifyDimStyle_rb_Both", resourceCulture);
            }
        }
        
        /// <summary>
        ///   查找类似 始终水平(R) 的本地化字符串。
        /// </summary>
        public static string ID_ModifyDimStyle_rb_Hor {
            get {
                return ResourceManager.GetString("ID_ModifyDimStyle_rb_Hor", resourceCulture);
            }
        }
        
        /// <summary>
        ///   查找类似 ISO 标准(I) 的本地化字符串。
        /// </summary>
        public static string ID_ModifyDimStyle_rb_ISO {
            get {
                return ResourceManager.GetString("ID_ModifyDimStyle_rb_ISO", resourceCulture);
            }
        }
        
        /// <summary>
        ///   查找类似 保持在尺寸线之间 的本地化字符串。
        /// </summary>
        public static string ID_ModifyDimStyle_rb_Keep {
            get {
                return ResourceManager.GetString("ID_ModifyDimStyle_rb_Keep", resourceCulture);
            }
        }
        
        /// <summary>
        ///   查找类似 禁钮(L) 的本地化字符串。
        /// </summary>
        public static string ID_ModifyDimStyle_rb_None {
            get {
                return ResourceManager.GetString("ID_ModifyDimStyle_rb_None", resourceCulture);
            }
        }
        
        /// <summary>
        ///   查找类似 全局缩放比例(E) 的本地化字符串。
        /// </summary>
        public static string ID_ModifyDimStyle_rb_OverAll {
            get {
                return ResourceManager.GetString("ID_ModifyDimStyle_rb_OverAll", resourceCulture);
            }
        }
        
        /// <summary>
        ///   查找类似 文字和箭头(B) 的本地化字符串。
        /// </summary>
        public static string ID_ModifyDimStyle_rb_OverWithLea {
            get {
                return ResourceManager.GetString("ID_ModifyDimStyle_rb_OverWithLea", resourceCulture);
            }
        }
        
        /// <summary>
        ///   查找类似 仅文字(X) 的本地化字符串。
        /// </summary>
        public static string ID_ModifyDimStyle_rb_OverWithoutLea {
            get {
                return ResourceManager.GetString("ID_ModifyDimStyle_rb_OverWithoutLea", resourceCulture);
            }
        }
        
        /// <summary>
        ///   查找类似 主单位(P) 的本地化字符串。
        /// </summary>
        public static string ID_ModifyDimStyle_rb_Preceding {
            get {
                return ResourceManager.GetString("ID_ModifyDimStyle_rb_Preceding", resourceCulture);
            }
        }
        
        /// <summary>
        ///   查找类似 图形布局缩放比例(S) 的本地化字符串。
        /// </summary>
        public static string ID_ModifyDimStyle_rb_ToLayout {
            get {
                return ResourceManager.GetString("ID_ModifyDimStyle_rb_ToLayout", resourceCulture);
            }
        }
        
        /// <summary>
        ///   查找类似 文字(T) 的本地化字符串。
        /// </summary>
        public static string ID_ModifyDimStyle_rb_Txt {
            get {
                return ResourceManager.GetString("ID_ModifyDimStyle_rb_Txt", resourceCulture);
            }
        }
        
        /// <summary>
        ///   查找类似 文字或箭头，最佳效果(B) 的本地化字符串。
        /// </summary>
        public static string ID_ModifyDimStyle_rb_TxtOrArrow {
            get {
                return ResourceManager.GetString("ID_ModifyDimStyle_rb_TxtOrArrow", resourceCulture);
            }
        }
        
        /// <summary>
        ///   查找类似 直线和箭头 的本地化字符串。
        /// </summary>
        public static string ID_ModifyDimStyle_Tab1 {
            get {
                return ResourceManager.GetString("ID_ModifyDimStyle_Tab1", resourceCulture);
            }
        }
        
        /// <summary>
        ///   查找类似 文字 的本地化字符串。
        /// </summary>
        public static string ID_ModifyDimStyle_Tab2 {
            get {
                return ResourceManager.GetString("ID_ModifyDimStyle_Tab2", resourceCulture);
            }
        }
        
        /// <summary>
        ///   查找类似 调整 的本地化字符串。
        /// </summary>
        public static string ID_ModifyDimStyle_Tab3 {
            get {
                return ResourceManager.GetString("ID_ModifyDimStyle_Tab3", resourceCulture);
            }
        }
        
        /// <summary>
        ///   查找类似 主单位 的本地化字符串。
        /// </summary>
        public static string ID_ModifyDimStyle_Tab4 {
            get {
                return ResourceManager.GetString("ID_ModifyDimStyle_Tab4", resourceCulture);
            }
        }
        
        /// <summary>
        ///   查找类似 换算单位 的本地化字符串。
        /// </summary>
        public static string ID_ModifyDimStyle_Tab5 {
            get {
                return ResourceManager.GetString("ID_ModifyDimStyle_Tab5", resourceCulture);
            }
        }
        
        /// <summary>
        ///   查找类似 公差 的本地化字符串。
        /// </summary>
        public static string ID_ModifyDimStyle_Tab6 {
            get {
                return ResourceManager.GetString("ID_ModifyDimStyle_Tab6", resourceCulture);
            }
        }
        
        public static string ID_ModifyDimStyle_Tab7 {
            get {
                return ResourceManager.GetString("ID_ModifyDimStyle_Tab7", resourceCulture);
            }
        }
        
        /// <summary>
        ///   查找类似 全局调整：处理尺寸的总体比例（DIMSCALE）；不按比例标注：标注将以实际大小打印（DIMLFAC 乘以当前缩放比例）；在图纸空间中将注释缩放到布局：将注释对象缩放到当前图纸空间视口的显示比例。注意：不能同时选中全局比例和图纸空间缩放值。 的本地化字符串。
        /// </summary>
        public static string ID_ModifyDimStyle_tb_FitOptsInfo {
            get {
                return ResourceManager.GetString("ID_ModifyDimStyle_tb_FitOptsInfo", resourceCulture);
            }
        }
        
        /// <summary>
        ///   查找类似 在创建或修改多行文字时，每个标注文字的高度比例因子（MTEXTFIXED）。 的本地化字符串。
        /// </summary>
        public static string ID_ModifyDimStyle_tb_MutiTxtHeight {
            get {
                return ResourceManager.GetString("ID_ModifyDimStyle_tb_MutiTxtHeight", resourceCulture);
            }
        }
        
        /// <summary>
        ///   查找类似 禁止显示尺寸界线或尺寸线 的本地化字符串。
        /// </summary>
        public static string ID_ModifyDimStyle_tb_Suppress {
            get {
                return ResourceManager.GetString("ID_ModifyDimStyle_tb_Suppress", resourceCulture);
            }
        }
        
        /// <summary>
        ///   查找类似 文字样式未定义，使用缺省文字样式ZWCAD_CN2。 的本地化字符串。
        /// </summary>
        public static string ID_ModifyDimStyle_tb_TxtNotDef {
            get {
                return ResourceManager.GetString("ID_ModifyDimStyle_tb_TxtNotDef", resourceCulture);
            }
        }
        
        /// <summary>
        ///   查找类似 修改标注样式 的本地化字符串。
        /// </summary>
        public static string ID_ModifyDimStyle_Title {
            get {
                return ResourceManager.GetString("ID_ModifyDimStyle_Title", resourceCulture);
            }
        }
        
        /// <summary>
        ///   查找类似 颜色 的本地化字符串。
        /// </summary>
        public static string ID_ModifyLayerState_HeaderColor {
            get {
                return ResourceManager.GetString("ID_ModifyLayerState_HeaderColor", resourceCulture);
            }
        }
        
        /// <summary>
        ///   查找类似 冻结 的本地化字符串。
        /// </summary>
        public static string ID_ModifyLayerState_HeaderFreeze {
            get {
                return ResourceManager.GetString("ID_ModifyLayerState_HeaderFreeze", resourceCulture);
            }
        }
        
        /// <summary>
        ///   查找类似 锁定 的本地化字符串。
        /// </summary>
        public static string ID_ModifyLayerState_HeaderLock {
            get {
                return ResourceManager.GetString("ID_ModifyLayerState_HeaderLock", resourceCulture);
            }
        }
        
        /// <summary>
        ///   查找类似 线型 的本地化字符串。
        /// </summary>
        public static string ID_ModifyLayerState_HeaderLT {
            get {
                return ResourceManager.GetString("ID_ModifyLayerState_HeaderLT", resourceCulture);
            }
        }
        
        /// <summary>
        ///   查找类似 线宽 的本地化字符串。
        /// </summary>
        public static string ID_ModifyLayerState_HeaderLWT {
            get {
                return ResourceManager.GetString("ID_ModifyLayerState_HeaderLWT", resourceCulture);
            }
        }
        
        /// <summary>
        ///   查找类似 图层 的本地化字符串。
        /// </summary>
        public static string ID_ModifyLayerState_HeaderName {
            get {
                return ResourceManager.GetString("ID_ModifyLayerState_HeaderName", resourceCulture);
            }
        }
        
        /// <summary>
        ///   查找类似 NewFrz 的本地化字符串。
        /// </summary>
        public static string ID_ModifyLayerState_HeaderNewFreeze {
            get {
                return ResourceManager.GetString("ID_ModifyLayerState_HeaderNewFreeze", resourceCulture);
            }
        }
        
        /// <summary>
        ///   查找类似 开 的本地化字符串。
        /// </summary>
        public static string ID_ModifyLayerState_HeaderOn {
            get {
                return ResourceManager.GetString("ID_ModifyLayerState_HeaderOn", resourceCulture);
            }
        }
        
        /// <summary>
        ///   查找类似 打印 的本地化字符串。
        /// </summary>
        public static string ID_ModifyLayerState_HeaderPlot {
            get {
                return ResourceManager.GetString("ID_ModifyLayerState_HeaderPlot", resourceCulture);
            }
        }
        
        /// <summary>
        ///   查找类似 打印样式 的本地化字符串。
        /// </summary>
        public static string ID_ModifyLayerState_HeaderPStyle {
            get {
                return ResourceManager.GetString("ID_ModifyLayerState_HeaderPStyle", resourceCulture);
            }
        }
        
        /// <summary>
        ///   查找类似 修改图层状态 的本地化字符串。
        /// </summary>
        public static string ID_ModifyLayerState_Title {
            get {
                return ResourceManager.GetString("ID_ModifyLayerState_Title", resourceCulture);
            }
        }
        
        /// <summary>
        ///   查找类似 第一段角度 的本地化字符串。
        /// </summary>
        public static string ID_ModifyMleaderStyle_cb_1stSegAng {
            get {
                return ResourceManager.GetString("ID_ModifyMleaderStyle_cb_1stSegAng", resourceCulture);
            }
        }
        
        /// <summary>
        ///   查找类似 第二段角度 的本地化字符串。
        /// </summary>
        public static string ID_ModifyMleaderStyle_cb_2ndSegAng {
            get {
                return ResourceManager.GetString("ID_ModifyMleaderStyle_cb_2ndSegAng", resourceCulture);
            }
        }
        
        /// <summary>
        ///   查找类似 文字置左 的本地化字符串。
        /// </summary>
        public static string ID_ModifyMleaderStyle_cb_AlwaysLeft {
            get {
                return ResourceManager.GetString("ID_ModifyMleaderStyle_cb_AlwaysLeft", resourceCulture);
            }
        }
        
        /// <summary>
        ///   查找类似 自动包括 的本地化字符串。
        /// </summary>
        public static string ID_ModifyMleaderStyle_cb_AutoIncLanding {
            get {
                return ResourceManager.GetString("ID_ModifyMleaderStyle_cb_AutoIncLanding", resourceCulture);
            }
        }
        
        /// <summary>
        ///   查找类似 边框文字 的本地化字符串。
        /// </summary>
        public static string ID_ModifyMleaderStyle_cb_FrameTxt {
            get {
                return ResourceManager.GetString("ID_ModifyMleaderStyle_cb_FrameTxt", resourceCulture);
            }
        }
        
        /// <summary>
        ///   查找类似 默认水平基线距离(D) 的本地化字符串。
        /// </summary>
        public static string ID_ModifyMleaderStyle_cb_LandingDist {
            get {
                return ResourceManager.GetString("ID_ModifyMleaderStyle_cb_LandingDist", resourceCulture);
            }
        }
        
        /// <summary>
        ///   查找类似 最大引线点数 的本地化字符串。
        /// </summary>
        public static string ID_ModifyMleaderStyle_cb_MaxPts {
            get {
                return ResourceManager.GetString("ID_ModifyMleaderStyle_cb_MaxPts", resourceCulture);
            }
        }
        
        /// <summary>
        ///   查找类似 居中 的本地化字符串。
        /// </summary>
        public static string ID_ModifyMleaderStyle_cbi_LeftRightAtt1 {
            get {
                return ResourceManager.GetString("ID_ModifyMleaderStyle_cbi_LeftRightAtt1", resourceCulture);
            }
        }
        
        /// <summary>
        ///   查找类似 第一行顶部 的本地化字符串。
        /// </summary>
        public static string ID_ModifyMleaderStyle_cbi_LeftRightAtt2 {
            get {
                return ResourceManager.GetString("ID_ModifyMleaderStyle_cbi_LeftRightAtt2", resourceCulture);
            }
        }
        
        /// <summary>
        ///   查找类似 第一行居中 的本地化字符串。
        /// </summary>
        public static string ID_ModifyMleaderStyle_cbi_LeftRightAtt3 {
            get {
                return ResourceManager.GetString("ID_ModifyMleaderStyle_cbi_LeftRightAtt3", resourceCulture);
            }
        }
        
        public static string ID_ModifyMleaderStyle_cbi_LeftRightAtt4 {
            get {
                return ResourceManager.GetString("ID_ModifyMleaderStyle_cbi_LeftRightAtt4", resourceCulture);
            }
        }
        
        /// <summary>
        ///   查找类似 文字顶部 的本地化字符串。
        /// </summary>
        public static string ID_ModifyMleaderStyle_cbi_LeftRightAtt5 {
            get {
                return ResourceManager.GetString("ID_ModifyMleaderStyle_cbi_LeftRightAtt5", resourceCulture);
            }
        }
        
        /// <summary>
        ///   查找类似 文字居中 的本地化字符串。
        /// </summary>
        public static string ID_ModifyMleaderStyle_cbi_LeftRightAtt6 {
            get {
                return ResourceManager.GetString("ID_ModifyMleaderStyle_cbi_LeftRightAtt6", resourceCulture);
            }
        }
        
        /// <summary>
        ///   查找类似 文字底部 的本地化字符串。
        /// </summary>
        public static string ID_ModifyMleaderStyle_cbi_LeftRightAtt7 {
            get {
                return ResourceManager.GetString("ID_ModifyMleaderStyle_cbi_LeftRightAtt7", resourceCulture);
            }
        }
        
        /// <summary>
        ///   查找类似 文字底部 的本地化字符串。
        /// </summary>
        public static string ID_ModifyMleaderStyle_cbi_LeftRightAtt8 {
            get {
                return ResourceManager.GetString("ID_ModifyMleaderStyle_cbi_LeftRightAtt8", resourceCulture);
            }
        }
        
        /// <summary>
        ///   查找类似 最后一行底部 的本地化字符串。
        /// </summary>
        public static string ID_ModifyMleaderStyle_cbi_LeftRightAtt9 {
            get {
                return ResourceManager.GetString("ID_ModifyMleaderStyle_cbi_LeftRightAtt9", resourceCulture);
            }
        }
        
        /// <summary>
        ///   查找类似 无箭头引线 的本地化字符串。
        /// </summary>
        public static string ID_ModifyMleaderStyle_cbi_MleaderType1 {
            get {
                return ResourceManager.GetString("ID_ModifyMleaderStyle_cbi_MleaderType1", resourceCulture);
            }
        }
        
        /// <summary>
        ///   查找类似 直箭头引线 的本地化字符串。
        /// </summary>
        public static string ID_ModifyMleaderStyle_cbi_MleaderType2 {
            get {
                return ResourceManager.GetString("ID_ModifyMleaderStyle_cbi_MleaderType2", resourceCulture);
            }
        }
        
        public static string ID_ModifyMleaderStyle_cbi_MleaderType3 {
            get {
                return ResourceManager.GetString("ID_ModifyMleaderStyle_cbi_MleaderType3", resourceCulture);
            }
        }
        
        /// <summary>
        ///   查找类似 文字居中 的本地化字符串。
        /// </summary>
        public static string ID_ModifyMleaderStyle_cbi_TopBottomAtt1 {
            get {
                return ResourceManager.GetString("ID_ModifyMleaderStyle_cbi_TopBottomAtt1", resourceCulture);
            }
        }
        
        /// <summary>
        ///   查找类似 第一行居中 的本地化字符串。
        /// </summary>
        public static string ID_ModifyMleaderStyle_cbi_TopBottomAtt2 {
            get {
                return ResourceManager.GetString("ID_ModifyMleaderStyle_cbi_TopBottomAtt2", resourceCulture);
            }
        }
        
        /// <summary>
        ///   查找类似 箭头 的本地化字符串。
        /// </summary>
        public static string ID_ModifyMleaderStyle_gb_Arrowhead {
            get {
                return ResourceManager.GetString("ID_ModifyMleaderStyle_gb_Arrowhead", resourceCulture);
            }
        }
        
        /// <summary>
        ///   查找类似 约束 的本地化字符串。
        /// </summary>
        public static string ID_ModifyMleaderStyle_gb_Constraints {
            get {
                return ResourceManager.GetString("ID_ModifyMleaderStyle_gb_Constraints", resourceCulture);
            }
        }
        
        /// <summary>
        ///   查找类似 常规 的本地化字符串。
        /// </summary>
        public static string ID_ModifyMleaderStyle_gb_General {
            get {
                return ResourceManager.GetString("ID_ModifyMleaderStyle_gb_General", resourceCulture);
            }
        }
        
        /// <summary>
        ///   查找类似 基线设置 的本地化字符串。
        /// </summary>
        public static string ID_ModifyMleaderStyle_gb_LandingSettings {
            get {
                return ResourceManager.GetString("ID_ModifyMleaderStyle_gb_LandingSettings", resourceCulture);
            }
        }
        
        /// <summary>
        ///   查找类似 引线连接 的本地化字符串。
        /// </summary>
        public static string ID_ModifyMleaderStyle_gb_LeaderConnection {
            get {
                return ResourceManager.GetString("ID_ModifyMleaderStyle_gb_LeaderConnection", resourceCulture);
            }
        }
        
        /// <summary>
        ///   查找类似 线段 的本地化字符串。
        /// </summary>
        public static string ID_ModifyMleaderStyle_gb_LineBrk {
            get {
                return ResourceManager.GetString("ID_ModifyMleaderStyle_gb_LineBrk", resourceCulture);
            }
        }
        
        /// <summary>
        ///   查找类似 多重引线类型 的本地化字符串。
        /// </summary>
        public static string ID_ModifyMleaderStyle_gb_MleaderType {
            get {
                return ResourceManager.GetString("ID_ModifyMleaderStyle_gb_MleaderType", resourceCulture);
            }
        }
        
        /// <summary>
        ///   查找类似 预览 的本地化字符串。
        /// </summary>
        public static string ID_ModifyMleaderStyle_gb_Perview {
            get {
                return ResourceManager.GetString("ID_ModifyMleaderStyle_gb_Perview", resourceCulture);
            }
        }
        
        /// <summary>
        ///   查找类似 文字选项 的本地化字符串。
        /// </summary>
        public static string ID_ModifyMleaderStyle_gb_TxtOpts {
            get {
                return ResourceManager.GetString("ID_ModifyMleaderStyle_gb_TxtOpts", resourceCulture);
            }
        }
        
        /// <summary>
        ///   查找类似 无箭头引线 的本地化字符串。
        /// </summary>
        public static string ID_ModifyMleaderStyle_HeaderNone {
            get {
                return ResourceManager.GetString("ID_ModifyMleaderStyle_HeaderNone", resourceCulture);
            }
        }
        
        public static string ID_ModifyMleaderStyle_HeaderSpline {
            get {
                return ResourceManager.GetString("ID_ModifyMleaderStyle_HeaderSpline", resourceCulture);
            }
        }
        
        /// <summary>
        ///   查找类似 直箭头引线 的本地化字符串。
        /// </summary>
        public static string ID_ModifyMleaderStyle_HeaderStraight {
            get {
                return ResourceManager.GetString("ID_ModifyMleaderStyle_HeaderStraight", resourceCulture);
            }
        }
        
        /// <summary>
        ///   查找类似 下部(Q) 的本地化字符串。
        /// </summary>
        public static string ID_ModifyMleaderStyle_lb_BottomAtt {
            get {
                return ResourceManager.GetString("ID_ModifyMleaderStyle_lb_BottomAtt", resourceCulture);
            }
        }
        
        /// <summary>
        ///   查找类似 Z 大小(S) 的本地化字符串。
        /// </summary>
        public static string ID_ModifyMleaderStyle_lb_BrkSize {
            get {
                return ResourceManager.GetString("ID_ModifyMleaderStyle_lb_BrkSize", resourceCulture);
            }
        }
        
        /// <summary>
        ///   查找类似 颜色(C) 的本地化字符串。
        /// </summary>
        public static string ID_ModifyMleaderStyle_lb_Color {
            get {
                return ResourceManager.GetString("ID_ModifyMleaderStyle_lb_Color", resourceCulture);
            }
        }
        
        /// <summary>
        ///   查找类似 默认文字(M) 的本地化字符串。
        /// </summary>
        public static string ID_ModifyMleaderStyle_lb_DefTxt {
            get {
                return ResourceManager.GetString("ID_ModifyMleaderStyle_lb_DefTxt", resourceCulture);
            }
        }
        
        /// <summary>
        ///   查找类似 基线间距(G) 的本地化字符串。
        /// </summary>
        public static string ID_ModifyMleaderStyle_lb_LandingGap {
            get {
                return ResourceManager.GetString("ID_ModifyMleaderStyle_lb_LandingGap", resourceCulture);
            }
        }
        
        /// <summary>
        ///   查找类似 左侧(T) 的本地化字符串。
        /// </summary>
        public static string ID_ModifyMleaderStyle_lb_LeftAtt {
            get {
                return ResourceManager.GetString("ID_ModifyMleaderStyle_lb_LeftAtt", resourceCulture);
            }
        }
        
        /// <summary>
        ///   查找类似 线型(E) 的本地化字符串。
        /// </summary>
        public static string ID_ModifyMleaderStyle_lb_Linetype {
            get {
                return ResourceManager.GetString("ID_ModifyMleaderStyle_lb_Linetype", resourceCulture);
            }
        }
        
        /// <summary>
        ///   查找类似 线宽(L) 的本地化字符串。
        /// </summary>
        public static string ID_ModifyMleaderStyle_lb_Lineweight {
            get {
                return ResourceManager.GetString("ID_ModifyMleaderStyle_lb_Lineweight", resourceCulture);
            }
        }
        
        /// <summary>
        ///   查找类似 类型(R) 的本地化字符串。
        /// </summary>
        public static string ID_ModifyMleaderStyle_lb_MleaderType {
            get {
                return ResourceManager.GetString("ID_ModifyMleaderStyle_lb_MleaderType", resourceCulture);
            }
        }
        
        /// <summary>
        ///   查找类似 右侧(Y) 的本地化字符串。
        /// </summary>
        public static string ID_ModifyMleaderStyle_lb_RightAtt {
            get {
                return ResourceManager.GetString("ID_ModifyMleaderStyle_lb_RightAtt", resourceCulture);
            }
        }
        
        /// <summary>
        ///   查找类似 大小(Z) 的本地化字符串。
        /// </summary>
        public static string ID_ModifyMleaderStyle_lb_Size {
            get {
                return ResourceManager.GetString("ID_ModifyMleaderStyle_lb_Size", resourceCulture);
            }
        }
        
        /// <summary>
        ///   查找类似 符号(K) 的本地化字符串。
        /// </summary>
        public static string ID_ModifyMleaderStyle_lb_Symbol {
            get {
                return ResourceManager.GetString("ID_ModifyMleaderStyle_lb_Symbol", resourceCulture);
            }
        }
        
        /// <summary>
        ///   查找类似 顶部(T) 的本地化字符串。
        /// </summary>
        public static string ID_ModifyMleaderStyle_lb_TopAtt {
            get {
                return ResourceManager.GetString("ID_ModifyMleaderStyle_lb_TopAtt", resourceCulture);
            }
        }
        
        /// <summary>
        ///   查找类似 文字角度(T) 的本地化字符串。
        /// </summary>
        public static string ID_ModifyMleaderStyle_lb_TxtAng {
            get {
                return ResourceManager.GetString("ID_ModifyMleaderStyle_lb_TxtAng", resourceCulture);
            }
        }
        
        /// <summary>
        ///   查找类似 文字颜色(X) 的本地化字符串。
        /// </summary>
        public static string ID_ModifyMleaderStyle_lb_TxtColor {
            get {
                return ResourceManager.GetString("ID_ModifyMleaderStyle_lb_TxtColor", resourceCulture);
            }
        }
        
        /// <summary>
        ///   查找类似 文字高度(H) 的本地化字符串。
        /// </summary>
        public static string ID_ModifyMleaderStyle_lb_TxtHeight {
            get {
                return ResourceManager.GetString("ID_ModifyMleaderStyle_lb_TxtHeight", resourceCulture);
            }
        }
        
        /// <summary>
        ///   查找类似 文字样式(S) 的本地化字符串。
        /// </summary>
        public static string ID_ModifyMleaderStyle_lb_TxtStyle {
            get {
                return ResourceManager.GetString("ID_ModifyMleaderStyle_lb_TxtStyle", resourceCulture);
            }
        }
        
        /// <summary>
        ///   查找类似 类型(Y) 的本地化字符串。
        /// </summary>
        public static string ID_ModifyMleaderStyle_lb_Type {
            get {
                return ResourceManager.GetString("ID_ModifyMleaderStyle_lb_Type", resourceCulture);
            }
        }
        
        /// <summary>
        ///   查找类似 仅当垂直文字时(P) 的本地化字符串。
        /// </summary>
        public static string ID_ModifyMleaderStyle_rb_ArrVer {
            get {
                return ResourceManager.GetString("ID_ModifyMleaderStyle_rb_ArrVer", resourceCulture);
            }
        }
        
        /// <summary>
        ///   查找类似 始终水平放置文字(N) 的本地化字符串。
        /// </summary>
        public static string ID_ModifyMleaderStyle_rb_AttHor {
            get {
                return ResourceManager.GetString("ID_ModifyMleaderStyle_rb_AttHor", resourceCulture);
            }
        }
        
        /// <summary>
        ///   查找类似 引线与内容 的本地化字符串。
        /// </summary>
        public static string ID_ModifyMleaderStyle_Tab1 {
            get {
                return ResourceManager.GetString("ID_ModifyMleaderStyle_Tab1", resourceCulture);
            }
        }
        
        /// <summary>
        ///   查找类似 多行文字 的本地化字符串。
        /// </summary>
        public static string ID_ModifyMleaderStyle_Tab2 {
            get {
                return ResourceManager.GetString("ID_ModifyMleaderStyle_Tab2", resourceCulture);
            }
        }
        
        /// <summary>
        ///   查找类似 块 的本地化字符串。
        /// </summary>
        public static string ID_ModifyMleaderStyle_Tab3 {
            get {
                return ResourceManager.GetString("ID_ModifyMleaderStyle_Tab3", resourceCulture);
            }
        }
        
        /// <summary>
        ///   查找类似 未经编辑的多行文字 的本地化字符串。
        /// </summary>
        public static string ID_ModifyMleaderStyle_tb_DefMtxt {
            get {
                return ResourceManager.GetString("ID_ModifyMleaderStyle_tb_DefMtxt", resourceCulture);
            }
        }
        
        /// <summary>
        ///   查找类似 引线预览 的本地化字符串。
        /// </summary>
        public static string ID_ModifyMleaderStyle_tb_Info {
            get {
                return ResourceManager.GetString("ID_ModifyMleaderStyle_tb_Info", resourceCulture);
            }
        }
        
        /// <summary>
        ///   查找类似 修改多重引线样式：Standard 的本地化字符串。
        /// </summary>
        public static string ID_ModifyMleaderStyle_Title {
            get {
                return ResourceManager.GetString("ID_ModifyMleaderStyle_Title", resourceCulture);
            }
        }
        
        /// <summary>
        ///   查找类似 显示 的本地化字符串。
        /// </summary>
        public static string ID_ModifyMLineStyle_cb_DispJoints {
            get {
                return ResourceManager.GetString("ID_ModifyMLineStyle_cb_DispJoints", resourceCulture);
            }
        }
        
        /// <summary>
        ///   查找类似 开口 的本地化字符串。
        /// </summary>
        public static string ID_ModifyMLineStyle_cb_Open {
            get {
                return ResourceManager.GetString("ID_ModifyMLineStyle_cb_Open", resourceCulture);
            }
        }
        
        /// <summary>
        ///   查找类似 端点封口 的本地化字符串。
        /// </summary>
        public static string ID_ModifyMLineStyle_gb_Caps {
            get {
                return ResourceManager.GetString("ID_ModifyMLineStyle_gb_Caps", resourceCulture);
            }
        }
        
        /// <summary>
        ///   查找类似 元素 的本地化字符串。
        /// </summary>
        public static string ID_ModifyMLineStyle_gb_Elements {
            get {
                return ResourceManager.GetString("ID_ModifyMLineStyle_gb_Elements", resourceCulture);
            }
        }
        
        /// <summary>
        ///   查找类似 填充 的本地化字符串。
        /// </summary>
        public static string ID_ModifyMLineStyle_gb_Fill {
            get {
                return ResourceManager.GetString("ID_ModifyMLineStyle_gb_Fill", resourceCulture);
            }
        }
        
        /// <summary>
        ///   查找类似 接合点 的本地化字符串。
        /// </summary>
        public static string ID_ModifyMLineStyle_gb_Joints {
            get {
                return ResourceManager.GetString("ID_ModifyMLineStyle_gb_Joints", resourceCulture);
            }
        }
        
        /// <summary>
        ///   查找类似 颜色 的本地化字符串。
        /// </summary>
        public static string ID_ModifyMLineStyle_HeaderColor {
            get {
                return ResourceManager.GetString("ID_ModifyMLineStyle_HeaderColor", resourceCulture);
            }
        }
        
        /// <summary>
        ///   查找类似 线型 的本地化字符串。
        /// </summary>
        public static string ID_ModifyMLineStyle_HeaderLinetype {
            get {
                return ResourceManager.GetString("ID_ModifyMLineStyle_HeaderLinetype", resourceCulture);
            }
        }
        
        /// <summary>
        ///   查找类似 偏移 的本地化字符串。
        /// </summary>
        public static string ID_ModifyMLineStyle_HeaderOffset {
            get {
                return ResourceManager.GetString("ID_ModifyMLineStyle_HeaderOffset", resourceCulture);
            }
        }
        
        /// <summary>
        ///   查找类似 颜色 的本地化字符串。
        /// </summary>
        public static string ID_ModifyMLineStyle_lb_Color {
            get {
                return ResourceManager.GetString("ID_ModifyMLineStyle_lb_Color", resourceCulture);
            }
        }
        
        /// <summary>
        ///   查找类似 说明： 的本地化字符串。
        /// </summary>
        public static string ID_ModifyMLineStyle_lb_Desc {
            get {
                return ResourceManager.GetString("ID_ModifyMLineStyle_lb_Desc", resourceCulture);
            }
        }
        
        /// <summary>
        ///   查找类似 线型 的本地化字符串。
        /// </summary>
        public static string ID_ModifyMLineStyle_lb_Linetype {
            get {
                return ResourceManager.GetString("ID_ModifyMLineStyle_lb_Linetype", resourceCulture);
            }
        }
        
        /// <summary>
        ///   查找类似 线偏移： 的本地化字符串。
        /// </summary>
        public static string ID_ModifyMLineStyle_lb_Offset {
            get {
                return ResourceManager.GetString("ID_ModifyMLineStyle_lb_Offset", resourceCulture);
            }
        }
        
        /// <summary>
        ///   查找类似 角度 的本地化字符串。
        /// </summary>
        public static string ID_ModifyMLineStyle_tb_Angle {
            get {
                return ResourceManager.GetString("ID_ModifyMLineStyle_tb_Angle", resourceCulture);
            }
        }
        
        /// <summary>
        ///   查找类似 端点 的本地化字符串。
        /// </summary>
        public static string ID_ModifyMLineStyle_tb_End {
            get {
                return ResourceManager.GetString("ID_ModifyMLineStyle_tb_End", resourceCulture);
            }
        }
        
        /// <summary>
        ///   查找类似 内弧 的本地化字符串。
        /// </summary>
        public static string ID_ModifyMLineStyle_tb_InnerArc {
            get {
                return ResourceManager.GetString("ID_ModifyMLineStyle_tb_InnerArc", resourceCulture);
            }
        }
        
        /// <summary>
        ///   查找类似 直线 的本地化字符串。
        /// </summary>
        public static string ID_ModifyMLineStyle_tb_Line {
            get {
                return ResourceManager.GetString("ID_ModifyMLineStyle_tb_Line", resourceCulture);
            }
        }
        
        /// <summary>
        ///   查找类似 外弧 的本地化字符串。
        /// </summary>
        public static string ID_ModifyMLineStyle_tb_OuterArc {
            get {
                return ResourceManager.GetString("ID_ModifyMLineStyle_tb_OuterArc", resourceCulture);
            }
        }
        
        /// <summary>
        ///   查找类似 起点 的本地化字符串。
        /// </summary>
        public static string ID_ModifyMLineStyle_tb_Start {
            get {
                return ResourceManager.GetString("ID_ModifyMLineStyle_tb_Start", resourceCulture);
            }
        }
        
        /// <summary>
        ///   查找类似 修改多线样式 的本地化字符串。
        /// </summary>
        public static string ID_ModifyMLineStyle_Title {
            get {
                return ResourceManager.GetString("ID_ModifyMLineStyle_Title", resourceCulture);
            }
        }
        
        /// <summary>
        ///   查找类似 双向(D) 的本地化字符串。
        /// </summary>
        public static string ID_ModifyTableStyle_cb_double {
            get {
                return ResourceManager.GetString("ID_ModifyTableStyle_cb_double", resourceCulture);
            }
        }
        
        /// <summary>
        ///   查找类似 创建行/列时合并单元格(M) 的本地化字符串。
        /// </summary>
        public static string ID_ModifyTableStyle_cb_merge {
            get {
                return ResourceManager.GetString("ID_ModifyTableStyle_cb_merge", resourceCulture);
            }
        }
        
        /// <summary>
        ///   查找类似 单元样式预览 的本地化字符串。
        /// </summary>
        public static string ID_ModifyTableStyle_cb_preview {
            get {
                return ResourceManager.GetString("ID_ModifyTableStyle_cb_preview", resourceCulture);
            }
        }
        
        /// <summary>
        ///   查找类似 单元格式 的本地化字符串。
        /// </summary>
        public static string ID_ModifyTableStyle_gb_cell {
            get {
                return ResourceManager.GetString("ID_ModifyTableStyle_gb_cell", resourceCulture);
            }
        }
        
        /// <summary>
        ///   查找类似 常规 的本地化字符串。
        /// </summary>
        public static string ID_ModifyTableStyle_gb_general {
            get {
                return ResourceManager.GetString("ID_ModifyTableStyle_gb_general", resourceCulture);
            }
        }
        
        /// <summary>
        ///   查找类似 页边距 的本地化字符串。
        /// </summary>
        public static string ID_ModifyTableStyle_gb_margins {
            get {
                return ResourceManager.GetString("ID_ModifyTableStyle_gb_margins", resourceCulture);
            }
        }
        
        /// <summary>
        ///   查找类似 特性 的本地化字符串。
        /// </summary>
        public static string ID_ModifyTableStyle_gb_properties {
            get {
                return ResourceManager.GetString("ID_ModifyTableStyle_gb_properties", resourceCulture);
            }
        }
        
        public static string ID_ModifyTableStyle_lb_align {
            get {
                return ResourceManager.GetString("ID_ModifyTableStyle_lb_align", resourceCulture);
            }
        }
        
        /// <summary>
        ///   查找类似 角度 的本地化字符串。
        /// </summary>
        public static string ID_ModifyTableStyle_lb_angle {
            get {
                return ResourceManager.GetString("ID_ModifyTableStyle_lb_angle", resourceCulture);
            }
        }
        
        /// <summary>
        ///   查找类似 颜色 的本地化字符串。
        /// </summary>
        public static string ID_ModifyTableStyle_lb_color {
            get {
                return ResourceManager.GetString("ID_ModifyTableStyle_lb_color", resourceCulture);
            }
        }
        
        /// <summary>
        ///   查找类似 表格方向 的本地化字符串。
        /// </summary>
        public static string ID_ModifyTableStyle_lb_direction {
            get {
                return ResourceManager.GetString("ID_ModifyTableStyle_lb_direction", resourceCulture);
            }
        }
        
        /// <summary>
        ///   查找类似 背景 的本地化字符串。
        /// </summary>
        public static string ID_ModifyTableStyle_lb_fill {
            get {
                return ResourceManager.GetString("ID_ModifyTableStyle_lb_fill", resourceCulture);
            }
        }
        
        /// <summary>
        ///   查找类似 单元样式 的本地化字符串。
        /// </summary>
        public static string ID_ModifyTableStyle_lb_format {
            get {
                return ResourceManager.GetString("ID_ModifyTableStyle_lb_format", resourceCulture);
            }
        }
        
        /// <summary>
        ///   查找类似 文字高度 的本地化字符串。
        /// </summary>
        public static string ID_ModifyTableStyle_lb_height {
            get {
                return ResourceManager.GetString("ID_ModifyTableStyle_lb_height", resourceCulture);
            }
        }
        
        /// <summary>
        ///   查找类似 水平 的本地化字符串。
        /// </summary>
        public static string ID_ModifyTableStyle_lb_horizon {
            get {
                return ResourceManager.GetString("ID_ModifyTableStyle_lb_horizon", resourceCulture);
            }
        }
        
        /// <summary>
        ///   查找类似 线型 的本地化字符串。
        /// </summary>
        public static string ID_ModifyTableStyle_lb_lt {
            get {
                return ResourceManager.GetString("ID_ModifyTableStyle_lb_lt", resourceCulture);
            }
        }
        
        /// <summary>
        ///   查找类似 线宽 的本地化字符串。
        /// </summary>
        public static string ID_ModifyTableStyle_lb_lwt {
            get {
                return ResourceManager.GetString("ID_ModifyTableStyle_lb_lwt", resourceCulture);
            }
        }
        
        /// <summary>
        ///   查找类似 间距 的本地化字符串。
        /// </summary>
        public static string ID_ModifyTableStyle_lb_spacing {
            get {
                return ResourceManager.GetString("ID_ModifyTableStyle_lb_spacing", resourceCulture);
            }
        }
        
        /// <summary>
        ///   查找类似 表格样式 的本地化字符串。
        /// </summary>
        public static string ID_ModifyTableStyle_lb_style {
            get {
                return ResourceManager.GetString("ID_ModifyTableStyle_lb_style", resourceCulture);
            }
        }
        
        /// <summary>
        ///   查找类似 文字颜色 的本地化字符串。
        /// </summary>
        public static string ID_ModifyTableStyle_lb_tcolor {
            get {
                return ResourceManager.GetString("ID_ModifyTableStyle_lb_tcolor", resourceCulture);
            }
        }
        
        /// <summary>
        ///   查找类似 数据类型 的本地化字符串。
        /// </summary>
        public static string ID_ModifyTableStyle_lb_type {
            get {
                return ResourceManager.GetString("ID_ModifyTableStyle_lb_type", resourceCulture);
            }
        }
        
        /// <summary>
        ///   查找类似 垂直 的本地化字符串。
        /// </summary>
        public static string ID_ModifyTableStyle_lb_vertical {
            get {
                return ResourceManager.GetString("ID_ModifyTableStyle_lb_vertical", resourceCulture);
            }
        }
        
        /// <summary>
        ///   查找类似 边框 的本地化字符串。
        /// </summary>
        public static string ID_ModifyTableStyle_tb_border {
            get {
                return ResourceManager.GetString("ID_ModifyTableStyle_tb_border", resourceCulture);
            }
        }
        
        /// <summary>
        ///   查找类似 边框 的本地化字符串。
        /// </summary>
        public static string ID_ModifyTableStyle_ti_borders {
            get {
                return ResourceManager.GetString("ID_ModifyTableStyle_ti_borders", resourceCulture);
            }
        }
        
        /// <summary>
        ///   查找类似 常规 的本地化字符串。
        /// </summary>
        public static string ID_ModifyTableStyle_ti_general {
            get {
                return ResourceManager.GetString("ID_ModifyTableStyle_ti_general", resourceCulture);
            }
        }
        
        /// <summary>
        ///   查找类似 文字 的本地化字符串。
        /// </summary>
        public static string ID_ModifyTableStyle_ti_text {
            get {
                return ResourceManager.GetString("ID_ModifyTableStyle_ti_text", resourceCulture);
            }
        }
        
        /// <summary>
        ///   查找类似 修改表格样式：Standard 的本地化字符串。
        /// </summary>
        public static string ID_ModifyTableStyle_Title {
            get {
                return ResourceManager.GetString("ID_ModifyTableStyle_Title", resourceCulture);
            }
        }
        
        /// <summary>
        ///   查找类似 新单元样式 的本地化字符串。
        /// </summary>
        public static string ID_NewCellStyle_Title {
            get {
                return ResourceManager.GetString("ID_NewCellStyle_Title", resourceCulture);
            }
        }
        
        /// <summary>
        ///   查找类似 继续 的本地化字符串。
        /// </summary>
        public static string ID_NewDimStyle_ContinueTitle {
            get {
                return ResourceManager.GetString("ID_NewDimStyle_ContinueTitle", resourceCulture);
            }
        }
        
        /// <summary>
        ///   查找类似 新标注样式 的本地化字符串。
        /// </summary>
        public static string ID_NewDimStyle_Title {
            get {
                return ResourceManager.GetString("ID_NewDimStyle_Title", resourceCulture);
            }
        }
        
        /// <summary>
        ///   查找类似 继续 的本地化字符串。
        /// </summary>
        public static string ID_NewMleaderStyle_ContinueTitle {
            get {
                return ResourceManager.GetString("ID_NewMleaderStyle_ContinueTitle", resourceCulture);
            }
        }
        
        /// <summary>
        ///   查找类似 新多重引线样式 的本地化字符串。
        /// </summary>
        public static string ID_NewMleaderStyle_Title {
            get {
                return ResourceManager.GetString("ID_NewMleaderStyle_Title", resourceCulture);
            }
        }
        
        /// <summary>
        ///   查找类似 继续 的本地化字符串。
        /// </summary>
        public static string ID_NewMlineStyle_ContinueTitle {
            get {
                return ResourceManager.GetString("ID_NewMlineStyle_ContinueTitle", resourceCulture);
            }
        }
        
        /// <summary>
        ///   查找类似 新建多线样式 的本地化字符串。
        /// </summary>
        public static string ID_NewMlineStyle_Title {
            get {
                return ResourceManager.GetString("ID_NewMlineStyle_Title", resourceCulture);
            }
        }
        
        /// <summary>
        ///   查找类似 新样式名： 的本地化字符串。
        /// </summary>
        public static string ID_NewStyle_lb_name {
            get {
                return ResourceManager.GetString("ID_NewStyle_lb_name", resourceCulture);
            }
        }
        
        /// <summary>
        ///   查找类似 基础样式： 的本地化字符串。
        /// </summary>
        public static string ID_NewStyle_lb_start {
            get {
                return ResourceManager.GetString("ID_NewStyle_lb_start", resourceCulture);
            }
        }
    }
}
