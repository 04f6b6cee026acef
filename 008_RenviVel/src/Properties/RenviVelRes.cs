/*
 * Exposes localized interface text as static read-only string properties, each of which fetches
 * the resource whose key is identical to its own name by calling ResourceManager.GetString with
 * resourceCulture. Nothing is cached, so every read performs a fresh lookup and reflects whatever
 * resourceCulture holds at that moment. Properties share key prefixes such as ID_Hatch_ or
 * ID_Find_, and within the file they run in alphabetical order of name without regard to case,
 * with digits compared one character at a time.
 */
namespace RenviVel.Properties {
    public partial class RenviVelRes {
        
        /// <summary>
        /// The quoted key must stay identical to the property name and to the entry in the resource
        /// table. Renaming one side only still compiles, but the lookup then misses the intended
        /// entry.
        /// </summary>
        public static string ID_Field_Type4 {
            get {
                return ResourceManager.GetString("ID_Field_Type4", resourceCulture);
            }
        }
        
        /// <summary>
        /// The ID_Field_Type keys here run from 4 to 7, and each one is fetched independently on
        /// every read.
        /// </summary>
        public static string ID_Field_Type5 {
            get {
                return ResourceManager.GetString("ID_Field_Type5", resourceCulture);
            }
        }
        
        public static string ID_Field_Type6 {
            get {
                return ResourceManager.GetString("ID_Field_Type6", resourceCulture);
            }
        }
        
        public static string ID_Field_Type7 {
            get {
                return ResourceManager.GetString("ID_Field_Type7", resourceCulture);
            }
        }
        
        /// <summary>
        /// The ID_FieldUpdate_ keys are five cb_ entries, one gb_ entry and a Title entry. They
        /// sort after ID_Field_Type7 because the underscore in ID_Field_ precedes the letter U in
        /// this ordering.
        /// </summary>
        public static string ID_FieldUpdate_cb_etransmit {
            get {
                return ResourceManager.GetString("ID_FieldUpdate_cb_etransmit", resourceCulture);
            }
        }
        
        public static string ID_FieldUpdate_cb_open {
            get {
                return ResourceManager.GetString("ID_FieldUpdate_cb_open", resourceCulture);
            }
        }
        
        public static string ID_FieldUpdate_cb_plot {
            get {
                return ResourceManager.GetString("ID_FieldUpdate_cb_plot", resourceCulture);
            }
        }
        
        public static string ID_FieldUpdate_cb_regen {
            get {
                return ResourceManager.GetString("ID_FieldUpdate_cb_regen", resourceCulture);
            }
        }
        
        public static string ID_FieldUpdate_cb_save {
            get {
                return ResourceManager.GetString("ID_FieldUpdate_cb_save", resourceCulture);
            }
        }
        
        public static string ID_FieldUpdate_gb_autoupdate {
            get {
                return ResourceManager.GetString("ID_FieldUpdate_gb_autoupdate", resourceCulture);
            }
        }
        
        /// <summary>
        /// Title sorts last in its group because T follows every lowercase prefix (cb_, gb_) once
        /// case is ignored.
        /// </summary>
        public static string ID_FieldUpdate_Title {
            get {
                return ResourceManager.GetString("ID_FieldUpdate_Title", resourceCulture);
            }
        }
        
        /// <summary>
        /// ID_FileFormat1 to ID_FileFormat30 are thirty keys ordered character by character rather
        /// than numerically. After 1 come 10 through 19, then 2, then 20 through 29, then 3 and 30,
        /// then 4 through 9.
        /// </summary>
        public static string ID_FileFormat1 {
            get {
                return ResourceManager.GetString("ID_FileFormat1", resourceCulture);
            }
        }
        
        /// <summary>
        /// 10 follows 1 directly because "1" is a prefix of "10", and a shorter prefix sorts first.
        /// </summary>
        public static string ID_FileFormat10 {
            get {
                return ResourceManager.GetString("ID_FileFormat10", resourceCulture);
            }
        }
        
        public static string ID_FileFormat11 {
            get {
                return ResourceManager.GetString("ID_FileFormat11", resourceCulture);
            }
        }
        
        public static string ID_FileFormat12 {
            get {
                return ResourceManager.GetString("ID_FileFormat12", resourceCulture);
            }
        }
        
        public static string ID_FileFormat13 {
            get {
                return ResourceManager.GetString("ID_FileFormat13", resourceCulture);
            }
        }
        
        public static string ID_FileFormat14 {
            get {
                return ResourceManager.GetString("ID_FileFormat14", resourceCulture);
            }
        }
        
        public static string ID_FileFormat15 {
            get {
                return ResourceManager.GetString("ID_FileFormat15", resourceCulture);
            }
        }
        
        public static string ID_FileFormat16 {
            get {
                return ResourceManager.GetString("ID_FileFormat16", resourceCulture);
            }
        }
        
        public static string ID_FileFormat17 {
            get {
                return ResourceManager.GetString("ID_FileFormat17", resourceCulture);
            }
        }
        
