namespace RenviVel.Properties {
    public partial class RenviVelRes {
        
        public static string ID_DraftSettings_cb_SnapOn {
            get {
                return ResourceManager.GetString("ID_DraftSettings_cb_SnapOn", resourceCulture);
            }
        }
        
        public static string ID_DraftSettings_cb_Tangent {
            get {
                return ResourceManager.GetString("ID_DraftSettings_cb_Tangent", resourceCulture);
            }
        }
        
        public static string ID_DraftSettings_cbAdAng {
            get {
                return ResourceManager.GetString("ID_DraftSettings_cbAdAng", resourceCulture);
            }
        }
        
        public static string ID_DraftSettings_checkBox {
            get {
                return ResourceManager.GetString("ID_DraftSettings_checkBox", resourceCulture);
            }
        }
        
        public static string ID_DraftSettings_gb_Current {
            get {
                return ResourceManager.GetString("ID_DraftSettings_gb_Current", resourceCulture);
            }
        }
        
        public static string ID_DraftSettings_gb_EdgShd {
            get {
                return ResourceManager.GetString("ID_DraftSettings_gb_EdgShd", resourceCulture);
            }
        }
        
        public static string ID_DraftSettings_gb_Grid {
            get {
                return ResourceManager.GetString("ID_DraftSettings_gb_Grid", resourceCulture);
            }
        }
        
        public static string ID_DraftSettings_gb_GridBha {
            get {
                return ResourceManager.GetString("ID_DraftSettings_gb_GridBha", resourceCulture);
            }
        }
        
        public static string ID_DraftSettings_gb_MeshDen {
            get {
                return ResourceManager.GetString("ID_DraftSettings_gb_MeshDen", resourceCulture);
            }
        }
        
        public static string ID_DraftSettings_gb_OSMode {
            get {
                return ResourceManager.GetString("ID_DraftSettings_gb_OSMode", resourceCulture);
            }
        }
        
        public static string ID_DraftSettings_gb_OSTrack {
            get {
                return ResourceManager.GetString("ID_DraftSettings_gb_OSTrack", resourceCulture);
            }
        }
        
        public static string ID_DraftSettings_gb_PAng {
            get {
                return ResourceManager.GetString("ID_DraftSettings_gb_PAng", resourceCulture);
            }
        }
        
        public static string ID_DraftSettings_gb_PoAngMes {
            get {
                return ResourceManager.GetString("ID_DraftSettings_gb_PoAngMes", resourceCulture);
            }
        }
        
        public static string ID_DraftSettings_gb_Snap {
            get {
                return ResourceManager.GetString("ID_DraftSettings_gb_Snap", resourceCulture);
            }
        }
        
        public static string ID_DraftSettings_gb_SnapType {
            get {
                return ResourceManager.GetString("ID_DraftSettings_gb_SnapType", resourceCulture);
            }
        }
        
        public static string ID_DraftSettings_gb_SrfDen {
            get {
                return ResourceManager.GetString("ID_DraftSettings_gb_SrfDen", resourceCulture);
            }
        }
        
        public static string ID_DraftSettings_gb_SrfType {
            get {
                return ResourceManager.GetString("ID_DraftSettings_gb_SrfType", resourceCulture);
            }
        }
        
        public static string ID_DraftSettings_Info {
            get {
                return ResourceManager.GetString("ID_DraftSettings_Info", resourceCulture);
            }
        }
        
        public static string ID_DraftSettings_lb_3DElev {
            get {
                return ResourceManager.GetString("ID_DraftSettings_lb_3DElev", resourceCulture);
            }
        }
        
        public static string ID_DraftSettings_lb_3DThick {
            get {
                return ResourceManager.GetString("ID_DraftSettings_lb_3DThick", resourceCulture);
            }
        }
        
        public static string ID_DraftSettings_lb_GridX {
            get {
                return ResourceManager.GetString("ID_DraftSettings_lb_GridX", resourceCulture);
            }
        }
        
        public static string ID_DraftSettings_lb_GridY {
            get {
                return ResourceManager.GetString("ID_DraftSettings_lb_GridY", resourceCulture);
            }
        }
        
        public static string ID_DraftSettings_lb_IncAng {
            get {
                return ResourceManager.GetString("ID_DraftSettings_lb_IncAng", resourceCulture);
            }
        }
        
