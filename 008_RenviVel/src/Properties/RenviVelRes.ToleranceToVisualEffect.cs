/*
 * Exposes localized text as 140 read-only static string properties, grouped by key prefix from
 * ID_Tolerance_ to ID_VisualEffect_. Each getter hands its own key to ResourceManager.GetString
 * together with resourceCulture, both members of the same class. The key literal in each getter is
 * the same text as the property name. Nothing is stored here, so every read repeats the lookup,
 * and setting resourceCulture affects the next read of any property.
 */
namespace RenviVel.Properties
{
    public partial class RenviVelRes
    {
        /// <summary>
        /// The lookup uses only the literal, not the property name. Renaming ID_Tolerance_gb_Sym
        /// therefore leaves the key unchanged, while editing the literal without a matching
        /// resource entry makes this getter return null. The same holds for the eight ID_Tolerance_
        /// getters and for every getter below.
        /// </summary>
        public static string ID_Tolerance_gb_Sym
        {
            // GetString searches resourceCulture first, and when that is null it uses the calling
            // thread's current UI culture instead. If the chosen culture has no entry for the key,
            // the lookup falls back through its parent cultures and then to the neutral resources,
            // returning the first match.
            get { return ResourceManager.GetString("ID_Tolerance_gb_Sym", resourceCulture); }
        }

        public static string ID_Tolerance_gb_Tolerance1
        {
            get { return ResourceManager.GetString("ID_Tolerance_gb_Tolerance1", resourceCulture); }
        }

        public static string ID_Tolerance_gb_Tolerance2
        {
            get { return ResourceManager.GetString("ID_Tolerance_gb_Tolerance2", resourceCulture); }
        }

        public static string ID_Tolerance_tb_DatumId
        {
            get { return ResourceManager.GetString("ID_Tolerance_tb_DatumId", resourceCulture); }
        }

        public static string ID_Tolerance_tb_Height
        {
            get { return ResourceManager.GetString("ID_Tolerance_tb_Height", resourceCulture); }
        }

        public static string ID_Tolerance_tb_Protected
        {
            get { return ResourceManager.GetString("ID_Tolerance_tb_Protected", resourceCulture); }
        }

        /// <summary>
        /// Each prefix has its own Title key, such as ID_Tolerance_Title, ID_Trial_Title and
        /// ID_UCSMan_Title. Each is a separate entry, so one title's text never stands in for
        /// another's.
        /// </summary>
        public static string ID_Tolerance_Title
        {
            get { return ResourceManager.GetString("ID_Tolerance_Title", resourceCulture); }
        }

        public static string ID_Tolerance_tt_Dia
        {
            get { return ResourceManager.GetString("ID_Tolerance_tt_Dia", resourceCulture); }
        }

        /// <summary>
        /// Lookups are case-sensitive unless the ResourceManager's IgnoreCase is set. So among the
        /// twelve ID_Trial_ getters, ID_Trial_tb_title, ID_Trial_tb_titleM, ID_Trial_Title and
        /// ID_Trial_TitleM are four distinct keys that need four separate resource entries.
        /// </summary>
        public static string ID_Trial_ButtonActivate
        {
            get { return ResourceManager.GetString("ID_Trial_ButtonActivate", resourceCulture); }
        }

        public static string ID_Trial_ButtonTrial
        {
            get { return ResourceManager.GetString("ID_Trial_ButtonTrial", resourceCulture); }
        }

        public static string ID_Trial_CannotFindFile
        {
            get { return ResourceManager.GetString("ID_Trial_CannotFindFile", resourceCulture); }
        }

        public static string ID_Trial_tb_intro
        {
            get { return ResourceManager.GetString("ID_Trial_tb_intro", resourceCulture); }
        }

        public static string ID_Trial_tb_intro_temp
        {
            get { return ResourceManager.GetString("ID_Trial_tb_intro_temp", resourceCulture); }
        }

        public static string ID_Trial_tb_left
        {
            get { return ResourceManager.GetString("ID_Trial_tb_left", resourceCulture); }
        }