        public static string ID_FileFormat18 {
            get {
                return ResourceManager.GetString("ID_FileFormat18", resourceCulture);
            }
        }
        
        public static string ID_FileFormat19 {
            get {
                return ResourceManager.GetString("ID_FileFormat19", resourceCulture);
            }
        }
        
        /// <summary>
        /// ID_FileFormat2 sits after ID_FileFormat19 because its first differing character, '2', is
        /// greater than the '1' that starts 19.
        /// </summary>
        public static string ID_FileFormat2 {
            get {
                return ResourceManager.GetString("ID_FileFormat2", resourceCulture);
            }
        }
        
        public static string ID_FileFormat20 {
            get {
                return ResourceManager.GetString("ID_FileFormat20", resourceCulture);
            }
        }
        
        public static string ID_FileFormat21 {
            get {
                return ResourceManager.GetString("ID_FileFormat21", resourceCulture);
            }
        }
        
        public static string ID_FileFormat22 {
            get {
                return ResourceManager.GetString("ID_FileFormat22", resourceCulture);
            }
        }
        
        public static string ID_FileFormat23 {
            get {
                return ResourceManager.GetString("ID_FileFormat23", resourceCulture);
            }
        }
        
        public static string ID_FileFormat24 {
            get {
                return ResourceManager.GetString("ID_FileFormat24", resourceCulture);
            }
        }
        
        public static string ID_FileFormat25 {
            get {
                return ResourceManager.GetString("ID_FileFormat25", resourceCulture);
            }
        }
        
        public static string ID_FileFormat26 {
            get {
                return ResourceManager.GetString("ID_FileFormat26", resourceCulture);
            }
        }
        
        public static string ID_FileFormat27 {
            get {
                return ResourceManager.GetString("ID_FileFormat27", resourceCulture);
            }
        }
        
        public static string ID_FileFormat28 {
            get {
                return ResourceManager.GetString("ID_FileFormat28", resourceCulture);
            }
        }
        
        public static string ID_FileFormat29 {
            get {
                return ResourceManager.GetString("ID_FileFormat29", resourceCulture);
            }
        }
        
        /// <summary>
        /// ID_FileFormat3 follows 29 for the same reason. A new ID_FileFormat31 would fall between
        /// 30 and 4 under this ordering.
        /// </summary>
        public static string ID_FileFormat3 {
            get {
                return ResourceManager.GetString("ID_FileFormat3", resourceCulture);
            }
        }
        
        public static string ID_FileFormat30 {
            get {
                return ResourceManager.GetString("ID_FileFormat30", resourceCulture);
            }
        }
        
        /// <summary>
        /// ID_FileFormat4 comes after 30 because '4' is greater than '3', and each of 4 to 9 has a
        /// single digit, so none of them is followed by two-digit keys.
        /// </summary>
        public static string ID_FileFormat4 {
            get {
                return ResourceManager.GetString("ID_FileFormat4", resourceCulture);
            }
        }
        
        public static string ID_FileFormat5 {
            get {
                return ResourceManager.GetString("ID_FileFormat5", resourceCulture);
            }
        }
        
        public static string ID_FileFormat6 {
            get {
                return ResourceManager.GetString("ID_FileFormat6", resourceCulture);
            }
        }
        
        public static string ID_FileFormat7 {
            get {
                return ResourceManager.GetString("ID_FileFormat7", resourceCulture);
            }
        }
        
        public static string ID_FileFormat8 {
            get {
                return ResourceManager.GetString("ID_FileFormat8", resourceCulture);
            }
        }
        
        /// <summary>
        /// ID_FileFormat9 closes the group because '9' is the highest leading digit in use.
        /// </summary>
        public static string ID_FileFormat9 {
            get {
                return ResourceManager.GetString("ID_FileFormat9", resourceCulture);
            }
        }
        
        /// <summary>
        /// The ID_Filter_ keys begin with the Button entries. Their uppercase B still precedes the
        /// lowercase cb_ entries because case is ignored in the ordering.
        /// </summary>
        public static string ID_Filter_ButtonAdd {
            get {
                return ResourceManager.GetString("ID_Filter_ButtonAdd", resourceCulture);
            }
        }
        
        public static string ID_Filter_ButtonAddObjects {
            get {
                return ResourceManager.GetString("ID_Filter_ButtonAddObjects", resourceCulture);
            }
        }
        
        public static string ID_Filter_ButtonClear {
            get {
                return ResourceManager.GetString("ID_Filter_ButtonClear", resourceCulture);
            }
        }
        
        public static string ID_Filter_ButtonDeleteFilter {
            get {
                return ResourceManager.GetString("ID_Filter_ButtonDeleteFilter", resourceCulture);
            }
        }
        
        public static string ID_Filter_ButtonModify {
            get {
                return ResourceManager.GetString("ID_Filter_ButtonModify", resourceCulture);
            }
        }
        
        public static string ID_Filter_ButtonSaveAs {
            get {
                return ResourceManager.GetString("ID_Filter_ButtonSaveAs", resourceCulture);
            }
        }
        