        public static string ID_DraftSettings_lb_MeshMDir {
            get {
                return ResourceManager.GetString("ID_DraftSettings_lb_MeshMDir", resourceCulture);
            }
        }
        
        public static string ID_DraftSettings_lb_MeshNDir {
            get {
                return ResourceManager.GetString("ID_DraftSettings_lb_MeshNDir", resourceCulture);
            }
        }
        
        public static string ID_DraftSettings_lb_SnapX {
            get {
                return ResourceManager.GetString("ID_DraftSettings_lb_SnapX", resourceCulture);
            }
        }
        
        public static string ID_DraftSettings_lb_SnapY {
            get {
                return ResourceManager.GetString("ID_DraftSettings_lb_SnapY", resourceCulture);
            }
        }
        
        public static string ID_DraftSettings_lb_SrfMDir {
            get {
                return ResourceManager.GetString("ID_DraftSettings_lb_SrfMDir", resourceCulture);
            }
        }
        
        public static string ID_DraftSettings_lb_SrfNDir {
            get {
                return ResourceManager.GetString("ID_DraftSettings_lb_SrfNDir", resourceCulture);
            }
        }
        
        public static string ID_DraftSettings_MjLineEvery {
            get {
                return ResourceManager.GetString("ID_DraftSettings_MjLineEvery", resourceCulture);
            }
        }
        
        public static string ID_DraftSettings_radioButton {
            get {
                return ResourceManager.GetString("ID_DraftSettings_radioButton", resourceCulture);
            }
        }
        
        public static string ID_DraftSettings_rb_Absolute {
            get {
                return ResourceManager.GetString("ID_DraftSettings_rb_Absolute", resourceCulture);
            }
        }
        
        public static string ID_DraftSettings_rb_ApInt {
            get {
                return ResourceManager.GetString("ID_DraftSettings_rb_ApInt", resourceCulture);
            }
        }
        
        public static string ID_DraftSettings_rb_BSrf {
            get {
                return ResourceManager.GetString("ID_DraftSettings_rb_BSrf", resourceCulture);
            }
        }
        
        public static string ID_DraftSettings_rb_CBSrf {
            get {
                return ResourceManager.GetString("ID_DraftSettings_rb_CBSrf", resourceCulture);
            }
        }
        
        public static string ID_DraftSettings_rb_Default {
            get {
                return ResourceManager.GetString("ID_DraftSettings_rb_Default", resourceCulture);
            }
        }
        
        public static string ID_DraftSettings_rb_FECEBC {
            get {
                return ResourceManager.GetString("ID_DraftSettings_rb_FECEBC", resourceCulture);
            }
        }
        
        public static string ID_DraftSettings_rb_grid_snap {
            get {
                return ResourceManager.GetString("ID_DraftSettings_rb_grid_snap", resourceCulture);
            }
        }
        
        public static string ID_DraftSettings_rb_IsoSnap {
            get {
                return ResourceManager.GetString("ID_DraftSettings_rb_IsoSnap", resourceCulture);
            }
        }
        
        public static string ID_DraftSettings_rb_NFEEC {
            get {
                return ResourceManager.GetString("ID_DraftSettings_rb_NFEEC", resourceCulture);
            }
        }
        
        public static string ID_DraftSettings_rb_QBSrf {
            get {
                return ResourceManager.GetString("ID_DraftSettings_rb_QBSrf", resourceCulture);
            }
        }
        
        public static string ID_DraftSettings_rb_Relative {
            get {
                return ResourceManager.GetString("ID_DraftSettings_rb_Relative", resourceCulture);
            }
        }
        
        public static string ID_DraftSettings_rb_RSnap {
            get {
                return ResourceManager.GetString("ID_DraftSettings_rb_RSnap", resourceCulture);
            }
        }
        
        public static string ID_DraftSettings_rb_SFEBC {
            get {
                return ResourceManager.GetString("ID_DraftSettings_rb_SFEBC", resourceCulture);
            }
        }
        
        public static string ID_DraftSettings_rb_SFNE {
            get {
                return ResourceManager.GetString("ID_DraftSettings_rb_SFNE", resourceCulture);
            }
        }
        