        public static string ID_Trial_tb_notify
        {
            get { return ResourceManager.GetString("ID_Trial_tb_notify", resourceCulture); }
        }

        public static string ID_Trial_tb_restrict
        {
            get { return ResourceManager.GetString("ID_Trial_tb_restrict", resourceCulture); }
        }

        public static string ID_Trial_tb_title
        {
            get { return ResourceManager.GetString("ID_Trial_tb_title", resourceCulture); }
        }

        public static string ID_Trial_tb_titleM
        {
            get { return ResourceManager.GetString("ID_Trial_tb_titleM", resourceCulture); }
        }

        public static string ID_Trial_Title
        {
            get { return ResourceManager.GetString("ID_Trial_Title", resourceCulture); }
        }

        public static string ID_Trial_TitleM
        {
            get { return ResourceManager.GetString("ID_Trial_TitleM", resourceCulture); }
        }

        /// <summary>
        /// If no resource set can be found for the requested culture or the neutral fallback,
        /// GetString throws MissingManifestResourceException rather than returning null. An absent
        /// or misnamed resource file therefore shows up on the first read of any property, for
        /// example any of the eight ID_TrialVerify_ getters from here on.
        /// </summary>
        public static string ID_TrialVerify_active
        {
            get { return ResourceManager.GetString("ID_TrialVerify_active", resourceCulture); }
        }

        public static string ID_TrialVerify_gettrial
        {
            get { return ResourceManager.GetString("ID_TrialVerify_gettrial", resourceCulture); }
        }

        public static string ID_TrialVerify_gettriallink
        {
            get { return ResourceManager.GetString("ID_TrialVerify_gettriallink", resourceCulture); }
        }

        public static string ID_TrialVerify_input
        {
            get { return ResourceManager.GetString("ID_TrialVerify_input", resourceCulture); }
        }

        /// <summary>
        /// The trailing 0 and 1 are plain key text and nothing computes them. A third variant would
        /// need both a new property and a new resource entry named ID_TrialVerify_usealicense2.
        /// </summary>
        public static string ID_TrialVerify_usealicense0
        {
            get { return ResourceManager.GetString("ID_TrialVerify_usealicense0", resourceCulture); }
        }

        public static string ID_TrialVerify_usealicense1
        {
            get { return ResourceManager.GetString("ID_TrialVerify_usealicense1", resourceCulture); }
        }

        public static string ID_TrialVerify_want
        {
            get { return ResourceManager.GetString("ID_TrialVerify_want", resourceCulture); }
        }

        /// <summary>
        /// The key is matched exactly as spelled here. Changing the property name alone alters
        /// nothing about which entry is read, and a resource entry spelled any other way would
        /// leave this getter returning null.
        /// </summary>
        public static string ID_TrialVerify_waringVer
        {
            get { return ResourceManager.GetString("ID_TrialVerify_waringVer", resourceCulture); }
        }

        /// <summary>
        /// GetString throws InvalidOperationException when the entry exists but holds an object
        /// that is not a string, for example an embedded image. Each getter, starting with these
        /// six ID_UCSDetail_ properties, expects plain text under its key.
        /// </summary>
        public static string ID_UCSDetail_gb_Origin
        {
            get { return ResourceManager.GetString("ID_UCSDetail_gb_Origin", resourceCulture); }
        }

        public static string ID_UCSDetail_gb_X
        {
            get { return ResourceManager.GetString("ID_UCSDetail_gb_X", resourceCulture); }
        }

        public static string ID_UCSDetail_gb_Y
        {
            get { return ResourceManager.GetString("ID_UCSDetail_gb_Y", resourceCulture); }
        }

        public static string ID_UCSDetail_gb_Z
        {
            get { return ResourceManager.GetString("ID_UCSDetail_gb_Z", resourceCulture); }
        }

        public static string ID_UCSDetail_lb_Name
        {
            get { return ResourceManager.GetString("ID_UCSDetail_lb_Name", resourceCulture); }
        }

        public static string ID_UCSDetail_Title
        {
            get { return ResourceManager.GetString("ID_UCSDetail_Title", resourceCulture); }
        }