        public static string ID_Filter_cb_result {
            get {
                return ResourceManager.GetString("ID_Filter_cb_result", resourceCulture);
            }
        }
        
        public static string ID_Filter_gb_filelist {
            get {
                return ResourceManager.GetString("ID_Filter_gb_filelist", resourceCulture);
            }
        }
        
        public static string ID_Filter_gb_filter {
            get {
                return ResourceManager.GetString("ID_Filter_gb_filter", resourceCulture);
            }
        }
        
        public static string ID_Filter_gb_named {
            get {
                return ResourceManager.GetString("ID_Filter_gb_named", resourceCulture);
            }
        }
        
        /// <summary>
        /// The three Header keys come after the gb_ keys because H follows G when case is ignored,
        /// even though uppercase letters have lower character codes.
        /// </summary>
        public static string ID_Filter_HeaderSpace {
            get {
                return ResourceManager.GetString("ID_Filter_HeaderSpace", resourceCulture);
            }
        }
        
        public static string ID_Filter_HeaderText {
            get {
                return ResourceManager.GetString("ID_Filter_HeaderText", resourceCulture);
            }
        }
        
        public static string ID_Filter_HeaderType {
            get {
                return ResourceManager.GetString("ID_Filter_HeaderType", resourceCulture);
            }
        }
        
        /// <summary>
        /// The lb_ keys fall between the Header keys and Title, since L lies between H and T.
        /// </summary>
        public static string ID_Filter_lb_current {
            get {
                return ResourceManager.GetString("ID_Filter_lb_current", resourceCulture);
            }
        }
        
        public static string ID_Filter_lb_objectType {
            get {
                return ResourceManager.GetString("ID_Filter_lb_objectType", resourceCulture);
            }
        }
        
        public static string ID_Filter_lb_operation {
            get {
                return ResourceManager.GetString("ID_Filter_lb_operation", resourceCulture);
            }
        }
        
        public static string ID_Filter_lb_property {
            get {
                return ResourceManager.GetString("ID_Filter_lb_property", resourceCulture);
            }
        }
        
        public static string ID_Filter_lb_value {
            get {
                return ResourceManager.GetString("ID_Filter_lb_value", resourceCulture);
            }
        }
        
        /// <summary>
        /// ID_Filter_Title closes its group, and ID_Find_ follows because "Filter" sorts before
        /// "Find" at the third letter.
        /// </summary>
        public static string ID_Filter_Title {
            get {
                return ResourceManager.GetString("ID_Filter_Title", resourceCulture);
            }
        }
        
        /// <summary>
        /// ID_Find_ButtonReplace precedes ID_Find_ButtonReplaceAll because a key that is a prefix
        /// of another sorts first.
        /// </summary>
        public static string ID_Find_ButtonFind {
            get {
                return ResourceManager.GetString("ID_Find_ButtonFind", resourceCulture);
            }
        }
        
        public static string ID_Find_ButtonReplace {
            get {
                return ResourceManager.GetString("ID_Find_ButtonReplace", resourceCulture);
            }
        }
        
        public static string ID_Find_ButtonReplaceAll {
            get {
                return ResourceManager.GetString("ID_Find_ButtonReplaceAll", resourceCulture);
            }
        }
        
        /// <summary>
        /// The cb_ keys of the ID_Find_ group are alphabetical by the text after the prefix, from
        /// attribute to wildcard.
        /// </summary>
        public static string ID_Find_cb_attribute {
            get {
                return ResourceManager.GetString("ID_Find_cb_attribute", resourceCulture);
            }
        }
        
        public static string ID_Find_cb_dim {
            get {
                return ResourceManager.GetString("ID_Find_cb_dim", resourceCulture);
            }
        }
        
        public static string ID_Find_cb_hyperdescript {
            get {
                return ResourceManager.GetString("ID_Find_cb_hyperdescript", resourceCulture);
            }
        }
        
        public static string ID_Find_cb_hyperlink {
            get {
                return ResourceManager.GetString("ID_Find_cb_hyperlink", resourceCulture);
            }
        }
        
        public static string ID_Find_cb_match {
            get {
                return ResourceManager.GetString("ID_Find_cb_match", resourceCulture);
            }
        }
        
        public static string ID_Find_cb_result {
            get {
                return ResourceManager.GetString("ID_Find_cb_result", resourceCulture);
            }
        }
        
        public static string ID_Find_cb_table {
            get {
                return ResourceManager.GetString("ID_Find_cb_table", resourceCulture);
            }
        }
        
        public static string ID_Find_cb_text {
            get {
                return ResourceManager.GetString("ID_Find_cb_text", resourceCulture);
            }
        }
        
        public static string ID_Find_cb_whole {
            get {
                return ResourceManager.GetString("ID_Find_cb_whole", resourceCulture);
            }
        }
        
        public static string ID_Find_cb_wildcard {
            get {
                return ResourceManager.GetString("ID_Find_cb_wildcard", resourceCulture);
            }
        }
        
