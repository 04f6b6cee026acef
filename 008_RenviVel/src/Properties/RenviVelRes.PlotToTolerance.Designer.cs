namespace RenviVel.Properties {
    public partial class RenviVelRes {
        
        public static string ID_Plot_tb_units {
            get {
                return ResourceManager.GetString("ID_Plot_tb_units", resourceCulture);
            }
        }
        
        public static string ID_Plot_tb_where {
            get {
                return ResourceManager.GetString("ID_Plot_tb_where", resourceCulture);
            }
        }
        
        public static string ID_Plot_tb_x {
            get {
                return ResourceManager.GetString("ID_Plot_tb_x", resourceCulture);
            }
        }
        
        public static string ID_Plot_tb_y {
            get {
                return ResourceManager.GetString("ID_Plot_tb_y", resourceCulture);
            }
        }
        
        public static string ID_Plot_Title {
            get {
                return ResourceManager.GetString("ID_Plot_Title", resourceCulture);
            }
        }
        
        public static string ID_PlotStamp_ButtonAddEdit {
            get {
                return ResourceManager.GetString("ID_PlotStamp_ButtonAddEdit", resourceCulture);
            }
        }
        
        public static string ID_PlotStamp_ButtonAdvanced {
            get {
                return ResourceManager.GetString("ID_PlotStamp_ButtonAdvanced", resourceCulture);
            }
        }
        
        public static string ID_PlotStamp_cb_datetime {
            get {
                return ResourceManager.GetString("ID_PlotStamp_cb_datetime", resourceCulture);
            }
        }
        
        public static string ID_PlotStamp_cb_devicename {
            get {
                return ResourceManager.GetString("ID_PlotStamp_cb_devicename", resourceCulture);
            }
        }
        
        public static string ID_PlotStamp_cb_drawingname {
            get {
                return ResourceManager.GetString("ID_PlotStamp_cb_drawingname", resourceCulture);
            }
        }
        
        public static string ID_PlotStamp_cb_layoutname {
            get {
                return ResourceManager.GetString("ID_PlotStamp_cb_layoutname", resourceCulture);
            }
        }
        
        public static string ID_PlotStamp_cb_loginname {
            get {
                return ResourceManager.GetString("ID_PlotStamp_cb_loginname", resourceCulture);
            }
        }
        
        public static string ID_PlotStamp_cb_papersize {
            get {
                return ResourceManager.GetString("ID_PlotStamp_cb_papersize", resourceCulture);
            }
        }
        
        public static string ID_PlotStamp_cb_plotscale {
            get {
                return ResourceManager.GetString("ID_PlotStamp_cb_plotscale", resourceCulture);
            }
        }
        
        public static string ID_PlotStamp_gb_Field {
            get {
                return ResourceManager.GetString("ID_PlotStamp_gb_Field", resourceCulture);
            }
        }
        
        public static string ID_PlotStamp_gb_ParaFile {
            get {
                return ResourceManager.GetString("ID_PlotStamp_gb_ParaFile", resourceCulture);
            }
        }
        
        public static string ID_PlotStamp_gb_Preview {
            get {
                return ResourceManager.GetString("ID_PlotStamp_gb_Preview", resourceCulture);
            }
        }
        
        public static string ID_PlotStamp_gb_UserDef {
            get {
                return ResourceManager.GetString("ID_PlotStamp_gb_UserDef", resourceCulture);
            }
        }
        
        public static string ID_PlotStamp_Title {
            get {
                return ResourceManager.GetString("ID_PlotStamp_Title", resourceCulture);
            }
        }
        
        public static string ID_PlotStampAdv_cb_logfile {
            get {
                return ResourceManager.GetString("ID_PlotStampAdv_cb_logfile", resourceCulture);
            }
        }
        
        public static string ID_PlotStampAdv_cb_singleline {
            get {
                return ResourceManager.GetString("ID_PlotStampAdv_cb_singleline", resourceCulture);
            }
        }
        
        public static string ID_PlotStampAdv_cb_upsidedown {
            get {
                return ResourceManager.GetString("ID_PlotStampAdv_cb_upsidedown", resourceCulture);
            }
        }
        
        public static string ID_PlotStampAdv_cbi_Loc1 {
            get {
                return ResourceManager.GetString("ID_PlotStampAdv_cbi_Loc1", resourceCulture);
            }
        }
        
        public static string ID_PlotStampAdv_cbi_Loc2 {
            get {
                return ResourceManager.GetString("ID_PlotStampAdv_cbi_Loc2", resourceCulture);
            }
        }
        
        public static string ID_PlotStampAdv_cbi_Loc3 {
            get {
                return ResourceManager.GetString("ID_PlotStampAdv_cbi_Loc3", resourceCulture);
            }
        }
        
        public static string ID_PlotStampAdv_cbi_Loc4 {
            get {
                return ResourceManager.GetString("ID_PlotStampAdv_cbi_Loc4", resourceCulture);
            }
        }
        
        public static string ID_PlotStampAdv_cbi_Orientation1 {
            get {
                return ResourceManager.GetString("ID_PlotStampAdv_cbi_Orientation1", resourceCulture);
            }
        }
        
        public static string ID_PlotStampAdv_cbi_Orientation2 {
            get {
                return ResourceManager.GetString("ID_PlotStampAdv_cbi_Orientation2", resourceCulture);
            }
        }
        
        public static string ID_PlotStampAdv_cbi_Units1 {
            get {
                return ResourceManager.GetString("ID_PlotStampAdv_cbi_Units1", resourceCulture);
            }
        }
        
        public static string ID_PlotStampAdv_cbi_Units2 {
            get {
                return ResourceManager.GetString("ID_PlotStampAdv_cbi_Units2", resourceCulture);
            }
        }
        
        public static string ID_PlotStampAdv_cbi_Units3 {
            get {
                return ResourceManager.GetString("ID_PlotStampAdv_cbi_Units3", resourceCulture);
            }
        }
        
        public static string ID_PlotStampAdv_gb_LocOfs {
            get {
                return ResourceManager.GetString("ID_PlotStampAdv_gb_LocOfs", resourceCulture);
            }
        }
        
        public static string ID_PlotStampAdv_gb_LogLoc {
            get {
                return ResourceManager.GetString("ID_PlotStampAdv_gb_LogLoc", resourceCulture);
            }
        }
        
        public static string ID_PlotStampAdv_gb_TxtProps {
            get {
                return ResourceManager.GetString("ID_PlotStampAdv_gb_TxtProps", resourceCulture);
            }
        }
        
        public static string ID_PlotStampAdv_gb_Unit {
            get {
                return ResourceManager.GetString("ID_PlotStampAdv_gb_Unit", resourceCulture);
            }
        }
        
        public static string ID_PlotStampAdv_lb_Fonts {
            get {
                return ResourceManager.GetString("ID_PlotStampAdv_lb_Fonts", resourceCulture);
            }
        }
        
        public static string ID_PlotStampAdv_lb_Height {
            get {
                return ResourceManager.GetString("ID_PlotStampAdv_lb_Height", resourceCulture);
            }
        }
        
        public static string ID_PlotStampAdv_lb_Loc {
            get {
                return ResourceManager.GetString("ID_PlotStampAdv_lb_Loc", resourceCulture);
            }
        }
        
        public static string ID_PlotStampAdv_lb_Orientation {
            get {
                return ResourceManager.GetString("ID_PlotStampAdv_lb_Orientation", resourceCulture);
            }
        }
        
        public static string ID_PlotStampAdv_lb_Units {
            get {
                return ResourceManager.GetString("ID_PlotStampAdv_lb_Units", resourceCulture);
            }
        }
        
        public static string ID_PlotStampAdv_lb_XOfs {
            get {
                return ResourceManager.GetString("ID_PlotStampAdv_lb_XOfs", resourceCulture);
            }
        }
        
        public static string ID_PlotStampAdv_lb_YOfs {
            get {
                return ResourceManager.GetString("ID_PlotStampAdv_lb_YOfs", resourceCulture);
            }
        }
        
        public static string ID_PlotStampAdv_rb_paper {
            get {
                return ResourceManager.GetString("ID_PlotStampAdv_rb_paper", resourceCulture);
            }
        }
        
        public static string ID_PlotStampAdv_rb_printable {
            get {
                return ResourceManager.GetString("ID_PlotStampAdv_rb_printable", resourceCulture);
            }
        }
        
        public static string ID_PlotStampAdv_Title {
            get {
                return ResourceManager.GetString("ID_PlotStampAdv_Title", resourceCulture);
            }
        }
        
        public static string ID_PointStyle_lb_Size {
            get {
                return ResourceManager.GetString("ID_PointStyle_lb_Size", resourceCulture);
            }
        }
        
        public static string ID_PointStyle_rb_absolute {
            get {
                return ResourceManager.GetString("ID_PointStyle_rb_absolute", resourceCulture);
            }
        }
        
        public static string ID_PointStyle_rb_relative {
            get {
                return ResourceManager.GetString("ID_PointStyle_rb_relative", resourceCulture);
            }
        }
        
        public static string ID_PointStyle_Title {
            get {
                return ResourceManager.GetString("ID_PointStyle_Title", resourceCulture);
            }
        }
        
        public static string ID_PointStyle_Unit {
            get {
                return ResourceManager.GetString("ID_PointStyle_Unit", resourceCulture);
            }
        }
        
        public static string ID_Publish_AddDlg_Filter {
            get {
                return ResourceManager.GetString("ID_Publish_AddDlg_Filter", resourceCulture);
            }
        }
        
        public static string ID_Publish_AddDlg_Title {
            get {
                return ResourceManager.GetString("ID_Publish_AddDlg_Title", resourceCulture);
            }
        }
        
        public static string ID_Publish_ButtonAdd {
            get {
                return ResourceManager.GetString("ID_Publish_ButtonAdd", resourceCulture);
            }
        }
        
        public static string ID_Publish_ButtonBrowse {
            get {
                return ResourceManager.GetString("ID_Publish_ButtonBrowse", resourceCulture);
            }
        }
        
        public static string ID_Publish_ButtonDown {
            get {
                return ResourceManager.GetString("ID_Publish_ButtonDown", resourceCulture);
            }
        }
        
        public static string ID_Publish_ButtonPublish {
            get {
                return ResourceManager.GetString("ID_Publish_ButtonPublish", resourceCulture);
            }
        }
        
        public static string ID_Publish_ButtonRemove {
            get {
                return ResourceManager.GetString("ID_Publish_ButtonRemove", resourceCulture);
            }
        }
        
        public static string ID_Publish_ButtonUp {
            get {
                return ResourceManager.GetString("ID_Publish_ButtonUp", resourceCulture);
            }
        }
        
        public static string ID_Publish_cb_layout {
            get {
                return ResourceManager.GetString("ID_Publish_cb_layout", resourceCulture);
            }
        }
        
        public static string ID_Publish_cb_model {
            get {
                return ResourceManager.GetString("ID_Publish_cb_model", resourceCulture);
            }
        }
        
        public static string ID_Publish_cbi_DWFTypes1 {
            get {
                return ResourceManager.GetString("ID_Publish_cbi_DWFTypes1", resourceCulture);
            }
        }
        
        public static string ID_Publish_cbi_DWFTypes2 {
            get {
                return ResourceManager.GetString("ID_Publish_cbi_DWFTypes2", resourceCulture);
            }
        }
        
        public static string ID_Publish_DefPageSetup {
            get {
                return ResourceManager.GetString("ID_Publish_DefPageSetup", resourceCulture);
            }
        }
        
        public static string ID_Publish_DwgSetDlg_Filter {
            get {
                return ResourceManager.GetString("ID_Publish_DwgSetDlg_Filter", resourceCulture);
            }
        }
        
        public static string ID_Publish_DwgSetDlg_Title {
            get {
                return ResourceManager.GetString("ID_Publish_DwgSetDlg_Title", resourceCulture);
            }
        }
        
        public static string ID_Publish_gb_AddDWGInc {
            get {
                return ResourceManager.GetString("ID_Publish_gb_AddDWGInc", resourceCulture);
            }
        }
        
        public static string ID_Publish_gb_DWFOpts {
            get {
                return ResourceManager.GetString("ID_Publish_gb_DWFOpts", resourceCulture);
            }
        }
        
        public static string ID_Publish_gb_FileList {
            get {
                return ResourceManager.GetString("ID_Publish_gb_FileList", resourceCulture);
            }
        }
        
        public static string ID_Publish_gb_PublishTo {
            get {
                return ResourceManager.GetString("ID_Publish_gb_PublishTo", resourceCulture);
            }
        }
        
        public static string ID_Publish_HeaderDWGName {
            get {
                return ResourceManager.GetString("ID_Publish_HeaderDWGName", resourceCulture);
            }
        }
        
        public static string ID_Publish_HeaderPageSetup {
            get {
                return ResourceManager.GetString("ID_Publish_HeaderPageSetup", resourceCulture);
            }
        }
        
        public static string ID_Publish_lb_DWFTypes {
            get {
                return ResourceManager.GetString("ID_Publish_lb_DWFTypes", resourceCulture);
            }
        }
        
        public static string ID_Publish_lb_ExportFile {
            get {
                return ResourceManager.GetString("ID_Publish_lb_ExportFile", resourceCulture);
            }
        }
        
        public static string ID_Publish_lb_Share {
            get {
                return ResourceManager.GetString("ID_Publish_lb_Share", resourceCulture);
            }
        }
        
        public static string ID_Publish_rb_dwf {
            get {
                return ResourceManager.GetString("ID_Publish_rb_dwf", resourceCulture);
            }
        }
        
        public static string ID_Publish_rb_printer {
            get {
                return ResourceManager.GetString("ID_Publish_rb_printer", resourceCulture);
            }
        }
        
        public static string ID_Publish_Title {
            get {
                return ResourceManager.GetString("ID_Publish_Title", resourceCulture);
            }
        }
        
        public static string ID_Purge_ButtonPurge {
            get {
                return ResourceManager.GetString("ID_Purge_ButtonPurge", resourceCulture);
            }
        }
        
        public static string ID_Purge_ButtonPurgeAll {
            get {
                return ResourceManager.GetString("ID_Purge_ButtonPurgeAll", resourceCulture);
            }
        }
        
        public static string ID_Purge_cb_confirm {
            get {
                return ResourceManager.GetString("ID_Purge_cb_confirm", resourceCulture);
            }
        }
        
        public static string ID_Purge_cb_nested {
            get {
                return ResourceManager.GetString("ID_Purge_cb_nested", resourceCulture);
            }
        }
        
        public static string ID_Purge_rb_cannotpurge {
            get {
                return ResourceManager.GetString("ID_Purge_rb_cannotpurge", resourceCulture);
            }
        }
        
        public static string ID_Purge_rb_canpurge {
            get {
                return ResourceManager.GetString("ID_Purge_rb_canpurge", resourceCulture);
            }
        }
        
        public static string ID_Purge_tb_detail {
            get {
                return ResourceManager.GetString("ID_Purge_tb_detail", resourceCulture);
            }
        }
        
        public static string ID_Purge_tb_NotUsed {
            get {
                return ResourceManager.GetString("ID_Purge_tb_NotUsed", resourceCulture);
            }
        }
        
        public static string ID_Purge_tb_Used {
            get {
                return ResourceManager.GetString("ID_Purge_tb_Used", resourceCulture);
            }
        }
        
        public static string ID_Purge_Title {
            get {
                return ResourceManager.GetString("ID_Purge_Title", resourceCulture);
            }
        }
        
        public static string ID_QSelect_cb_AppToCur {
            get {
                return ResourceManager.GetString("ID_QSelect_cb_AppToCur", resourceCulture);
            }
        }
        
        public static string ID_QSelect_cbi_AppTo1 {
            get {
                return ResourceManager.GetString("ID_QSelect_cbi_AppTo1", resourceCulture);
            }
        }
        
        public static string ID_QSelect_cbi_AppTo2 {
            get {
                return ResourceManager.GetString("ID_QSelect_cbi_AppTo2", resourceCulture);
            }
        }
        
        public static string ID_QSelect_gb_HowToApp {
            get {
                return ResourceManager.GetString("ID_QSelect_gb_HowToApp", resourceCulture);
            }
        }
        
        public static string ID_QSelect_lb_AppTo {
            get {
                return ResourceManager.GetString("ID_QSelect_lb_AppTo", resourceCulture);
            }
        }
        
        public static string ID_QSelect_lb_ObjType {
            get {
                return ResourceManager.GetString("ID_QSelect_lb_ObjType", resourceCulture);
            }
        }
        
        public static string ID_QSelect_lb_Operators {
            get {
                return ResourceManager.GetString("ID_QSelect_lb_Operators", resourceCulture);
            }
        }
        
        public static string ID_QSelect_lb_Props {
            get {
                return ResourceManager.GetString("ID_QSelect_lb_Props", resourceCulture);
            }
        }
        
        public static string ID_QSelect_lb_Value {
            get {
                return ResourceManager.GetString("ID_QSelect_lb_Value", resourceCulture);
            }
        }
        
        public static string ID_QSelect_rb_exclude {
            get {
                return ResourceManager.GetString("ID_QSelect_rb_exclude", resourceCulture);
            }
        }
        
        public static string ID_QSelect_rb_include {
            get {
                return ResourceManager.GetString("ID_QSelect_rb_include", resourceCulture);
            }
        }
        
        public static string ID_QSelect_Title {
            get {
                return ResourceManager.GetString("ID_QSelect_Title", resourceCulture);
            }
        }
        
        public static string ID_Rename_HeaderCurName {
            get {
                return ResourceManager.GetString("ID_Rename_HeaderCurName", resourceCulture);
            }
        }
        
        public static string ID_Rename_HeaderNewName {
            get {
                return ResourceManager.GetString("ID_Rename_HeaderNewName", resourceCulture);
            }
        }
        
        public static string ID_Rename_lb_Items {
            get {
                return ResourceManager.GetString("ID_Rename_lb_Items", resourceCulture);
            }
        }
        
        public static string ID_Rename_lb_NamedObj {
            get {
                return ResourceManager.GetString("ID_Rename_lb_NamedObj", resourceCulture);
            }
        }
        
        public static string ID_Rename_lbi_NamedObj1 {
            get {
                return ResourceManager.GetString("ID_Rename_lbi_NamedObj1", resourceCulture);
            }
        }
        
        public static string ID_Rename_lbi_NamedObj2 {
            get {
                return ResourceManager.GetString("ID_Rename_lbi_NamedObj2", resourceCulture);
            }
        }
        
        public static string ID_Rename_lbi_NamedObj3 {
            get {
                return ResourceManager.GetString("ID_Rename_lbi_NamedObj3", resourceCulture);
            }
        }
        
        public static string ID_Rename_lbi_NamedObj4 {
            get {
                return ResourceManager.GetString("ID_Rename_lbi_NamedObj4", resourceCulture);
            }
        }
        
        public static string ID_Rename_lbi_NamedObj5 {
            get {
                return ResourceManager.GetString("ID_Rename_lbi_NamedObj5", resourceCulture);
            }
        }
        
        public static string ID_Rename_lbi_NamedObj6 {
            get {
                return ResourceManager.GetString("ID_Rename_lbi_NamedObj6", resourceCulture);
            }
        }
        
        public static string ID_Rename_lbi_NamedObj7 {
            get {
                return ResourceManager.GetString("ID_Rename_lbi_NamedObj7", resourceCulture);
            }
        }
        
        public static string ID_Rename_lbi_NamedObj8 {
            get {
                return ResourceManager.GetString("ID_Rename_lbi_NamedObj8", resourceCulture);
            }
        }
        
        public static string ID_Rename_lbi_NamedObj9 {
            get {
                return ResourceManager.GetString("ID_Rename_lbi_NamedObj9", resourceCulture);
            }
        }
        
        public static string ID_Rename_Title {
            get {
                return ResourceManager.GetString("ID_Rename_Title", resourceCulture);
            }
        }
        
        public static string ID_Retry_ButtonRetry {
            get {
                return ResourceManager.GetString("ID_Retry_ButtonRetry", resourceCulture);
            }
        }
        
        public static string ID_Retry_ButtonSkip {
            get {
                return ResourceManager.GetString("ID_Retry_ButtonSkip", resourceCulture);
            }
        }
        
        public static string ID_Retry_Msg {
            get {
                return ResourceManager.GetString("ID_Retry_Msg", resourceCulture);
            }
        }
        
        public static string ID_Retry_Title {
            get {
                return ResourceManager.GetString("ID_Retry_Title", resourceCulture);
            }
        }
        
        public static string ID_RightClickCust_cb_turnon {
            get {
                return ResourceManager.GetString("ID_RightClickCust_cb_turnon", resourceCulture);
            }
        }
        
        public static string ID_RightClickCust_gb_CmdMode {
            get {
                return ResourceManager.GetString("ID_RightClickCust_gb_CmdMode", resourceCulture);
            }
        }
        
        public static string ID_RightClickCust_gb_DefMode {
            get {
                return ResourceManager.GetString("ID_RightClickCust_gb_DefMode", resourceCulture);
            }
        }
        
        public static string ID_RightClickCust_gb_EditMode {
            get {
                return ResourceManager.GetString("ID_RightClickCust_gb_EditMode", resourceCulture);
            }
        }
        
        public static string ID_RightClickCust_lb_Duration {
            get {
                return ResourceManager.GetString("ID_RightClickCust_lb_Duration", resourceCulture);
            }
        }
        
        public static string ID_RightClickCust_rb_Always {
            get {
                return ResourceManager.GetString("ID_RightClickCust_rb_Always", resourceCulture);
            }
        }
        
        public static string ID_RightClickCust_rb_Enter {
            get {
                return ResourceManager.GetString("ID_RightClickCust_rb_Enter", resourceCulture);
            }
        }
        
        public static string ID_RightClickCust_rb_NoObjRepeat {
            get {
                return ResourceManager.GetString("ID_RightClickCust_rb_NoObjRepeat", resourceCulture);
            }
        }
        
        public static string ID_RightClickCust_rb_NoObjShortCut {
            get {
                return ResourceManager.GetString("ID_RightClickCust_rb_NoObjShortCut", resourceCulture);
            }
        }
        
        public static string ID_RightClickCust_rb_ObjSelRepeat {
            get {
                return ResourceManager.GetString("ID_RightClickCust_rb_ObjSelRepeat", resourceCulture);
            }
        }
        
        public static string ID_RightClickCust_rb_ObjSelShortCut {
            get {
                return ResourceManager.GetString("ID_RightClickCust_rb_ObjSelShortCut", resourceCulture);
            }
        }
        
        public static string ID_RightClickCust_rb_Present {
            get {
                return ResourceManager.GetString("ID_RightClickCust_rb_Present", resourceCulture);
            }
        }
        
        public static string ID_RightClickCust_tb_DurationUnit {
            get {
                return ResourceManager.GetString("ID_RightClickCust_tb_DurationUnit", resourceCulture);
            }
        }
        
        public static string ID_RightClickCust_tb_InProg {
            get {
                return ResourceManager.GetString("ID_RightClickCust_tb_InProg", resourceCulture);
            }
        }
        
        public static string ID_RightClickCust_tb_LongerClick {
            get {
                return ResourceManager.GetString("ID_RightClickCust_tb_LongerClick", resourceCulture);
            }
        }
        
        public static string ID_RightClickCust_tb_NoObj {
            get {
                return ResourceManager.GetString("ID_RightClickCust_tb_NoObj", resourceCulture);
            }
        }
        
        public static string ID_RightClickCust_tb_ObjSel {
            get {
                return ResourceManager.GetString("ID_RightClickCust_tb_ObjSel", resourceCulture);
            }
        }
        
        public static string ID_RightClickCust_tb_QuickClick {
            get {
                return ResourceManager.GetString("ID_RightClickCust_tb_QuickClick", resourceCulture);
            }
        }
        
        public static string ID_RightClickCust_Title {
            get {
                return ResourceManager.GetString("ID_RightClickCust_Title", resourceCulture);
            }
        }
        
        public static string ID_Styles_CopyOf {
            get {
                return ResourceManager.GetString("ID_Styles_CopyOf", resourceCulture);
            }
        }
        
        public static string ID_Styles_Warning1 {
            get {
                return ResourceManager.GetString("ID_Styles_Warning1", resourceCulture);
            }
        }
        
        public static string ID_Styles_Warning2 {
            get {
                return ResourceManager.GetString("ID_Styles_Warning2", resourceCulture);
            }
        }
        
        public static string ID_Table_cb_preview {
            get {
                return ResourceManager.GetString("ID_Table_cb_preview", resourceCulture);
            }
        }
        
        public static string ID_Table_CellStyle_Data {
            get {
                return ResourceManager.GetString("ID_Table_CellStyle_Data", resourceCulture);
            }
        }
        
        public static string ID_Table_CellStyle_Header {
            get {
                return ResourceManager.GetString("ID_Table_CellStyle_Header", resourceCulture);
            }
        }
        
        public static string ID_Table_CellStyle_Title {
            get {
                return ResourceManager.GetString("ID_Table_CellStyle_Title", resourceCulture);
            }
        }
        
        public static string ID_Table_gb_CellStyle {
            get {
                return ResourceManager.GetString("ID_Table_gb_CellStyle", resourceCulture);
            }
        }
        
        public static string ID_Table_gb_ColRow {
            get {
                return ResourceManager.GetString("ID_Table_gb_ColRow", resourceCulture);
            }
        }
        
        public static string ID_Table_gb_InsBeh {
            get {
                return ResourceManager.GetString("ID_Table_gb_InsBeh", resourceCulture);
            }
        }
        
        public static string ID_Table_gb_InsOpts {
            get {
                return ResourceManager.GetString("ID_Table_gb_InsOpts", resourceCulture);
            }
        }
        
        public static string ID_Table_gb_Style {
            get {
                return ResourceManager.GetString("ID_Table_gb_Style", resourceCulture);
            }
        }
        
        public static string ID_Table_lb_Cols {
            get {
                return ResourceManager.GetString("ID_Table_lb_Cols", resourceCulture);
            }
        }
        
        public static string ID_Table_lb_ColWidth {
            get {
                return ResourceManager.GetString("ID_Table_lb_ColWidth", resourceCulture);
            }
        }
        
        public static string ID_Table_lb_LearnTable {
            get {
                return ResourceManager.GetString("ID_Table_lb_LearnTable", resourceCulture);
            }
        }
        
        public static string ID_Table_lb_RowHeight {
            get {
                return ResourceManager.GetString("ID_Table_lb_RowHeight", resourceCulture);
            }
        }
        
        public static string ID_Table_lb_Rows {
            get {
                return ResourceManager.GetString("ID_Table_lb_Rows", resourceCulture);
            }
        }
        
        public static string ID_Table_rb_empty {
            get {
                return ResourceManager.GetString("ID_Table_rb_empty", resourceCulture);
            }
        }
        
        public static string ID_Table_rb_excel {
            get {
                return ResourceManager.GetString("ID_Table_rb_excel", resourceCulture);
            }
        }
        
        public static string ID_Table_rb_point {
            get {
                return ResourceManager.GetString("ID_Table_rb_point", resourceCulture);
            }
        }
        
        public static string ID_Table_rb_window {
            get {
                return ResourceManager.GetString("ID_Table_rb_window", resourceCulture);
            }
        }
        
        public static string ID_Table_tb_1stRow {
            get {
                return ResourceManager.GetString("ID_Table_tb_1stRow", resourceCulture);
            }
        }
        
        public static string ID_Table_tb_2ndRow {
            get {
                return ResourceManager.GetString("ID_Table_tb_2ndRow", resourceCulture);
            }
        }
        
        public static string ID_Table_tb_Auto {
            get {
                return ResourceManager.GetString("ID_Table_tb_Auto", resourceCulture);
            }
        }
        
        public static string ID_Table_tb_Lines {
            get {
                return ResourceManager.GetString("ID_Table_tb_Lines", resourceCulture);
            }
        }
        
        public static string ID_Table_tb_OtherRow {
            get {
                return ResourceManager.GetString("ID_Table_tb_OtherRow", resourceCulture);
            }
        }
        
        public static string ID_Table_Title {
            get {
                return ResourceManager.GetString("ID_Table_Title", resourceCulture);
            }
        }
        
        public static string ID_TableStyle_Alert_Part1 {
            get {
                return ResourceManager.GetString("ID_TableStyle_Alert_Part1", resourceCulture);
            }
        }
        
        public static string ID_TableStyle_Alert_Part2 {
            get {
                return ResourceManager.GetString("ID_TableStyle_Alert_Part2", resourceCulture);
            }
        }
        
        public static string ID_TableStyle_AlertTitle {
            get {
                return ResourceManager.GetString("ID_TableStyle_AlertTitle", resourceCulture);
            }
        }
        
        public static string ID_TableStyle_cbi_List1 {
            get {
                return ResourceManager.GetString("ID_TableStyle_cbi_List1", resourceCulture);
            }
        }
        
        public static string ID_TableStyle_cbi_List2 {
            get {
                return ResourceManager.GetString("ID_TableStyle_cbi_List2", resourceCulture);
            }
        }
        
        public static string ID_TableStyle_lb_List {
            get {
                return ResourceManager.GetString("ID_TableStyle_lb_List", resourceCulture);
            }
        }
        
        public static string ID_TableStyle_lb_Preview {
            get {
                return ResourceManager.GetString("ID_TableStyle_lb_Preview", resourceCulture);
            }
        }
        
        public static string ID_TableStyle_lb_Styles {
            get {
                return ResourceManager.GetString("ID_TableStyle_lb_Styles", resourceCulture);
            }
        }
        
        public static string ID_TableStyle_tb_CurStyle {
            get {
                return ResourceManager.GetString("ID_TableStyle_tb_CurStyle", resourceCulture);
            }
        }
        
        public static string ID_TableStyle_Title {
            get {
                return ResourceManager.GetString("ID_TableStyle_Title", resourceCulture);
            }
        }
        
        public static string ID_TextStyle_cb_backward {
            get {
                return ResourceManager.GetString("ID_TextStyle_cb_backward", resourceCulture);
            }
        }
        
        public static string ID_TextStyle_cb_upside {
            get {
                return ResourceManager.GetString("ID_TextStyle_cb_upside", resourceCulture);
            }
        }
        
        public static string ID_TextStyle_cb_vertical {
            get {
                return ResourceManager.GetString("ID_TextStyle_cb_vertical", resourceCulture);
            }
        }
        
        public static string ID_TextStyle_gb_CurName {
            get {
                return ResourceManager.GetString("ID_TextStyle_gb_CurName", resourceCulture);
            }
        }
        
        public static string ID_TextStyle_gb_Font {
            get {
                return ResourceManager.GetString("ID_TextStyle_gb_Font", resourceCulture);
            }
        }
        
        public static string ID_TextStyle_gb_Generation {
            get {
                return ResourceManager.GetString("ID_TextStyle_gb_Generation", resourceCulture);
            }
        }
        
        public static string ID_TextStyle_gb_Measurement {
            get {
                return ResourceManager.GetString("ID_TextStyle_gb_Measurement", resourceCulture);
            }
        }
        
        public static string ID_TextStyle_gb_Preview {
            get {
                return ResourceManager.GetString("ID_TextStyle_gb_Preview", resourceCulture);
            }
        }
        
        public static string ID_TextStyle_tb_Angle {
            get {
                return ResourceManager.GetString("ID_TextStyle_tb_Angle", resourceCulture);
            }
        }
        
        public static string ID_TextStyle_tb_BigFont {
            get {
                return ResourceManager.GetString("ID_TextStyle_tb_BigFont", resourceCulture);
            }
        }
        
        public static string ID_TextStyle_tb_Height {
            get {
                return ResourceManager.GetString("ID_TextStyle_tb_Height", resourceCulture);
            }
        }
        
        public static string ID_TextStyle_tb_Language {
            get {
                return ResourceManager.GetString("ID_TextStyle_tb_Language", resourceCulture);
            }
        }
        
        public static string ID_TextStyle_tb_Name {
            get {
                return ResourceManager.GetString("ID_TextStyle_tb_Name", resourceCulture);
            }
        }
        
        public static string ID_TextStyle_tb_Style {
            get {
                return ResourceManager.GetString("ID_TextStyle_tb_Style", resourceCulture);
            }
        }
        
        public static string ID_TextStyle_tb_Width {
            get {
                return ResourceManager.GetString("ID_TextStyle_tb_Width", resourceCulture);
            }
        }
        
        public static string ID_TextStyle_Title {
            get {
                return ResourceManager.GetString("ID_TextStyle_Title", resourceCulture);
            }
        }
        
        public static string ID_Tolerance_gb_Datum1 {
            get {
                return ResourceManager.GetString("ID_Tolerance_gb_Datum1", resourceCulture);
            }
        }
        
        public static string ID_Tolerance_gb_Datum2 {
            get {
                return ResourceManager.GetString("ID_Tolerance_gb_Datum2", resourceCulture);
            }
        }
        
        public static string ID_Tolerance_gb_Datum3 {
            get {
                return ResourceManager.GetString("ID_Tolerance_gb_Datum3", resourceCulture);
            }
        }
    }
}