        /// <summary>
        /// These nine ID_UCSIcon_ getters return null for a missing key. Assigned to a WPF Text or
        /// Content property, null shows nothing, while reading Length or calling Trim on it throws
        /// NullReferenceException.
        /// </summary>
        public static string ID_UCSIcon_gb_Color
        {
            get { return ResourceManager.GetString("ID_UCSIcon_gb_Color", resourceCulture); }
        }

        public static string ID_UCSIcon_gb_Preview
        {
            get { return ResourceManager.GetString("ID_UCSIcon_gb_Preview", resourceCulture); }
        }

        public static string ID_UCSIcon_gb_Size
        {
            get { return ResourceManager.GetString("ID_UCSIcon_gb_Size", resourceCulture); }
        }

        public static string ID_UCSIcon_gb_Style
        {
            get { return ResourceManager.GetString("ID_UCSIcon_gb_Style", resourceCulture); }
        }

        public static string ID_UCSIcon_lb_LayoutColor
        {
            get { return ResourceManager.GetString("ID_UCSIcon_lb_LayoutColor", resourceCulture); }
        }

        public static string ID_UCSIcon_lb_ModelColor
        {
            get { return ResourceManager.GetString("ID_UCSIcon_lb_ModelColor", resourceCulture); }
        }

        public static string ID_UCSIcon_rb_2d
        {
            get { return ResourceManager.GetString("ID_UCSIcon_rb_2d", resourceCulture); }
        }

        public static string ID_UCSIcon_rb_3d
        {
            get { return ResourceManager.GetString("ID_UCSIcon_rb_3d", resourceCulture); }
        }

        public static string ID_UCSIcon_Title
        {
            get { return ResourceManager.GetString("ID_UCSIcon_Title", resourceCulture); }
        }

        /// <summary>
        /// These twenty ID_UCSMan_ properties are public and static, so they can be read from code
        /// or referenced in XAML with x:Static without creating an instance. x:Static reads the
        /// value once when the markup loads, so a later change to resourceCulture does not update
        /// elements already built.
        /// </summary>
        public static string ID_UCSMan_ButtonDetails
        {
            get { return ResourceManager.GetString("ID_UCSMan_ButtonDetails", resourceCulture); }
        }

        public static string ID_UCSMan_cb_Apply
        {
            get { return ResourceManager.GetString("ID_UCSMan_cb_Apply", resourceCulture); }
        }

        public static string ID_UCSMan_cb_Display
        {
            get { return ResourceManager.GetString("ID_UCSMan_cb_Display", resourceCulture); }
        }

        public static string ID_UCSMan_cb_On
        {
            get { return ResourceManager.GetString("ID_UCSMan_cb_On", resourceCulture); }
        }

        public static string ID_UCSMan_cb_Save
        {
            get { return ResourceManager.GetString("ID_UCSMan_cb_Save", resourceCulture); }
        }

        public static string ID_UCSMan_cb_Update
        {
            get { return ResourceManager.GetString("ID_UCSMan_cb_Update", resourceCulture); }
        }

        public static string ID_UCSMan_gb_IconSettings
        {
            get { return ResourceManager.GetString("ID_UCSMan_gb_IconSettings", resourceCulture); }
        }

        public static string ID_UCSMan_gb_Settings
        {
            get { return ResourceManager.GetString("ID_UCSMan_gb_Settings", resourceCulture); }
        }

        public static string ID_UCSMan_HeaderDepth
        {
            get { return ResourceManager.GetString("ID_UCSMan_HeaderDepth", resourceCulture); }
        }

        public static string ID_UCSMan_HeaderName
        {
            get { return ResourceManager.GetString("ID_UCSMan_HeaderName", resourceCulture); }
        }

        public static string ID_UCSMan_HeaderState
        {
            get { return ResourceManager.GetString("ID_UCSMan_HeaderState", resourceCulture); }
        }

        public static string ID_UCSMan_mi_Current
        {
            get { return ResourceManager.GetString("ID_UCSMan_mi_Current", resourceCulture); }
        }