        /// <summary>
        /// Two gb_ keys and three lb_ keys follow, so that both groups stay ahead of Title.
        /// </summary>
        public static string ID_Find_gb_options {
            get {
                return ResourceManager.GetString("ID_Find_gb_options", resourceCulture);
            }
        }
        
        public static string ID_Find_gb_text {
            get {
                return ResourceManager.GetString("ID_Find_gb_text", resourceCulture);
            }
        }
        
        public static string ID_Find_lb_replace {
            get {
                return ResourceManager.GetString("ID_Find_lb_replace", resourceCulture);
            }
        }
        
        public static string ID_Find_lb_what {
            get {
                return ResourceManager.GetString("ID_Find_lb_what", resourceCulture);
            }
        }
        
        public static string ID_Find_lb_where {
            get {
                return ResourceManager.GetString("ID_Find_lb_where", resourceCulture);
            }
        }
        
        /// <summary>
        /// Each read of a Title key triggers its own resource lookup, just like every other
        /// property here.
        /// </summary>
        public static string ID_Find_Title {
            get {
                return ResourceManager.GetString("ID_Find_Title", resourceCulture);
            }
        }
        
        /// <summary>
        /// The ID_Hatch_ group is the largest in the file. It runs through cb_, gb_, lb_, rb_ and
        /// tb_ keys before ending with Title.
        /// </summary>
        public static string ID_Hatch_cb_associative {
            get {
                return ResourceManager.GetString("ID_Hatch_cb_associative", resourceCulture);
            }
        }
        
        public static string ID_Hatch_cb_centered {
            get {
                return ResourceManager.GetString("ID_Hatch_cb_centered", resourceCulture);
            }
        }
        
        public static string ID_Hatch_cb_defaultorigin {
            get {
                return ResourceManager.GetString("ID_Hatch_cb_defaultorigin", resourceCulture);
            }
        }
        
        public static string ID_Hatch_cb_double {
            get {
                return ResourceManager.GetString("ID_Hatch_cb_double", resourceCulture);
            }
        }
        
        public static string ID_Hatch_cb_island {
            get {
                return ResourceManager.GetString("ID_Hatch_cb_island", resourceCulture);
            }
        }
        
        public static string ID_Hatch_cb_preview {
            get {
                return ResourceManager.GetString("ID_Hatch_cb_preview", resourceCulture);
            }
        }
        
        public static string ID_Hatch_cb_relative {
            get {
                return ResourceManager.GetString("ID_Hatch_cb_relative", resourceCulture);
            }
        }
        
        public static string ID_Hatch_cb_retain {
            get {
                return ResourceManager.GetString("ID_Hatch_cb_retain", resourceCulture);
            }
        }
        
        /// <summary>
        /// The key literal is spelled exactly as the property name is, and it must match the
        /// resource entry character for character.
        /// </summary>
        public static string ID_Hatch_cb_seperate {
            get {
                return ResourceManager.GetString("ID_Hatch_cb_seperate", resourceCulture);
            }
        }
        
        public static string ID_Hatch_cb_storedefault {
            get {
                return ResourceManager.GetString("ID_Hatch_cb_storedefault", resourceCulture);
            }
        }
        
        /// <summary>
        /// The gb_ keys run from angle to set. Each maps to one lookup and shares nothing with the
        /// cb_ keys above.
        /// </summary>
        public static string ID_Hatch_gb_angle {
            get {
                return ResourceManager.GetString("ID_Hatch_gb_angle", resourceCulture);
            }
        }
        
        public static string ID_Hatch_gb_boundaries {
            get {
                return ResourceManager.GetString("ID_Hatch_gb_boundaries", resourceCulture);
            }
        }
        
        public static string ID_Hatch_gb_color {
            get {
                return ResourceManager.GetString("ID_Hatch_gb_color", resourceCulture);
            }
        }
        
        public static string ID_Hatch_gb_gap {
            get {
                return ResourceManager.GetString("ID_Hatch_gb_gap", resourceCulture);
            }
        }
        
        public static string ID_Hatch_gb_inherit {
            get {
                return ResourceManager.GetString("ID_Hatch_gb_inherit", resourceCulture);
            }
        }
        
        public static string ID_Hatch_gb_islands {
            get {
                return ResourceManager.GetString("ID_Hatch_gb_islands", resourceCulture);
            }
        }
        
        public static string ID_Hatch_gb_options {
            get {
                return ResourceManager.GetString("ID_Hatch_gb_options", resourceCulture);
            }
        }
        
        public static string ID_Hatch_gb_orientation {
            get {
                return ResourceManager.GetString("ID_Hatch_gb_orientation", resourceCulture);
            }
        }
        
        public static string ID_Hatch_gb_origin {
            get {
                return ResourceManager.GetString("ID_Hatch_gb_origin", resourceCulture);
            }
        }
        
        public static string ID_Hatch_gb_pattern {
            get {
                return ResourceManager.GetString("ID_Hatch_gb_pattern", resourceCulture);
            }
        }
        
        public static string ID_Hatch_gb_preview {
            get {
                return ResourceManager.GetString("ID_Hatch_gb_preview", resourceCulture);
            }
        }
        