        public static string ID_DraftSettings_rb_TrackOrth {
            get {
                return ResourceManager.GetString("ID_DraftSettings_rb_TrackOrth", resourceCulture);
            }
        }
        
        public static string ID_DraftSettings_rb_TrackPoAll {
            get {
                return ResourceManager.GetString("ID_DraftSettings_rb_TrackPoAll", resourceCulture);
            }
        }
        
        public static string ID_DraftSettings_Tab1 {
            get {
                return ResourceManager.GetString("ID_DraftSettings_Tab1", resourceCulture);
            }
        }
        
        public static string ID_DraftSettings_Tab2 {
            get {
                return ResourceManager.GetString("ID_DraftSettings_Tab2", resourceCulture);
            }
        }
        
        public static string ID_DraftSettings_Tab3 {
            get {
                return ResourceManager.GetString("ID_DraftSettings_Tab3", resourceCulture);
            }
        }
        
        public static string ID_DraftSettings_Tab4 {
            get {
                return ResourceManager.GetString("ID_DraftSettings_Tab4", resourceCulture);
            }
        }
        
        public static string ID_DraftSettings_Title {
            get {
                return ResourceManager.GetString("ID_DraftSettings_Title", resourceCulture);
            }
        }
        
        public static string ID_DwgProperties_ButtonAddFile {
            get {
                return ResourceManager.GetString("ID_DwgProperties_ButtonAddFile", resourceCulture);
            }
        }
        
        public static string ID_DwgProperties_cb_Archive {
            get {
                return ResourceManager.GetString("ID_DwgProperties_cb_Archive", resourceCulture);
            }
        }
        
        public static string ID_DwgProperties_cb_Hidden {
            get {
                return ResourceManager.GetString("ID_DwgProperties_cb_Hidden", resourceCulture);
            }
        }
        
        public static string ID_DwgProperties_cb_RO {
            get {
                return ResourceManager.GetString("ID_DwgProperties_cb_RO", resourceCulture);
            }
        }
        
        public static string ID_DwgProperties_cb_System {
            get {
                return ResourceManager.GetString("ID_DwgProperties_cb_System", resourceCulture);
            }
        }
        
        public static string ID_DwgProperties_gb_Custom {
            get {
                return ResourceManager.GetString("ID_DwgProperties_gb_Custom", resourceCulture);
            }
        }
        
        public static string ID_DwgProperties_gb_General {
            get {
                return ResourceManager.GetString("ID_DwgProperties_gb_General", resourceCulture);
            }
        }
        
        public static string ID_DwgProperties_gb_Stat {
            get {
                return ResourceManager.GetString("ID_DwgProperties_gb_Stat", resourceCulture);
            }
        }
        
        public static string ID_DwgProperties_gb_Summary {
            get {
                return ResourceManager.GetString("ID_DwgProperties_gb_Summary", resourceCulture);
            }
        }
        
        public static string ID_DwgProperties_HeaderName {
            get {
                return ResourceManager.GetString("ID_DwgProperties_HeaderName", resourceCulture);
            }
        }
        
        public static string ID_DwgProperties_HeaderValue {
            get {
                return ResourceManager.GetString("ID_DwgProperties_HeaderValue", resourceCulture);
            }
        }
        
        public static string ID_DwgProperties_lb_Author {
            get {
                return ResourceManager.GetString("ID_DwgProperties_lb_Author", resourceCulture);
            }
        }
        
        public static string ID_DwgProperties_lb_Com {
            get {
                return ResourceManager.GetString("ID_DwgProperties_lb_Com", resourceCulture);
            }
        }
        
        public static string ID_DwgProperties_lb_HLink {
            get {
                return ResourceManager.GetString("ID_DwgProperties_lb_HLink", resourceCulture);
            }
        }
        
        public static string ID_DwgProperties_lb_KW {
            get {
                return ResourceManager.GetString("ID_DwgProperties_lb_KW", resourceCulture);
            }
        }
        
        public static string ID_DwgProperties_lb_Subject {
            get {
                return ResourceManager.GetString("ID_DwgProperties_lb_Subject", resourceCulture);
            }
        }
        
        public static string ID_DwgProperties_lb_Title {
            get {
                return ResourceManager.GetString("ID_DwgProperties_lb_Title", resourceCulture);
            }
        }
        