        public static string ID_UCSMan_mi_Delete
        {
            get { return ResourceManager.GetString("ID_UCSMan_mi_Delete", resourceCulture); }
        }

        public static string ID_UCSMan_mi_Detail
        {
            get { return ResourceManager.GetString("ID_UCSMan_mi_Detail", resourceCulture); }
        }

        public static string ID_UCSMan_mi_Rename
        {
            get { return ResourceManager.GetString("ID_UCSMan_mi_Rename", resourceCulture); }
        }

        /// <summary>
        /// Tab1, Tab2 and Tab3 are looked up one by one, so reading all three means three separate
        /// GetString calls. Each call uses resourceCulture as it stands at that moment, so a
        /// culture switch between reads can mix languages.
        /// </summary>
        public static string ID_UCSMan_Tab1
        {
            get { return ResourceManager.GetString("ID_UCSMan_Tab1", resourceCulture); }
        }

        public static string ID_UCSMan_Tab2
        {
            get { return ResourceManager.GetString("ID_UCSMan_Tab2", resourceCulture); }
        }

        public static string ID_UCSMan_Tab3
        {
            get { return ResourceManager.GetString("ID_UCSMan_Tab3", resourceCulture); }
        }

        public static string ID_UCSMan_tb_Current
        {
            get { return ResourceManager.GetString("ID_UCSMan_tb_Current", resourceCulture); }
        }

        public static string ID_UCSMan_Title
        {
            get { return ResourceManager.GetString("ID_UCSMan_Title", resourceCulture); }
        }

        /// <summary>
        /// These 24 ID_Units_ getters form the largest group. A caller that keeps a returned string
        /// holds text that stays as it was even if resourceCulture changes afterwards, while a
        /// fresh read picks up the new culture.
        /// </summary>
        public static string ID_Units_ButtonDirection
        {
            get { return ResourceManager.GetString("ID_Units_ButtonDirection", resourceCulture); }
        }

        public static string ID_Units_cb_Clockwise
        {
            get { return ResourceManager.GetString("ID_Units_cb_Clockwise", resourceCulture); }
        }

        /// <summary>
        /// ID_Units_cbi_AngType1 to AngType5, and below them LenType1 to LenType5, are fixed keys,
        /// and no getter takes a number. Code holding a number n from 1 to 5 must pick the matching
        /// property itself; for example, n = 3 means reading ID_Units_cbi_AngType3.
        /// </summary>
        public static string ID_Units_cbi_AngType1
        {
            get { return ResourceManager.GetString("ID_Units_cbi_AngType1", resourceCulture); }
        }

        public static string ID_Units_cbi_AngType2
        {
            get { return ResourceManager.GetString("ID_Units_cbi_AngType2", resourceCulture); }
        }

        public static string ID_Units_cbi_AngType3
        {
            get { return ResourceManager.GetString("ID_Units_cbi_AngType3", resourceCulture); }
        }

        public static string ID_Units_cbi_AngType4
        {
            get { return ResourceManager.GetString("ID_Units_cbi_AngType4", resourceCulture); }
        }

        public static string ID_Units_cbi_AngType5
        {
            get { return ResourceManager.GetString("ID_Units_cbi_AngType5", resourceCulture); }
        }

        public static string ID_Units_cbi_LenType1
        {
            get { return ResourceManager.GetString("ID_Units_cbi_LenType1", resourceCulture); }
        }

        public static string ID_Units_cbi_LenType2
        {
            get { return ResourceManager.GetString("ID_Units_cbi_LenType2", resourceCulture); }
        }

        public static string ID_Units_cbi_LenType3
        {
            get { return ResourceManager.GetString("ID_Units_cbi_LenType3", resourceCulture); }
        }

        public static string ID_Units_cbi_LenType4
        {
            get { return ResourceManager.GetString("ID_Units_cbi_LenType4", resourceCulture); }
        }

        public static string ID_Units_cbi_LenType5
        {
            get { return ResourceManager.GetString("ID_Units_cbi_LenType5", resourceCulture); }
        }