        public static string ID_Hatch_gb_retention {
            get {
                return ResourceManager.GetString("ID_Hatch_gb_retention", resourceCulture);
            }
        }
        
        public static string ID_Hatch_gb_set {
            get {
                return ResourceManager.GetString("ID_Hatch_gb_set", resourceCulture);
            }
        }
        
        /// <summary>
        /// The lb_ keys start at addpoint and end at view, following the same case-insensitive
        /// ordering.
        /// </summary>
        public static string ID_Hatch_lb_addpoint {
            get {
                return ResourceManager.GetString("ID_Hatch_lb_addpoint", resourceCulture);
            }
        }
        
        public static string ID_Hatch_lb_angle {
            get {
                return ResourceManager.GetString("ID_Hatch_lb_angle", resourceCulture);
            }
        }
        
        public static string ID_Hatch_lb_custom {
            get {
                return ResourceManager.GetString("ID_Hatch_lb_custom", resourceCulture);
            }
        }
        
        public static string ID_Hatch_lb_gradientangle {
            get {
                return ResourceManager.GetString("ID_Hatch_lb_gradientangle", resourceCulture);
            }
        }
        
        public static string ID_Hatch_lb_inherit {
            get {
                return ResourceManager.GetString("ID_Hatch_lb_inherit", resourceCulture);
            }
        }
        
        public static string ID_Hatch_lb_iso {
            get {
                return ResourceManager.GetString("ID_Hatch_lb_iso", resourceCulture);
            }
        }
        
        public static string ID_Hatch_lb_order {
            get {
                return ResourceManager.GetString("ID_Hatch_lb_order", resourceCulture);
            }
        }
        
        public static string ID_Hatch_lb_pattern {
            get {
                return ResourceManager.GetString("ID_Hatch_lb_pattern", resourceCulture);
            }
        }
        
        public static string ID_Hatch_lb_recreatebound {
            get {
                return ResourceManager.GetString("ID_Hatch_lb_recreatebound", resourceCulture);
            }
        }
        
        public static string ID_Hatch_lb_removebound {
            get {
                return ResourceManager.GetString("ID_Hatch_lb_removebound", resourceCulture);
            }
        }
        
        public static string ID_Hatch_lb_scale {
            get {
                return ResourceManager.GetString("ID_Hatch_lb_scale", resourceCulture);
            }
        }
        
        public static string ID_Hatch_lb_selobj {
            get {
                return ResourceManager.GetString("ID_Hatch_lb_selobj", resourceCulture);
            }
        }
        
        public static string ID_Hatch_lb_spacing {
            get {
                return ResourceManager.GetString("ID_Hatch_lb_spacing", resourceCulture);
            }
        }
        
        public static string ID_Hatch_lb_specify {
            get {
                return ResourceManager.GetString("ID_Hatch_lb_specify", resourceCulture);
            }
        }
        
        public static string ID_Hatch_lb_swatch {
            get {
                return ResourceManager.GetString("ID_Hatch_lb_swatch", resourceCulture);
            }
        }
        
        public static string ID_Hatch_lb_type {
            get {
                return ResourceManager.GetString("ID_Hatch_lb_type", resourceCulture);
            }
        }
        
        public static string ID_Hatch_lb_view {
            get {
                return ResourceManager.GetString("ID_Hatch_lb_view", resourceCulture);
            }
        }
        
        /// <summary>
        /// The rb_ keys follow the lb_ keys because R comes after L.
        /// </summary>
        public static string ID_Hatch_rb_currentorigin {
            get {
                return ResourceManager.GetString("ID_Hatch_rb_currentorigin", resourceCulture);
            }
        }
        
        public static string ID_Hatch_rb_gradient {
            get {
                return ResourceManager.GetString("ID_Hatch_rb_gradient", resourceCulture);
            }
        }
        
        public static string ID_Hatch_rb_hatch {
            get {
                return ResourceManager.GetString("ID_Hatch_rb_hatch", resourceCulture);
            }
        }
        
        public static string ID_Hatch_rb_ignore {
            get {
                return ResourceManager.GetString("ID_Hatch_rb_ignore", resourceCulture);
            }
        }
        
        public static string ID_Hatch_rb_normal {
            get {
                return ResourceManager.GetString("ID_Hatch_rb_normal", resourceCulture);
            }
        }
        
        public static string ID_Hatch_rb_onecolor {
            get {
                return ResourceManager.GetString("ID_Hatch_rb_onecolor", resourceCulture);
            }
        }
        
        public static string ID_Hatch_rb_outer {
            get {
                return ResourceManager.GetString("ID_Hatch_rb_outer", resourceCulture);
            }
        }
        
        public static string ID_Hatch_rb_specifyorigin {
            get {
                return ResourceManager.GetString("ID_Hatch_rb_specifyorigin", resourceCulture);
            }
        }
        
        public static string ID_Hatch_rb_twocolor {
            get {
                return ResourceManager.GetString("ID_Hatch_rb_twocolor", resourceCulture);
            }
        }
        