        public static string ID_DwgProperties_Tab1 {
            get {
                return ResourceManager.GetString("ID_DwgProperties_Tab1", resourceCulture);
            }
        }
        
        public static string ID_DwgProperties_Tab2 {
            get {
                return ResourceManager.GetString("ID_DwgProperties_Tab2", resourceCulture);
            }
        }
        
        public static string ID_DwgProperties_Tab3 {
            get {
                return ResourceManager.GetString("ID_DwgProperties_Tab3", resourceCulture);
            }
        }
        
        public static string ID_DwgProperties_Tab4 {
            get {
                return ResourceManager.GetString("ID_DwgProperties_Tab4", resourceCulture);
            }
        }
        
        public static string ID_DwgProperties_tb_Access {
            get {
                return ResourceManager.GetString("ID_DwgProperties_tb_Access", resourceCulture);
            }
        }
        
        public static string ID_DwgProperties_tb_Att {
            get {
                return ResourceManager.GetString("ID_DwgProperties_tb_Att", resourceCulture);
            }
        }
        
        public static string ID_DwgProperties_tb_Create {
            get {
                return ResourceManager.GetString("ID_DwgProperties_tb_Create", resourceCulture);
            }
        }
        
        public static string ID_DwgProperties_tb_Dos {
            get {
                return ResourceManager.GetString("ID_DwgProperties_tb_Dos", resourceCulture);
            }
        }
        
        public static string ID_DwgProperties_tb_EdTime {
            get {
                return ResourceManager.GetString("ID_DwgProperties_tb_EdTime", resourceCulture);
            }
        }
        
        public static string ID_DwgProperties_tb_inc {
            get {
                return ResourceManager.GetString("ID_DwgProperties_tb_inc", resourceCulture);
            }
        }
        
        public static string ID_DwgProperties_tb_Loc {
            get {
                return ResourceManager.GetString("ID_DwgProperties_tb_Loc", resourceCulture);
            }
        }
        
        public static string ID_DwgProperties_tb_Mod {
            get {
                return ResourceManager.GetString("ID_DwgProperties_tb_Mod", resourceCulture);
            }
        }
        
        public static string ID_DwgProperties_tb_RevVer {
            get {
                return ResourceManager.GetString("ID_DwgProperties_tb_RevVer", resourceCulture);
            }
        }
        
        public static string ID_DwgProperties_tb_Save {
            get {
                return ResourceManager.GetString("ID_DwgProperties_tb_Save", resourceCulture);
            }
        }
        
        public static string ID_DwgProperties_tb_Size {
            get {
                return ResourceManager.GetString("ID_DwgProperties_tb_Size", resourceCulture);
            }
        }
        
        public static string ID_DwgProperties_tb_Type {
            get {
                return ResourceManager.GetString("ID_DwgProperties_tb_Type", resourceCulture);
            }
        }
        
        public static string ID_DwgProperties_Title {
            get {
                return ResourceManager.GetString("ID_DwgProperties_Title", resourceCulture);
            }
        }
        
        public static string ID_Etransmit_ButtonMod {
            get {
                return ResourceManager.GetString("ID_Etransmit_ButtonMod", resourceCulture);
            }
        }
        
        public static string ID_Etransmit_ButtonModCollapsed {
            get {
                return ResourceManager.GetString("ID_Etransmit_ButtonModCollapsed", resourceCulture);
            }
        }
        
        public static string ID_Etransmit_ButtonViewReport {
            get {
                return ResourceManager.GetString("ID_Etransmit_ButtonViewReport", resourceCulture);
            }
        }
        
        public static string ID_Etransmit_cb_Bind {
            get {
                return ResourceManager.GetString("ID_Etransmit_cb_Bind", resourceCulture);
            }
        }
        
        public static string ID_Etransmit_cb_DefPlotter {
            get {
                return ResourceManager.GetString("ID_Etransmit_cb_DefPlotter", resourceCulture);
            }
        }
        
        public static string ID_Etransmit_cb_IncFonts {
            get {
                return ResourceManager.GetString("ID_Etransmit_cb_IncFonts", resourceCulture);
            }
        }
        
        public static string ID_Etransmit_cb_IncLink {
            get {
                return ResourceManager.GetString("ID_Etransmit_cb_IncLink", resourceCulture);
            }
        }
        