        public static string ID_Units_gb_Angle
        {
            get { return ResourceManager.GetString("ID_Units_gb_Angle", resourceCulture); }
        }

        public static string ID_Units_gb_Length
        {
            get { return ResourceManager.GetString("ID_Units_gb_Length", resourceCulture); }
        }

        public static string ID_Units_gb_Sample
        {
            get { return ResourceManager.GetString("ID_Units_gb_Sample", resourceCulture); }
        }

        public static string ID_Units_gb_Scale
        {
            get { return ResourceManager.GetString("ID_Units_gb_Scale", resourceCulture); }
        }

        public static string ID_Units_lb_AngPrecision
        {
            get { return ResourceManager.GetString("ID_Units_lb_AngPrecision", resourceCulture); }
        }

        public static string ID_Units_lb_AngType
        {
            get { return ResourceManager.GetString("ID_Units_lb_AngType", resourceCulture); }
        }

        public static string ID_Units_lb_LenPrecision
        {
            get { return ResourceManager.GetString("ID_Units_lb_LenPrecision", resourceCulture); }
        }

        public static string ID_Units_lb_LenType
        {
            get { return ResourceManager.GetString("ID_Units_lb_LenType", resourceCulture); }
        }

        public static string ID_Units_lb_Scale
        {
            get { return ResourceManager.GetString("ID_Units_lb_Scale", resourceCulture); }
        }

        public static string ID_Units_tb_Angle
        {
            get { return ResourceManager.GetString("ID_Units_tb_Angle", resourceCulture); }
        }

        public static string ID_Units_tb_Length
        {
            get { return ResourceManager.GetString("ID_Units_tb_Length", resourceCulture); }
        }

        public static string ID_Units_Title
        {
            get { return ResourceManager.GetString("ID_Units_Title", resourceCulture); }
        }

        /// <summary>
        /// These are the nine ID_UnitsDirection_ getters. ID_Units_ and ID_UnitsDirection_ share
        /// leading text, but the lookup compares the whole key, so neither group's entries can
        /// stand in for the other's.
        /// </summary>
        public static string ID_UnitsDirection_East
        {
            get { return ResourceManager.GetString("ID_UnitsDirection_East", resourceCulture); }
        }

        public static string ID_UnitsDirection_gb_Angle
        {
            get { return ResourceManager.GetString("ID_UnitsDirection_gb_Angle", resourceCulture); }
        }

        public static string ID_UnitsDirection_lb_Angle
        {
            get { return ResourceManager.GetString("ID_UnitsDirection_lb_Angle", resourceCulture); }
        }

        public static string ID_UnitsDirection_North
        {
            get { return ResourceManager.GetString("ID_UnitsDirection_North", resourceCulture); }
        }

        public static string ID_UnitsDirection_rb_custom
        {
            get { return ResourceManager.GetString("ID_UnitsDirection_rb_custom", resourceCulture); }
        }

        public static string ID_UnitsDirection_rb_predefined
        {
            get { return ResourceManager.GetString("ID_UnitsDirection_rb_predefined", resourceCulture); }
        }

        public static string ID_UnitsDirection_South
        {
            get { return ResourceManager.GetString("ID_UnitsDirection_South", resourceCulture); }
        }

        public static string ID_UnitsDirection_Title
        {
            get { return ResourceManager.GetString("ID_UnitsDirection_Title", resourceCulture); }
        }

        public static string ID_UnitsDirection_West
        {
            get { return ResourceManager.GetString("ID_UnitsDirection_West", resourceCulture); }
        }

        /// <summary>
        /// Like every property here, the eleven ID_VbaMan_ properties have a getter only. Their
        /// text can change only through the resource data or through resourceCulture.
        /// </summary>
        public static string ID_VbaMan_ButtonEditor
        {
            get { return ResourceManager.GetString("ID_VbaMan_ButtonEditor", resourceCulture); }
        }

        public static string ID_VbaMan_ButtonMacros
        {
            get { return ResourceManager.GetString("ID_VbaMan_ButtonMacros", resourceCulture); }
        }

        public static string ID_VbaMan_Global
        {
            get { return ResourceManager.GetString("ID_VbaMan_Global", resourceCulture); }
        }