        public static string ID_Hatch_rb_usecurrent {
            get {
                return ResourceManager.GetString("ID_Hatch_rb_usecurrent", resourceCulture);
            }
        }
        
        public static string ID_Hatch_rb_usesource {
            get {
                return ResourceManager.GetString("ID_Hatch_rb_usesource", resourceCulture);
            }
        }
        
        /// <summary>
        /// tb_color1 and tb_color2 differ only in their final digit, and each is fetched
        /// separately.
        /// </summary>
        public static string ID_Hatch_tb_color1 {
            get {
                return ResourceManager.GetString("ID_Hatch_tb_color1", resourceCulture);
            }
        }
        
        public static string ID_Hatch_tb_color2 {
            get {
                return ResourceManager.GetString("ID_Hatch_tb_color2", resourceCulture);
            }
        }
        
        public static string ID_Hatch_tb_curved {
            get {
                return ResourceManager.GetString("ID_Hatch_tb_curved", resourceCulture);
            }
        }
        
        public static string ID_Hatch_tb_cylind {
            get {
                return ResourceManager.GetString("ID_Hatch_tb_cylind", resourceCulture);
            }
        }
        
        public static string ID_Hatch_tb_hemispherical {
            get {
                return ResourceManager.GetString("ID_Hatch_tb_hemispherical", resourceCulture);
            }
        }
        
        public static string ID_Hatch_tb_island {
            get {
                return ResourceManager.GetString("ID_Hatch_tb_island", resourceCulture);
            }
        }
        
        public static string ID_Hatch_tb_linear {
            get {
                return ResourceManager.GetString("ID_Hatch_tb_linear", resourceCulture);
            }
        }
        
        public static string ID_Hatch_tb_new {
            get {
                return ResourceManager.GetString("ID_Hatch_tb_new", resourceCulture);
            }
        }
        
        public static string ID_Hatch_tb_objtype {
            get {
                return ResourceManager.GetString("ID_Hatch_tb_objtype", resourceCulture);
            }
        }
        
        /// <summary>
        /// The rev-prefixed keys sort among the other tb_ keys by their full text, so tb_revcurved
        /// comes after tb_objtype.
        /// </summary>
        public static string ID_Hatch_tb_revcurved {
            get {
                return ResourceManager.GetString("ID_Hatch_tb_revcurved", resourceCulture);
            }
        }
        
        public static string ID_Hatch_tb_revcylind {
            get {
                return ResourceManager.GetString("ID_Hatch_tb_revcylind", resourceCulture);
            }
        }
        
        public static string ID_Hatch_tb_revhemispherical {
            get {
                return ResourceManager.GetString("ID_Hatch_tb_revhemispherical", resourceCulture);
            }
        }
        
        public static string ID_Hatch_tb_revspherical {
            get {
                return ResourceManager.GetString("ID_Hatch_tb_revspherical", resourceCulture);
            }
        }
        
        public static string ID_Hatch_tb_shade {
            get {
                return ResourceManager.GetString("ID_Hatch_tb_shade", resourceCulture);
            }
        }
        
        public static string ID_Hatch_tb_spherical {
            get {
                return ResourceManager.GetString("ID_Hatch_tb_spherical", resourceCulture);
            }
        }
        
        public static string ID_Hatch_tb_tint {
            get {
                return ResourceManager.GetString("ID_Hatch_tb_tint", resourceCulture);
            }
        }
        
        public static string ID_Hatch_tb_tolerance {
            get {
                return ResourceManager.GetString("ID_Hatch_tb_tolerance", resourceCulture);
            }
        }
        
        public static string ID_Hatch_tb_units {
            get {
                return ResourceManager.GetString("ID_Hatch_tb_units", resourceCulture);
            }
        }
        
        /// <summary>
        /// ID_Hatch_Title sorts after tb_units because the second character, 'i', is greater than
        /// 'b'.
        /// </summary>
        public static string ID_Hatch_Title {
            get {
                return ResourceManager.GetString("ID_Hatch_Title", resourceCulture);
            }
        }
        
        /// <summary>
        /// The ID_ImageAdjust_ group holds two gb_ keys and nine tb_ keys, then Title.
        /// </summary>
        public static string ID_ImageAdjust_gb_adjustments {
            get {
                return ResourceManager.GetString("ID_ImageAdjust_gb_adjustments", resourceCulture);
            }
        }
        
        public static string ID_ImageAdjust_gb_preview {
            get {
                return ResourceManager.GetString("ID_ImageAdjust_gb_preview", resourceCulture);
            }
        }
        
        public static string ID_ImageAdjust_tb_brightness {
            get {
                return ResourceManager.GetString("ID_ImageAdjust_tb_brightness", resourceCulture);
            }
        }
        
        public static string ID_ImageAdjust_tb_contrast {
            get {
                return ResourceManager.GetString("ID_ImageAdjust_tb_contrast", resourceCulture);
            }
        }
        
        public static string ID_ImageAdjust_tb_dark {
            get {
                return ResourceManager.GetString("ID_ImageAdjust_tb_dark", resourceCulture);
            }
        }
        