        public static string ID_Etransmit_cb_IncTexture {
            get {
                return ResourceManager.GetString("ID_Etransmit_cb_IncTexture", resourceCulture);
            }
        }
        
        public static string ID_Etransmit_cb_IncWeb {
            get {
                return ResourceManager.GetString("ID_Etransmit_cb_IncWeb", resourceCulture);
            }
        }
        
        public static string ID_Etransmit_cb_Maintain {
            get {
                return ResourceManager.GetString("ID_Etransmit_cb_Maintain", resourceCulture);
            }
        }
        
        public static string ID_Etransmit_cb_Password {
            get {
                return ResourceManager.GetString("ID_Etransmit_cb_Password", resourceCulture);
            }
        }
        
        public static string ID_Etransmit_cb_SendEmail {
            get {
                return ResourceManager.GetString("ID_Etransmit_cb_SendEmail", resourceCulture);
            }
        }
        
        public static string ID_Etransmit_cbi_FileFormat {
            get {
                return ResourceManager.GetString("ID_Etransmit_cbi_FileFormat", resourceCulture);
            }
        }
        
        public static string ID_Etransmit_cbi_FileFormat1 {
            get {
                return ResourceManager.GetString("ID_Etransmit_cbi_FileFormat1", resourceCulture);
            }
        }
        
        public static string ID_Etransmit_cbi_FileFormat2 {
            get {
                return ResourceManager.GetString("ID_Etransmit_cbi_FileFormat2", resourceCulture);
            }
        }
        
        public static string ID_Etransmit_cbi_FileFormat3 {
            get {
                return ResourceManager.GetString("ID_Etransmit_cbi_FileFormat3", resourceCulture);
            }
        }
        
        public static string ID_Etransmit_cbi_FileFormat4 {
            get {
                return ResourceManager.GetString("ID_Etransmit_cbi_FileFormat4", resourceCulture);
            }
        }
        
        public static string ID_Etransmit_cbi_FileName1 {
            get {
                return ResourceManager.GetString("ID_Etransmit_cbi_FileName1", resourceCulture);
            }
        }
        
        public static string ID_Etransmit_cbi_FileName2 {
            get {
                return ResourceManager.GetString("ID_Etransmit_cbi_FileName2", resourceCulture);
            }
        }
        
        public static string ID_Etransmit_cbi_FileName3 {
            get {
                return ResourceManager.GetString("ID_Etransmit_cbi_FileName3", resourceCulture);
            }
        }
        
        public static string ID_Etransmit_cbi_Trans1 {
            get {
                return ResourceManager.GetString("ID_Etransmit_cbi_Trans1", resourceCulture);
            }
        }
        
        public static string ID_Etransmit_cbi_Trans2 {
            get {
                return ResourceManager.GetString("ID_Etransmit_cbi_Trans2", resourceCulture);
            }
        }
        
        public static string ID_Etransmit_cbi_Trans3 {
            get {
                return ResourceManager.GetString("ID_Etransmit_cbi_Trans3", resourceCulture);
            }
        }
        
        public static string ID_Etransmit_gb_Content {
            get {
                return ResourceManager.GetString("ID_Etransmit_gb_Content", resourceCulture);
            }
        }
        
        public static string ID_Etransmit_gb_option {
            get {
                return ResourceManager.GetString("ID_Etransmit_gb_option", resourceCulture);
            }
        }
        
        public static string ID_Etransmit_gb_Setup {
            get {
                return ResourceManager.GetString("ID_Etransmit_gb_Setup", resourceCulture);
            }
        }
        
        public static string ID_Etransmit_gb_type {
            get {
                return ResourceManager.GetString("ID_Etransmit_gb_type", resourceCulture);
            }
        }
        
        public static string ID_Etransmit_HeaderDate {
            get {
                return ResourceManager.GetString("ID_Etransmit_HeaderDate", resourceCulture);
            }
        }
        
        public static string ID_Etransmit_HeaderFileName {
            get {
                return ResourceManager.GetString("ID_Etransmit_HeaderFileName", resourceCulture);
            }
        }
        
        public static string ID_Etransmit_HeaderPath {
            get {
                return ResourceManager.GetString("ID_Etransmit_HeaderPath", resourceCulture);
            }
        }
        