        public static string ID_VbaMan_HeaderName
        {
            get { return ResourceManager.GetString("ID_VbaMan_HeaderName", resourceCulture); }
        }

        public static string ID_VbaMan_HeaderPosition
        {
            get { return ResourceManager.GetString("ID_VbaMan_HeaderPosition", resourceCulture); }
        }

        public static string ID_VbaMan_lb_Prj
        {
            get { return ResourceManager.GetString("ID_VbaMan_lb_Prj", resourceCulture); }
        }

        /// <summary>
        /// The text is returned exactly as stored, and the getter neither checks nor reshapes it.
        /// Whatever format the consumer of ID_VbaMan_LoadDlg_Filter or ID_VbaMan_SaveDlg_Filter
        /// needs must already be in the resource entry for the culture in use and each fallback.
        /// </summary>
        public static string ID_VbaMan_LoadDlg_Filter
        {
            get { return ResourceManager.GetString("ID_VbaMan_LoadDlg_Filter", resourceCulture); }
        }

        public static string ID_VbaMan_LoadDlg_Title
        {
            get { return ResourceManager.GetString("ID_VbaMan_LoadDlg_Title", resourceCulture); }
        }

        public static string ID_VbaMan_SaveDlg_Filter
        {
            get { return ResourceManager.GetString("ID_VbaMan_SaveDlg_Filter", resourceCulture); }
        }

        public static string ID_VbaMan_SaveDlg_Title
        {
            get { return ResourceManager.GetString("ID_VbaMan_SaveDlg_Title", resourceCulture); }
        }

        public static string ID_VbaMan_Title
        {
            get { return ResourceManager.GetString("ID_VbaMan_Title", resourceCulture); }
        }

        /// <summary>
        /// For these ten ID_VbaRun_ getters, passing a culture to GetString does not change the
        /// thread's culture or any shared state. It only selects which resource set this one read
        /// uses.
        /// </summary>
        public static string ID_VbaRun_ButtonCreate
        {
            get { return ResourceManager.GetString("ID_VbaRun_ButtonCreate", resourceCulture); }
        }

        public static string ID_VbaRun_ButtonEdit
        {
            get { return ResourceManager.GetString("ID_VbaRun_ButtonEdit", resourceCulture); }
        }

        public static string ID_VbaRun_ButtonManager
        {
            get { return ResourceManager.GetString("ID_VbaRun_ButtonManager", resourceCulture); }
        }

        public static string ID_VbaRun_ButtonRun
        {
            get { return ResourceManager.GetString("ID_VbaRun_ButtonRun", resourceCulture); }
        }

        public static string ID_VbaRun_ButtonStepInto
        {
            get { return ResourceManager.GetString("ID_VbaRun_ButtonStepInto", resourceCulture); }
        }

        public static string ID_VbaRun_cbi_cbb_projects
        {
            get { return ResourceManager.GetString("ID_VbaRun_cbi_cbb_projects", resourceCulture); }
        }

        public static string ID_VbaRun_exp_Desc
        {
            get { return ResourceManager.GetString("ID_VbaRun_exp_Desc", resourceCulture); }
        }

        public static string ID_VbaRun_lb_MacrosIn
        {
            get { return ResourceManager.GetString("ID_VbaRun_lb_MacrosIn", resourceCulture); }
        }

        public static string ID_VbaRun_SearchOrNew
        {
            get { return ResourceManager.GetString("ID_VbaRun_SearchOrNew", resourceCulture); }
        }

        public static string ID_VbaRun_Title
        {
            get { return ResourceManager.GetString("ID_VbaRun_Title", resourceCulture); }
        }

        public static string ID_View_EditBondary
        {
            get { return ResourceManager.GetString("ID_View_EditBondary", resourceCulture); }
        }

        public static string ID_View_tb_CurView
        {
            get { return ResourceManager.GetString("ID_View_tb_CurView", resourceCulture); }
        }

        public static string ID_View_Title
        {
            get { return ResourceManager.GetString("ID_View_Title", resourceCulture); }
        }