        public static string ID_ImageAdjust_tb_fade {
            get {
                return ResourceManager.GetString("ID_ImageAdjust_tb_fade", resourceCulture);
            }
        }
        
        public static string ID_ImageAdjust_tb_high {
            get {
                return ResourceManager.GetString("ID_ImageAdjust_tb_high", resourceCulture);
            }
        }
        
        public static string ID_ImageAdjust_tb_light {
            get {
                return ResourceManager.GetString("ID_ImageAdjust_tb_light", resourceCulture);
            }
        }
        
        public static string ID_ImageAdjust_tb_low {
            get {
                return ResourceManager.GetString("ID_ImageAdjust_tb_low", resourceCulture);
            }
        }
        
        public static string ID_ImageAdjust_tb_max {
            get {
                return ResourceManager.GetString("ID_ImageAdjust_tb_max", resourceCulture);
            }
        }
        
        public static string ID_ImageAdjust_tb_min {
            get {
                return ResourceManager.GetString("ID_ImageAdjust_tb_min", resourceCulture);
            }
        }
        
        /// <summary>
        /// Title ends the group, and ID_Insert_ follows because "Insert" sorts after "ImageAdjust"
        /// at the second letter.
        /// </summary>
        public static string ID_ImageAdjust_Title {
            get {
                return ResourceManager.GetString("ID_ImageAdjust_Title", resourceCulture);
            }
        }
        
        /// <summary>
        /// The ID_Insert_ group opens with its two Button keys, ahead of the cb_ keys.
        /// </summary>
        public static string ID_Insert_ButtonBrowse {
            get {
                return ResourceManager.GetString("ID_Insert_ButtonBrowse", resourceCulture);
            }
        }
        
        public static string ID_Insert_ButtonInsert {
            get {
                return ResourceManager.GetString("ID_Insert_ButtonInsert", resourceCulture);
            }
        }
        
        public static string ID_Insert_cb_explode {
            get {
                return ResourceManager.GetString("ID_Insert_cb_explode", resourceCulture);
            }
        }
        
        public static string ID_Insert_cb_specifypoint {
            get {
                return ResourceManager.GetString("ID_Insert_cb_specifypoint", resourceCulture);
            }
        }
        
        public static string ID_Insert_cb_specifyrotate {
            get {
                return ResourceManager.GetString("ID_Insert_cb_specifyrotate", resourceCulture);
            }
        }
        
        public static string ID_Insert_cb_specifyscale {
            get {
                return ResourceManager.GetString("ID_Insert_cb_specifyscale", resourceCulture);
            }
        }
        
        public static string ID_Insert_cb_uniform {
            get {
                return ResourceManager.GetString("ID_Insert_cb_uniform", resourceCulture);
            }
        }
        
        public static string ID_Insert_gb_insert {
            get {
                return ResourceManager.GetString("ID_Insert_gb_insert", resourceCulture);
            }
        }
        
        public static string ID_Insert_gb_insertionpoint {
            get {
                return ResourceManager.GetString("ID_Insert_gb_insertionpoint", resourceCulture);
            }
        }
        
        public static string ID_Insert_gb_rotation {
            get {
                return ResourceManager.GetString("ID_Insert_gb_rotation", resourceCulture);
            }
        }
        
        public static string ID_Insert_gb_scale {
            get {
                return ResourceManager.GetString("ID_Insert_gb_scale", resourceCulture);
            }
        }
        
        public static string ID_Insert_gb_unit {
            get {
                return ResourceManager.GetString("ID_Insert_gb_unit", resourceCulture);
            }
        }
        
        public static string ID_Insert_lb_angle {
            get {
                return ResourceManager.GetString("ID_Insert_lb_angle", resourceCulture);
            }
        }
        
        public static string ID_Insert_lb_factor {
            get {
                return ResourceManager.GetString("ID_Insert_lb_factor", resourceCulture);
            }
        }
        
        public static string ID_Insert_lb_unit {
            get {
                return ResourceManager.GetString("ID_Insert_lb_unit", resourceCulture);
            }
        }
        
        /// <summary>
        /// lb_x, lb_y and lb_z are three separate keys. Each coordinate label is fetched
        /// independently, so the culture can supply each one on its own.
        /// </summary>
        public static string ID_Insert_lb_x {
            get {
                return ResourceManager.GetString("ID_Insert_lb_x", resourceCulture);
            }
        }
        
        public static string ID_Insert_lb_y {
            get {
                return ResourceManager.GetString("ID_Insert_lb_y", resourceCulture);
            }
        }
        
        public static string ID_Insert_lb_z {
            get {
                return ResourceManager.GetString("ID_Insert_lb_z", resourceCulture);
            }
        }
        
        /// <summary>
        /// rb_block and rb_file are the only rb_ keys in this group.
        /// </summary>
        public static string ID_Insert_rb_block {
            get {
                return ResourceManager.GetString("ID_Insert_rb_block", resourceCulture);
            }
        }
        
        public static string ID_Insert_rb_file {
            get {
                return ResourceManager.GetString("ID_Insert_rb_file", resourceCulture);
            }
        }
        