        public static string ID_Etransmit_HeaderSize {
            get {
                return ResourceManager.GetString("ID_Etransmit_HeaderSize", resourceCulture);
            }
        }
        
        public static string ID_Etransmit_HeaderType {
            get {
                return ResourceManager.GetString("ID_Etransmit_HeaderType", resourceCulture);
            }
        }
        
        public static string ID_Etransmit_HeaderVer {
            get {
                return ResourceManager.GetString("ID_Etransmit_HeaderVer", resourceCulture);
            }
        }
        
        public static string ID_Etransmit_lb_Desc {
            get {
                return ResourceManager.GetString("ID_Etransmit_lb_Desc", resourceCulture);
            }
        }
        
        public static string ID_Etransmit_lb_FileFormat {
            get {
                return ResourceManager.GetString("ID_Etransmit_lb_FileFormat", resourceCulture);
            }
        }
        
        public static string ID_Etransmit_lb_FileName {
            get {
                return ResourceManager.GetString("ID_Etransmit_lb_FileName", resourceCulture);
            }
        }
        
        public static string ID_Etransmit_lb_RootFolder {
            get {
                return ResourceManager.GetString("ID_Etransmit_lb_RootFolder", resourceCulture);
            }
        }
        
        public static string ID_Etransmit_lb_Trans {
            get {
                return ResourceManager.GetString("ID_Etransmit_lb_Trans", resourceCulture);
            }
        }
        
        public static string ID_Etransmit_lb_TransFolder {
            get {
                return ResourceManager.GetString("ID_Etransmit_lb_TransFolder", resourceCulture);
            }
        }
        
        public static string ID_Etransmit_rb_keep {
            get {
                return ResourceManager.GetString("ID_Etransmit_rb_keep", resourceCulture);
            }
        }
        
        public static string ID_Etransmit_rb_one {
            get {
                return ResourceManager.GetString("ID_Etransmit_rb_one", resourceCulture);
            }
        }
        
        public static string ID_Etransmit_rb_organized {
            get {
                return ResourceManager.GetString("ID_Etransmit_rb_organized", resourceCulture);
            }
        }
        
        public static string ID_Etransmit_rb_table {
            get {
                return ResourceManager.GetString("ID_Etransmit_rb_table", resourceCulture);
            }
        }
        
        public static string ID_Etransmit_rb_tree {
            get {
                return ResourceManager.GetString("ID_Etransmit_rb_tree", resourceCulture);
            }
        }
        
        public static string ID_Etransmit_tb_CurDwg {
            get {
                return ResourceManager.GetString("ID_Etransmit_tb_CurDwg", resourceCulture);
            }
        }
        
        public static string ID_Etransmit_tb_CurTSetup {
            get {
                return ResourceManager.GetString("ID_Etransmit_tb_CurTSetup", resourceCulture);
            }
        }
        
        public static string ID_Etransmit_tb_Note {
            get {
                return ResourceManager.GetString("ID_Etransmit_tb_Note", resourceCulture);
            }
        }
        
        public static string ID_Etransmit_Title {
            get {
                return ResourceManager.GetString("ID_Etransmit_Title", resourceCulture);
            }
        }
        
        public static string ID_EULA_ButtonPrint {
            get {
                return ResourceManager.GetString("ID_EULA_ButtonPrint", resourceCulture);
            }
        }
        
        public static string ID_EULA_Title {
            get {
                return ResourceManager.GetString("ID_EULA_Title", resourceCulture);
            }
        }
        
        public static string ID_Field_Browse_Filter {
            get {
                return ResourceManager.GetString("ID_Field_Browse_Filter", resourceCulture);
            }
        }
        
        public static string ID_Field_Browse_Title {
            get {
                return ResourceManager.GetString("ID_Field_Browse_Title", resourceCulture);
            }
        }
        
        public static string ID_Field_cb_extension {
            get {
                return ResourceManager.GetString("ID_Field_cb_extension", resourceCulture);
            }
        }
        
        public static string ID_Field_gb_hint {
            get {
                return ResourceManager.GetString("ID_Field_gb_hint", resourceCulture);
            }
        }
        
        public static string ID_Field_lb_category {
            get {
                return ResourceManager.GetString("ID_Field_lb_category", resourceCulture);
            }
        }
        