        /// <summary>
        /// The fourteen ID_ViewReport_ getters are declared in text order: report1, then report10,
        /// report11 and report12, then report2 to report9. Reading them in numeric order means
        /// following the suffix, not declaration position; for example, report3 is the sixth
        /// ViewReport getter declared.
        /// </summary>
        public static string ID_ViewReport_rtb_report1
        {
            get { return ResourceManager.GetString("ID_ViewReport_rtb_report1", resourceCulture); }
        }

        public static string ID_ViewReport_rtb_report10
        {
            get { return ResourceManager.GetString("ID_ViewReport_rtb_report10", resourceCulture); }
        }

        public static string ID_ViewReport_rtb_report11
        {
            get { return ResourceManager.GetString("ID_ViewReport_rtb_report11", resourceCulture); }
        }

        public static string ID_ViewReport_rtb_report12
        {
            get { return ResourceManager.GetString("ID_ViewReport_rtb_report12", resourceCulture); }
        }

        public static string ID_ViewReport_rtb_report2
        {
            get { return ResourceManager.GetString("ID_ViewReport_rtb_report2", resourceCulture); }
        }

        public static string ID_ViewReport_rtb_report3
        {
            get { return ResourceManager.GetString("ID_ViewReport_rtb_report3", resourceCulture); }
        }

        public static string ID_ViewReport_rtb_report4
        {
            get { return ResourceManager.GetString("ID_ViewReport_rtb_report4", resourceCulture); }
        }

        public static string ID_ViewReport_rtb_report5
        {
            get { return ResourceManager.GetString("ID_ViewReport_rtb_report5", resourceCulture); }
        }

        public static string ID_ViewReport_rtb_report6
        {
            get { return ResourceManager.GetString("ID_ViewReport_rtb_report6", resourceCulture); }
        }

        public static string ID_ViewReport_rtb_report7
        {
            get { return ResourceManager.GetString("ID_ViewReport_rtb_report7", resourceCulture); }
        }

        public static string ID_ViewReport_rtb_report8
        {
            get { return ResourceManager.GetString("ID_ViewReport_rtb_report8", resourceCulture); }
        }

        public static string ID_ViewReport_rtb_report9
        {
            get { return ResourceManager.GetString("ID_ViewReport_rtb_report9", resourceCulture); }
        }

        public static string ID_ViewReport_tb_CurDWG
        {
            get { return ResourceManager.GetString("ID_ViewReport_tb_CurDWG", resourceCulture); }
        }

        public static string ID_ViewReport_Title
        {
            get { return ResourceManager.GetString("ID_ViewReport_Title", resourceCulture); }
        }

        /// <summary>
        /// The six ID_VisualEffect_ getters keep the same pattern: one literal key and one
        /// GetString call with resourceCulture. The getter supplies no fallback text of its own
        /// when the lookup returns null.
        /// </summary>
        public static string ID_VisualEffect_cb_indicate
        {
            get { return ResourceManager.GetString("ID_VisualEffect_cb_indicate", resourceCulture); }
        }

        public static string ID_VisualEffect_gb_Effect
        {
            get { return ResourceManager.GetString("ID_VisualEffect_gb_Effect", resourceCulture); }
        }

        public static string ID_VisualEffect_lb_Opacity
        {
            get { return ResourceManager.GetString("ID_VisualEffect_lb_Opacity", resourceCulture); }
        }

        public static string ID_VisualEffect_lb_WndSel
        {
            get { return ResourceManager.GetString("ID_VisualEffect_lb_WndSel", resourceCulture); }
        }

        public static string ID_VisualEffect_lb_XSel
        {
            get { return ResourceManager.GetString("ID_VisualEffect_lb_XSel", resourceCulture); }
        }

        /// <summary>
        /// A key added here needs a matching entry in the resource data, at least for the neutral
        /// culture. Otherwise any culture without its own entry reads null.
        /// </summary>
        public static string ID_VisualEffect_Title
        {
            get { return ResourceManager.GetString("ID_VisualEffect_Title", resourceCulture); }
        }
    }
}