        public static string ID_Insert_tb_path {
            get {
                return ResourceManager.GetString("ID_Insert_tb_path", resourceCulture);
            }
        }
        
        public static string ID_Insert_Title {
            get {
                return ResourceManager.GetString("ID_Insert_Title", resourceCulture);
            }
        }
        
        /// <summary>
        /// The ID_LayerStates_ group follows the same layout: Button keys, then cb_, gb_ and Header
        /// keys, then three plain words.
        /// </summary>
        public static string ID_LayerStates_ButtonEdit {
            get {
                return ResourceManager.GetString("ID_LayerStates_ButtonEdit", resourceCulture);
            }
        }
        
        public static string ID_LayerStates_ButtonRestore {
            get {
                return ResourceManager.GetString("ID_LayerStates_ButtonRestore", resourceCulture);
            }
        }
        
        /// <summary>
        /// There are thirteen cb_ keys here, from color to vpfrozen, each with its own lookup.
        /// </summary>
        public static string ID_LayerStates_cb_color {
            get {
                return ResourceManager.GetString("ID_LayerStates_cb_color", resourceCulture);
            }
        }
        
        public static string ID_LayerStates_cb_frozen {
            get {
                return ResourceManager.GetString("ID_LayerStates_cb_frozen", resourceCulture);
            }
        }
        
        public static string ID_LayerStates_cb_linetype {
            get {
                return ResourceManager.GetString("ID_LayerStates_cb_linetype", resourceCulture);
            }
        }
        
        public static string ID_LayerStates_cb_lineweight {
            get {
                return ResourceManager.GetString("ID_LayerStates_cb_lineweight", resourceCulture);
            }
        }
        
        public static string ID_LayerStates_cb_lock {
            get {
                return ResourceManager.GetString("ID_LayerStates_cb_lock", resourceCulture);
            }
        }
        
        public static string ID_LayerStates_cb_noxref {
            get {
                return ResourceManager.GetString("ID_LayerStates_cb_noxref", resourceCulture);
            }
        }
        
        public static string ID_LayerStates_cb_on {
            get {
                return ResourceManager.GetString("ID_LayerStates_cb_on", resourceCulture);
            }
        }
        
        public static string ID_LayerStates_cb_plot {
            get {
                return ResourceManager.GetString("ID_LayerStates_cb_plot", resourceCulture);
            }
        }
        
        public static string ID_LayerStates_cb_pstyle {
            get {
                return ResourceManager.GetString("ID_LayerStates_cb_pstyle", resourceCulture);
            }
        }
        
        public static string ID_LayerStates_cb_turnoff {
            get {
                return ResourceManager.GetString("ID_LayerStates_cb_turnoff", resourceCulture);
            }
        }
        
        public static string ID_LayerStates_cb_visibility {
            get {
                return ResourceManager.GetString("ID_LayerStates_cb_visibility", resourceCulture);
            }
        }
        
        public static string ID_LayerStates_cb_vpfrozen {
            get {
                return ResourceManager.GetString("ID_LayerStates_cb_vpfrozen", resourceCulture);
            }
        }
        
        public static string ID_LayerStates_gb_restore {
            get {
                return ResourceManager.GetString("ID_LayerStates_gb_restore", resourceCulture);
            }
        }
        
        public static string ID_LayerStates_gb_states {
            get {
                return ResourceManager.GetString("ID_LayerStates_gb_states", resourceCulture);
            }
        }
        
        /// <summary>
        /// The four Header keys come after the gb_ keys because H follows G when case is ignored.
        /// </summary>
        public static string ID_LayerStates_HeaderDescription {
            get {
                return ResourceManager.GetString("ID_LayerStates_HeaderDescription", resourceCulture);
            }
        }
        
        public static string ID_LayerStates_HeaderName {
            get {
                return ResourceManager.GetString("ID_LayerStates_HeaderName", resourceCulture);
            }
        }
        
        public static string ID_LayerStates_HeaderSameAs {
            get {
                return ResourceManager.GetString("ID_LayerStates_HeaderSameAs", resourceCulture);
            }
        }
        
        public static string ID_LayerStates_HeaderSpace {
            get {
                return ResourceManager.GetString("ID_LayerStates_HeaderSpace", resourceCulture);
            }
        }
        
        /// <summary>
        /// Layout, Model and No sort after the Header keys by their first letters, L, M and N.
        /// </summary>
        public static string ID_LayerStates_Layout {
            get {
                return ResourceManager.GetString("ID_LayerStates_Layout", resourceCulture);
            }
        }
        
        public static string ID_LayerStates_Model {
            get {
                return ResourceManager.GetString("ID_LayerStates_Model", resourceCulture);
            }
        }
        
        /// <summary>
        /// This is the last key in the file. Like every other property, it returns whatever the
        /// lookup yields for resourceCulture at the time of the read.
        /// </summary>
        public static string ID_LayerStates_No {
            get {
                return ResourceManager.GetString("ID_LayerStates_No", resourceCulture);
            }
        }
    }
}