        public static string ID_Field_lb_dateformat {
            get {
                return ResourceManager.GetString("ID_Field_lb_dateformat", resourceCulture);
            }
        }
        
        public static string ID_Field_lb_diesel {
            get {
                return ResourceManager.GetString("ID_Field_lb_diesel", resourceCulture);
            }
        }
        
        public static string ID_Field_lb_examples {
            get {
                return ResourceManager.GetString("ID_Field_lb_examples", resourceCulture);
            }
        }
        
        public static string ID_Field_lb_format {
            get {
                return ResourceManager.GetString("ID_Field_lb_format", resourceCulture);
            }
        }
        
        public static string ID_Field_lb_hyperlink {
            get {
                return ResourceManager.GetString("ID_Field_lb_hyperlink", resourceCulture);
            }
        }
        
        public static string ID_Field_lb_hypertext {
            get {
                return ResourceManager.GetString("ID_Field_lb_hypertext", resourceCulture);
            }
        }
        
        public static string ID_Field_lb_name {
            get {
                return ResourceManager.GetString("ID_Field_lb_name", resourceCulture);
            }
        }
        
        public static string ID_Field_lb_names {
            get {
                return ResourceManager.GetString("ID_Field_lb_names", resourceCulture);
            }
        }
        
        public static string ID_Field_lb_obj {
            get {
                return ResourceManager.GetString("ID_Field_lb_obj", resourceCulture);
            }
        }
        
        public static string ID_Field_lb_objtype {
            get {
                return ResourceManager.GetString("ID_Field_lb_objtype", resourceCulture);
            }
        }
        
        public static string ID_Field_lb_property {
            get {
                return ResourceManager.GetString("ID_Field_lb_property", resourceCulture);
            }
        }
        
        public static string ID_Field_lb_sysvar {
            get {
                return ResourceManager.GetString("ID_Field_lb_sysvar", resourceCulture);
            }
        }
        
        public static string ID_Field_Name1 {
            get {
                return ResourceManager.GetString("ID_Field_Name1", resourceCulture);
            }
        }
        
        public static string ID_Field_Name10 {
            get {
                return ResourceManager.GetString("ID_Field_Name10", resourceCulture);
            }
        }
        
        public static string ID_Field_Name11 {
            get {
                return ResourceManager.GetString("ID_Field_Name11", resourceCulture);
            }
        }
        
        public static string ID_Field_Name12 {
            get {
                return ResourceManager.GetString("ID_Field_Name12", resourceCulture);
            }
        }
        
        public static string ID_Field_Name13 {
            get {
                return ResourceManager.GetString("ID_Field_Name13", resourceCulture);
            }
        }
        
        public static string ID_Field_Name14 {
            get {
                return ResourceManager.GetString("ID_Field_Name14", resourceCulture);
            }
        }
        
        public static string ID_Field_Name15 {
            get {
                return ResourceManager.GetString("ID_Field_Name15", resourceCulture);
            }
        }
        
        public static string ID_Field_Name16 {
            get {
                return ResourceManager.GetString("ID_Field_Name16", resourceCulture);
            }
        }
        
        public static string ID_Field_Name17 {
            get {
                return ResourceManager.GetString("ID_Field_Name17", resourceCulture);
            }
        }
        
        public static string ID_Field_Name18 {
            get {
                return ResourceManager.GetString("ID_Field_Name18", resourceCulture);
            }
        }
        
        public static string ID_Field_Name19 {
            get {
                return ResourceManager.GetString("ID_Field_Name19", resourceCulture);
            }
        }
        
        public static string ID_Field_Name2 {
            get {
                return ResourceManager.GetString("ID_Field_Name2", resourceCulture);
            }
        }
        
        public static string ID_Field_Name20 {
            get {
                return ResourceManager.GetString("ID_Field_Name20", resourceCulture);
            }
        }
        
        public static string ID_Field_Name21 {
            get {
                return ResourceManager.GetString("ID_Field_Name21", resourceCulture);
            }
        }
        
        public static string ID_Field_Name22 {
            get {
                return ResourceManager.GetString("ID_Field_Name22", resourceCulture);
            }
        }
        
        public static string ID_Field_Name23 {
            get {
                return ResourceManager.GetString("ID_Field_Name23", resourceCulture);
            }
        }
        
        public static string ID_Field_Name24 {
            get {
                return ResourceManager.GetString("ID_Field_Name24", resourceCulture);
            }
        }
        
        public static string ID_Field_Name25 {
            get {
                return ResourceManager.GetString("ID_Field_Name25", resourceCulture);
            }
        }
        
        public static string ID_Field_Name3 {
            get {
                return ResourceManager.GetString("ID_Field_Name3", resourceCulture);
            }
        }
        
        public static string ID_Field_Name4 {
            get {
                return ResourceManager.GetString("ID_Field_Name4", resourceCulture);
            }
        }
        
        public static string ID_Field_Name5 {
            get {
                return ResourceManager.GetString("ID_Field_Name5", resourceCulture);
            }
        }
        
        public static string ID_Field_Name6 {
            get {
                return ResourceManager.GetString("ID_Field_Name6", resourceCulture);
            }
        }
        
        public static string ID_Field_Name7 {
            get {
                return ResourceManager.GetString("ID_Field_Name7", resourceCulture);
            }
        }
        
        public static string ID_Field_Name8 {
            get {
                return ResourceManager.GetString("ID_Field_Name8", resourceCulture);
            }
        }
        
        public static string ID_Field_Name9 {
            get {
                return ResourceManager.GetString("ID_Field_Name9", resourceCulture);
            }
        }
        
        public static string ID_Field_rb_filename {
            get {
                return ResourceManager.GetString("ID_Field_rb_filename", resourceCulture);
            }
        }
        
        public static string ID_Field_rb_nameandpath {
            get {
                return ResourceManager.GetString("ID_Field_rb_nameandpath", resourceCulture);
            }
        }
        
        public static string ID_Field_rb_path {
            get {
                return ResourceManager.GetString("ID_Field_rb_path", resourceCulture);
            }
        }
        
        public static string ID_Field_tb_ampm {
            get {
                return ResourceManager.GetString("ID_Field_tb_ampm", resourceCulture);
            }
        }
        
        public static string ID_Field_tb_aug {
            get {
                return ResourceManager.GetString("ID_Field_tb_aug", resourceCulture);
            }
        }
        
        public static string ID_Field_tb_august {
            get {
                return ResourceManager.GetString("ID_Field_tb_august", resourceCulture);
            }
        }
        
        public static string ID_Field_tb_day {
            get {
                return ResourceManager.GetString("ID_Field_tb_day", resourceCulture);
            }
        }
        
        public static string ID_Field_tb_expression {
            get {
                return ResourceManager.GetString("ID_Field_tb_expression", resourceCulture);
            }
        }
        
        public static string ID_Field_tb_hour {
            get {
                return ResourceManager.GetString("ID_Field_tb_hour", resourceCulture);
            }
        }
        
        public static string ID_Field_tb_minute {
            get {
                return ResourceManager.GetString("ID_Field_tb_minute", resourceCulture);
            }
        }
        
        public static string ID_Field_tb_month {
            get {
                return ResourceManager.GetString("ID_Field_tb_month", resourceCulture);
            }
        }
        
        public static string ID_Field_tb_monthexample {
            get {
                return ResourceManager.GetString("ID_Field_tb_monthexample", resourceCulture);
            }
        }
        
        public static string ID_Field_tb_preview {
            get {
                return ResourceManager.GetString("ID_Field_tb_preview", resourceCulture);
            }
        }
        
        public static string ID_Field_tb_separator {
            get {
                return ResourceManager.GetString("ID_Field_tb_separator", resourceCulture);
            }
        }
        
        public static string ID_Field_tb_year {
            get {
                return ResourceManager.GetString("ID_Field_tb_year", resourceCulture);
            }
        }
        
        public static string ID_Field_Title {
            get {
                return ResourceManager.GetString("ID_Field_Title", resourceCulture);
            }
        }
        
        public static string ID_Field_Type1 {
            get {
                return ResourceManager.GetString("ID_Field_Type1", resourceCulture);
            }
        }
        
        public static string ID_Field_Type2 {
            get {
                return ResourceManager.GetString("ID_Field_Type2", resourceCulture);
            }
        }
        
        public static string ID_Field_Type3 {
            get {
                return ResourceManager.GetString("ID_Field_Type3", resourceCulture);
            }
        }
    }
}
