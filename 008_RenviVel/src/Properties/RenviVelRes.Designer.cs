namespace RenviVel.Properties
{
    /// <summary>
    /// Strongly typed access to the localized strings of the dialog boxes.
    /// </summary>
    [System.Diagnostics.DebuggerNonUserCode]
    [System.CodeDom.Compiler.GeneratedCode("System.Resources.Tools.StronglyTypedResourceBuilder", "4.0.0.0")]
    public partial class RenviVelRes
    {
        private static System.Resources.ResourceManager resourceMan;

        private static System.Globalization.CultureInfo resourceCulture;

        internal RenviVelRes()
        {
        }

        /// <summary>
        /// The cached resource manager used by this class.
        /// </summary>
        [System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Advanced)]
        public static System.Resources.ResourceManager ResourceManager
        {
            get
            {
                if (object.ReferenceEquals(resourceMan, null))
                {
                    System.Resources.ResourceManager manager = new System.Resources.ResourceManager("RenviVel.Properties.RenviVelRes", typeof(RenviVelRes).Assembly);
                    resourceMan = manager;
                }
                return resourceMan;
            }
        }

        /// <summary>
        /// Overrides the current thread's UI culture for all lookups through this class.
        /// </summary>
        [System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Advanced)]
        public static System.Globalization.CultureInfo Culture
        {
            get { return resourceCulture; }
            set { resourceCulture = value; }
        }

        public static string ID_About_ButtonLicense
        {
            get { return ResourceManager.GetString("ID_About_ButtonLicense", resourceCulture); }
        }

        public static string ID_About_lb_eula
        {
            get { return ResourceManager.GetString("ID_About_lb_eula", resourceCulture); }
        }

        public static string ID_About_lb_website
        {
            get { return ResourceManager.GetString("ID_About_lb_website", resourceCulture); }
        }

        public static string ID_About_Paragraph
        {
            get { return ResourceManager.GetString("ID_About_Paragraph", resourceCulture); }
        }

        public static string ID_About_Paragraph1
        {
            get { return ResourceManager.GetString("ID_About_Paragraph1", resourceCulture); }
        }

        public static string ID_About_PublishVersion
        {
            get { return ResourceManager.GetString("ID_About_PublishVersion", resourceCulture); }
        }

        public static string ID_About_Title
        {
            get { return ResourceManager.GetString("ID_About_Title", resourceCulture); }
        }

        public static string ID_About_version_function
        {
            get { return ResourceManager.GetString("ID_About_version_function", resourceCulture); }
        }

        public static string ID_About_version_year
        {
            get { return ResourceManager.GetString("ID_About_version_year", resourceCulture); }
        }

        public static string ID_About_VersionNumberLabel
        {
            get { return ResourceManager.GetString("ID_About_VersionNumberLabel", resourceCulture); }
        }

        public static string ID_Activate_ButtonClose
        {
            get { return ResourceManager.GetString("ID_Activate_ButtonClose", resourceCulture); }
        }

        public static string ID_APP_MSG1
        {
            get { return ResourceManager.GetString("ID_APP_MSG1", resourceCulture); }
        }

        public static string ID_APP_MSG2
        {
            get { return ResourceManager.GetString("ID_APP_MSG2", resourceCulture); }
        }

        public static string ID_APP_MSG3
        {
            get { return ResourceManager.GetString("ID_APP_MSG3", resourceCulture); }
        }

        public static string ID_APP_MSG4
        {
            get { return ResourceManager.GetString("ID_APP_MSG4", resourceCulture); }
        }

        public static string ID_APP_MSG5
        {
            get { return ResourceManager.GetString("ID_APP_MSG5", resourceCulture); }
        }

        public static string ID_Appload_cb_saveupdate
        {
            get { return ResourceManager.GetString("ID_Appload_cb_saveupdate", resourceCulture); }
        }

        public static string ID_Appload_Filter
        {
            get { return ResourceManager.GetString("ID_Appload_Filter", resourceCulture); }
        }

        public static string ID_Appload_HeaderAutoLoad
        {
            get { return ResourceManager.GetString("ID_Appload_HeaderAutoLoad", resourceCulture); }
        }

        public static string ID_Appload_HeaderFileName
        {
            get { return ResourceManager.GetString("ID_Appload_HeaderFileName", resourceCulture); }
        }

        public static string ID_Appload_HeaderPath
        {
            get { return ResourceManager.GetString("ID_Appload_HeaderPath", resourceCulture); }
        }

        public static string ID_Appload_tb_AppFiles
        {
            get { return ResourceManager.GetString("ID_Appload_tb_AppFiles", resourceCulture); }
        }

        public static string ID_Appload_Title
        {
            get { return ResourceManager.GetString("ID_Appload_Title", resourceCulture); }
        }

        public static string ID_Array_cb_basepoint
        {
            get { return ResourceManager.GetString("ID_Array_cb_basepoint", resourceCulture); }
        }

        public static string ID_Array_cbitem_1
        {
            get { return ResourceManager.GetString("ID_Array_cbitem_1", resourceCulture); }
        }

        public static string ID_Array_cbitem_2
        {
            get { return ResourceManager.GetString("ID_Array_cbitem_2", resourceCulture); }
        }

        public static string ID_Array_cbitem_3
        {
            get { return ResourceManager.GetString("ID_Array_cbitem_3", resourceCulture); }
        }

        public static string ID_Array_cbNeedRotate
        {
            get { return ResourceManager.GetString("ID_Array_cbNeedRotate", resourceCulture); }
        }

        public static string ID_Array_gb_ArrSts
        {
            get { return ResourceManager.GetString("ID_Array_gb_ArrSts", resourceCulture); }
        }

        public static string ID_Array_gb_ArrType
        {
            get { return ResourceManager.GetString("ID_Array_gb_ArrType", resourceCulture); }
        }

        public static string ID_Array_lb_AngleBetweenItems
        {
            get { return ResourceManager.GetString("ID_Array_lb_AngleBetweenItems", resourceCulture); }
        }

        public static string ID_Array_lb_AngleToFill
        {
            get { return ResourceManager.GetString("ID_Array_lb_AngleToFill", resourceCulture); }
        }

        public static string ID_Array_lb_ArrAng
        {
            get { return ResourceManager.GetString("ID_Array_lb_ArrAng", resourceCulture); }
        }

        public static string ID_Array_lb_CenterPt
        {
            get { return ResourceManager.GetString("ID_Array_lb_CenterPt", resourceCulture); }
        }

        public static string ID_Array_lb_Cofs
        {
            get { return ResourceManager.GetString("ID_Array_lb_Cofs", resourceCulture); }
        }

        public static string ID_Array_lb_Columns
        {
            get { return ResourceManager.GetString("ID_Array_lb_Columns", resourceCulture); }
        }

        public static string ID_Array_lb_Numbers
        {
            get { return ResourceManager.GetString("ID_Array_lb_Numbers", resourceCulture); }
        }

        public static string ID_Array_lb_ROfs
        {
            get { return ResourceManager.GetString("ID_Array_lb_ROfs", resourceCulture); }
        }

        public static string ID_Array_lb_Rows
        {
            get { return ResourceManager.GetString("ID_Array_lb_Rows", resourceCulture); }
        }

        public static string ID_Array_lb_SelObj
        {
            get { return ResourceManager.GetString("ID_Array_lb_SelObj", resourceCulture); }
        }

        public static string ID_Array_lb_X
        {
            get { return ResourceManager.GetString("ID_Array_lb_X", resourceCulture); }
        }

        public static string ID_Array_lb_Y
        {
            get { return ResourceManager.GetString("ID_Array_lb_Y", resourceCulture); }
        }

        public static string ID_Array_rb_polar
        {
            get { return ResourceManager.GetString("ID_Array_rb_polar", resourceCulture); }
        }

        public static string ID_Array_rb_rec
        {
            get { return ResourceManager.GetString("ID_Array_rb_rec", resourceCulture); }
        }

        public static string ID_Array_tb_BasePt
        {
            get { return ResourceManager.GetString("ID_Array_tb_BasePt", resourceCulture); }
        }

        public static string ID_Array_tb_Info
        {
            get { return ResourceManager.GetString("ID_Array_tb_Info", resourceCulture); }
        }

        public static string ID_Array_tb_X
        {
            get { return ResourceManager.GetString("ID_Array_tb_X", resourceCulture); }
        }

        public static string ID_Array_tb_Y
        {
            get { return ResourceManager.GetString("ID_Array_tb_Y", resourceCulture); }
        }

        public static string ID_Array_tblkNotifyTooMuch
        {
            get { return ResourceManager.GetString("ID_Array_tblkNotifyTooMuch", resourceCulture); }
        }

        public static string ID_Array_Title
        {
            get { return ResourceManager.GetString("ID_Array_Title", resourceCulture); }
        }

        public static string ID_AttDef_ButtonDefine
        {
            get { return ResourceManager.GetString("ID_AttDef_ButtonDefine", resourceCulture); }
        }

        public static string ID_AttDef_ButtonDefineExit
        {
            get { return ResourceManager.GetString("ID_AttDef_ButtonDefineExit", resourceCulture); }
        }

        public static string ID_AttDef_ButtonSelect1
        {
            get { return ResourceManager.GetString("ID_AttDef_ButtonSelect1", resourceCulture); }
        }

        public static string ID_AttDef_ButtonSelect2
        {
            get { return ResourceManager.GetString("ID_AttDef_ButtonSelect2", resourceCulture); }
        }

        public static string ID_AttDef_ButtonSelect3
        {
            get { return ResourceManager.GetString("ID_AttDef_ButtonSelect3", resourceCulture); }
        }

        public static string ID_AttDef_ButtonSelect4
        {
            get { return ResourceManager.GetString("ID_AttDef_ButtonSelect4", resourceCulture); }
        }

        public static string ID_AttDef_cb_define
        {
            get { return ResourceManager.GetString("ID_AttDef_cb_define", resourceCulture); }
        }

        public static string ID_AttDef_cb_fixed
        {
            get { return ResourceManager.GetString("ID_AttDef_cb_fixed", resourceCulture); }
        }

        public static string ID_AttDef_cb_hidden
        {
            get { return ResourceManager.GetString("ID_AttDef_cb_hidden", resourceCulture); }
        }

        public static string ID_AttDef_cb_lock
        {
            get { return ResourceManager.GetString("ID_AttDef_cb_lock", resourceCulture); }
        }

        public static string ID_AttDef_cb_mtext
        {
            get { return ResourceManager.GetString("ID_AttDef_cb_mtext", resourceCulture); }
        }

        public static string ID_AttDef_cb_validate
        {
            get { return ResourceManager.GetString("ID_AttDef_cb_validate", resourceCulture); }
        }

        public static string ID_AttDef_gb_coord
        {
            get { return ResourceManager.GetString("ID_AttDef_gb_coord", resourceCulture); }
        }

        public static string ID_AttDef_gb_flag
        {
            get { return ResourceManager.GetString("ID_AttDef_gb_flag", resourceCulture); }
        }

        public static string ID_AttDef_gb_text
        {
            get { return ResourceManager.GetString("ID_AttDef_gb_text", resourceCulture); }
        }

        public static string ID_AttDef_lb_default
        {
            get { return ResourceManager.GetString("ID_AttDef_lb_default", resourceCulture); }
        }

        public static string ID_AttDef_lb_height
        {
            get { return ResourceManager.GetString("ID_AttDef_lb_height", resourceCulture); }
        }

        public static string ID_AttDef_lb_justify
        {
            get { return ResourceManager.GetString("ID_AttDef_lb_justify", resourceCulture); }
        }

        public static string ID_AttDef_lb_prompt
        {
            get { return ResourceManager.GetString("ID_AttDef_lb_prompt", resourceCulture); }
        }

        public static string ID_AttDef_lb_rotate
        {
            get { return ResourceManager.GetString("ID_AttDef_lb_rotate", resourceCulture); }
        }

        public static string ID_AttDef_lb_style
        {
            get { return ResourceManager.GetString("ID_AttDef_lb_style", resourceCulture); }
        }

        public static string ID_AttDef_lb_tag
        {
            get { return ResourceManager.GetString("ID_AttDef_lb_tag", resourceCulture); }
        }

        public static string ID_AttDef_lb_width
        {
            get { return ResourceManager.GetString("ID_AttDef_lb_width", resourceCulture); }
        }

        public static string ID_AttDef_Title
        {
            get { return ResourceManager.GetString("ID_AttDef_Title", resourceCulture); }
        }

        public static string ID_Block_gb_basepoint
        {
            get { return ResourceManager.GetString("ID_Block_gb_basepoint", resourceCulture); }
        }

        public static string ID_Block_gb_objects
        {
            get { return ResourceManager.GetString("ID_Block_gb_objects", resourceCulture); }
        }

        public static string ID_Block_lb_name
        {
            get { return ResourceManager.GetString("ID_Block_lb_name", resourceCulture); }
        }

        public static string ID_Block_lb_pick
        {
            get { return ResourceManager.GetString("ID_Block_lb_pick", resourceCulture); }
        }

        public static string ID_Block_lb_select
        {
            get { return ResourceManager.GetString("ID_Block_lb_select", resourceCulture); }
        }

        public static string ID_Block_rb_convert
        {
            get { return ResourceManager.GetString("ID_Block_rb_convert", resourceCulture); }
        }

        public static string ID_Block_rb_retain
        {
            get { return ResourceManager.GetString("ID_Block_rb_retain", resourceCulture); }
        }

        public static string ID_Block_tb_count
        {
            get { return ResourceManager.GetString("ID_Block_tb_count", resourceCulture); }
        }

        public static string ID_Block_Title
        {
            get { return ResourceManager.GetString("ID_Block_Title", resourceCulture); }
        }

        public static string ID_Boundary_ButtonArea
        {
            get { return ResourceManager.GetString("ID_Boundary_ButtonArea", resourceCulture); }
        }

        public static string ID_Boundary_ButtonBoundarySet
        {
            get { return ResourceManager.GetString("ID_Boundary_ButtonBoundarySet", resourceCulture); }
        }

        public static string ID_Boundary_ButtonEntities
        {
            get { return ResourceManager.GetString("ID_Boundary_ButtonEntities", resourceCulture); }
        }

        public static string ID_Boundary_cb_retain
        {
            get { return ResourceManager.GetString("ID_Boundary_cb_retain", resourceCulture); }
        }

        public static string ID_Boundary_cbi_Ployline
        {
            get { return ResourceManager.GetString("ID_Boundary_cbi_Ployline", resourceCulture); }
        }

        public static string ID_Boundary_cbi_Region
        {
            get { return ResourceManager.GetString("ID_Boundary_cbi_Region", resourceCulture); }
        }

        public static string ID_Boundary_gb_Bopts
        {
            get { return ResourceManager.GetString("ID_Boundary_gb_Bopts", resourceCulture); }
        }

        public static string ID_Boundary_gb_BSToSrh
        {
            get { return ResourceManager.GetString("ID_Boundary_gb_BSToSrh", resourceCulture); }
        }

        public static string ID_Boundary_gb_IDOpts
        {
            get { return ResourceManager.GetString("ID_Boundary_gb_IDOpts", resourceCulture); }
        }

        public static string ID_Boundary_lb_BType
        {
            get { return ResourceManager.GetString("ID_Boundary_lb_BType", resourceCulture); }
        }

        public static string ID_Boundary_rb_all
        {
            get { return ResourceManager.GetString("ID_Boundary_rb_all", resourceCulture); }
        }

        public static string ID_Boundary_rb_current
        {
            get { return ResourceManager.GetString("ID_Boundary_rb_current", resourceCulture); }
        }

        public static string ID_Boundary_rb_ignore
        {
            get { return ResourceManager.GetString("ID_Boundary_rb_ignore", resourceCulture); }
        }

        public static string ID_Boundary_rb_nested
        {
            get { return ResourceManager.GetString("ID_Boundary_rb_nested", resourceCulture); }
        }

        public static string ID_Boundary_rb_outer
        {
            get { return ResourceManager.GetString("ID_Boundary_rb_outer", resourceCulture); }
        }

        public static string ID_Boundary_Title
        {
            get { return ResourceManager.GetString("ID_Boundary_Title", resourceCulture); }
        }

        public static string ID_ButtonAdd
        {
            get { return ResourceManager.GetString("ID_ButtonAdd", resourceCulture); }
        }

        public static string ID_ButtonApply
        {
            get { return ResourceManager.GetString("ID_ButtonApply", resourceCulture); }
        }

        public static string ID_ButtonBrowse
        {
            get { return ResourceManager.GetString("ID_ButtonBrowse", resourceCulture); }
        }

        public static string ID_ButtonCancel
        {
            get { return ResourceManager.GetString("ID_ButtonCancel", resourceCulture); }
        }

        public static string ID_ButtonClearAll
        {
            get { return ResourceManager.GetString("ID_ButtonClearAll", resourceCulture); }
        }

        public static string ID_ButtonClose
        {
            get { return ResourceManager.GetString("ID_ButtonClose", resourceCulture); }
        }

        public static string ID_ButtonContinue
        {
            get { return ResourceManager.GetString("ID_ButtonContinue", resourceCulture); }
        }

        public static string ID_ButtonCurrent
        {
            get { return ResourceManager.GetString("ID_ButtonCurrent", resourceCulture); }
        }

        public static string ID_ButtonDelete
        {
            get { return ResourceManager.GetString("ID_ButtonDelete", resourceCulture); }
        }

        public static string ID_ButtonExport
        {
            get { return ResourceManager.GetString("ID_ButtonExport", resourceCulture); }
        }

        public static string ID_ButtonHelp
        {
            get { return ResourceManager.GetString("ID_ButtonHelp", resourceCulture); }
        }

        public static string ID_ButtonImport
        {
            get { return ResourceManager.GetString("ID_ButtonImport", resourceCulture); }
        }

        public static string ID_ButtonLoad
        {
            get { return ResourceManager.GetString("ID_ButtonLoad", resourceCulture); }
        }

        public static string ID_ButtonLoad2
        {
            get { return ResourceManager.GetString("ID_ButtonLoad2", resourceCulture); }
        }

        public static string ID_ButtonModify
        {
            get { return ResourceManager.GetString("ID_ButtonModify", resourceCulture); }
        }

        public static string ID_ButtonNew
        {
            get { return ResourceManager.GetString("ID_ButtonNew", resourceCulture); }
        }

        public static string ID_ButtonNew2
        {
            get { return ResourceManager.GetString("ID_ButtonNew2", resourceCulture); }
        }

        public static string ID_ButtonOK
        {
            get { return ResourceManager.GetString("ID_ButtonOK", resourceCulture); }
        }

        public static string ID_ButtonPreview
        {
            get { return ResourceManager.GetString("ID_ButtonPreview", resourceCulture); }
        }

        public static string ID_ButtonRemove
        {
            get { return ResourceManager.GetString("ID_ButtonRemove", resourceCulture); }
        }

        public static string ID_ButtonRename
        {
            get { return ResourceManager.GetString("ID_ButtonRename", resourceCulture); }
        }

        public static string ID_ButtonRename2
        {
            get { return ResourceManager.GetString("ID_ButtonRename2", resourceCulture); }
        }

        public static string ID_ButtonSave
        {
            get { return ResourceManager.GetString("ID_ButtonSave", resourceCulture); }
        }

        public static string ID_ButtonSave2
        {
            get { return ResourceManager.GetString("ID_ButtonSave2", resourceCulture); }
        }

        public static string ID_ButtonSaveAs
        {
            get { return ResourceManager.GetString("ID_ButtonSaveAs", resourceCulture); }
        }

        public static string ID_ButtonSelect
        {
            get { return ResourceManager.GetString("ID_ButtonSelect", resourceCulture); }
        }

        public static string ID_ButtonSelectAll
        {
            get { return ResourceManager.GetString("ID_ButtonSelectAll", resourceCulture); }
        }

        public static string ID_ButtonUnload
        {
            get { return ResourceManager.GetString("ID_ButtonUnload", resourceCulture); }
        }

        public static string ID_cbi_Scale1
        {
            get { return ResourceManager.GetString("ID_cbi_Scale1", resourceCulture); }
        }

        public static string ID_cbi_Scale10
        {
            get { return ResourceManager.GetString("ID_cbi_Scale10", resourceCulture); }
        }

        public static string ID_cbi_Scale11
        {
            get { return ResourceManager.GetString("ID_cbi_Scale11", resourceCulture); }
        }

        public static string ID_cbi_Scale12
        {
            get { return ResourceManager.GetString("ID_cbi_Scale12", resourceCulture); }
        }

        public static string ID_cbi_Scale13
        {
            get { return ResourceManager.GetString("ID_cbi_Scale13", resourceCulture); }
        }

        public static string ID_cbi_Scale14
        {
            get { return ResourceManager.GetString("ID_cbi_Scale14", resourceCulture); }
        }

        public static string ID_cbi_Scale15
        {
            get { return ResourceManager.GetString("ID_cbi_Scale15", resourceCulture); }
        }

        public static string ID_cbi_Scale16
        {
            get { return ResourceManager.GetString("ID_cbi_Scale16", resourceCulture); }
        }

        public static string ID_cbi_Scale17
        {
            get { return ResourceManager.GetString("ID_cbi_Scale17", resourceCulture); }
        }

        public static string ID_cbi_Scale18
        {
            get { return ResourceManager.GetString("ID_cbi_Scale18", resourceCulture); }
        }

        public static string ID_cbi_Scale19
        {
            get { return ResourceManager.GetString("ID_cbi_Scale19", resourceCulture); }
        }

        public static string ID_cbi_Scale2
        {
            get { return ResourceManager.GetString("ID_cbi_Scale2", resourceCulture); }
        }

        public static string ID_cbi_Scale20
        {
            get { return ResourceManager.GetString("ID_cbi_Scale20", resourceCulture); }
        }

        public static string ID_cbi_Scale3
        {
            get { return ResourceManager.GetString("ID_cbi_Scale3", resourceCulture); }
        }

        public static string ID_cbi_Scale4
        {
            get { return ResourceManager.GetString("ID_cbi_Scale4", resourceCulture); }
        }

        public static string ID_cbi_Scale5
        {
            get { return ResourceManager.GetString("ID_cbi_Scale5", resourceCulture); }
        }

        public static string ID_cbi_Scale6
        {
            get { return ResourceManager.GetString("ID_cbi_Scale6", resourceCulture); }
        }

        public static string ID_cbi_Scale7
        {
            get { return ResourceManager.GetString("ID_cbi_Scale7", resourceCulture); }
        }

        public static string ID_cbi_Scale8
        {
            get { return ResourceManager.GetString("ID_cbi_Scale8", resourceCulture); }
        }

        public static string ID_cbi_Scale9
        {
            get { return ResourceManager.GetString("ID_cbi_Scale9", resourceCulture); }
        }

        public static string ID_CellStyles_gb_preview
        {
            get { return ResourceManager.GetString("ID_CellStyles_gb_preview", resourceCulture); }
        }

        public static string ID_CellStyles_Title
        {
            get { return ResourceManager.GetString("ID_CellStyles_Title", resourceCulture); }
        }

        public static string ID_CompareDimStyle_lb_Cmp
        {
            get { return ResourceManager.GetString("ID_CompareDimStyle_lb_Cmp", resourceCulture); }
        }

        public static string ID_CompareDimStyle_lb_With
        {
            get { return ResourceManager.GetString("ID_CompareDimStyle_lb_With", resourceCulture); }
        }

        public static string ID_CompareDimStyle_Title
        {
            get { return ResourceManager.GetString("ID_CompareDimStyle_Title", resourceCulture); }
        }

        public static string ID_DimInspect_ButtonRemove
        {
            get { return ResourceManager.GetString("ID_DimInspect_ButtonRemove", resourceCulture); }
        }

        public static string ID_DimInspect_cbInsRate
        {
            get { return ResourceManager.GetString("ID_DimInspect_cbInsRate", resourceCulture); }
        }

        public static string ID_DimInspect_cbLabel
        {
            get { return ResourceManager.GetString("ID_DimInspect_cbLabel", resourceCulture); }
        }

        public static string ID_DimInspect_gb_Annotation
        {
            get { return ResourceManager.GetString("ID_DimInspect_gb_Annotation", resourceCulture); }
        }

        public static string ID_DimInspect_gb_Shape
        {
            get { return ResourceManager.GetString("ID_DimInspect_gb_Shape", resourceCulture); }
        }

        public static string ID_DimInspect_lb_Sel
        {
            get { return ResourceManager.GetString("ID_DimInspect_lb_Sel", resourceCulture); }
        }

        public static string ID_DimInspect_rb_angular
        {
            get { return ResourceManager.GetString("ID_DimInspect_rb_angular", resourceCulture); }
        }

        public static string ID_DimInspect_rb_none
        {
            get { return ResourceManager.GetString("ID_DimInspect_rb_none", resourceCulture); }
        }

        public static string ID_DimInspect_rb_round
        {
            get { return ResourceManager.GetString("ID_DimInspect_rb_round", resourceCulture); }
        }

        public static string ID_DimInspect_Title
        {
            get { return ResourceManager.GetString("ID_DimInspect_Title", resourceCulture); }
        }

        public static string ID_DimStyle_ButtonCmp
        {
            get { return ResourceManager.GetString("ID_DimStyle_ButtonCmp", resourceCulture); }
        }

        public static string ID_DimStyle_ButtonOverride
        {
            get { return ResourceManager.GetString("ID_DimStyle_ButtonOverride", resourceCulture); }
        }

        public static string ID_DimStyle_ButtonSetCur
        {
            get { return ResourceManager.GetString("ID_DimStyle_ButtonSetCur", resourceCulture); }
        }

        public static string ID_DimStyle_cb_NoInXref
        {
            get { return ResourceManager.GetString("ID_DimStyle_cb_NoInXref", resourceCulture); }
        }

        public static string ID_DimStyle_cbi_All
        {
            get { return ResourceManager.GetString("ID_DimStyle_cbi_All", resourceCulture); }
        }

        public static string ID_DimStyle_cbi_InUse
        {
            get { return ResourceManager.GetString("ID_DimStyle_cbi_InUse", resourceCulture); }
        }

        public static string ID_DimStyle_gb_Desc
        {
            get { return ResourceManager.GetString("ID_DimStyle_gb_Desc", resourceCulture); }
        }

        public static string ID_DimStyle_lb_List
        {
            get { return ResourceManager.GetString("ID_DimStyle_lb_List", resourceCulture); }
        }

        public static string ID_DimStyle_lb_Preview
        {
            get { return ResourceManager.GetString("ID_DimStyle_lb_Preview", resourceCulture); }
        }

        public static string ID_DimStyle_lb_Style
        {
            get { return ResourceManager.GetString("ID_DimStyle_lb_Style", resourceCulture); }
        }

        public static string ID_DimStyle_mi_current
        {
            get { return ResourceManager.GetString("ID_DimStyle_mi_current", resourceCulture); }
        }

        public static string ID_DimStyle_tb_Cur
        {
            get { return ResourceManager.GetString("ID_DimStyle_tb_Cur", resourceCulture); }
        }

        public static string ID_DimStyle_Title
        {
            get { return ResourceManager.GetString("ID_DimStyle_Title", resourceCulture); }
        }

        public static string ID_DimStyle_Warning_Title
        {
            get { return ResourceManager.GetString("ID_DimStyle_Warning_Title", resourceCulture); }
        }

        public static string ID_DraftSettings_ButtonClearAll
        {
            get { return ResourceManager.GetString("ID_DraftSettings_ButtonClearAll", resourceCulture); }
        }

        public static string ID_DraftSettings_ButtonOpts
        {
            get { return ResourceManager.GetString("ID_DraftSettings_ButtonOpts", resourceCulture); }
        }

        public static string ID_DraftSettings_ButtonSelectAll
        {
            get { return ResourceManager.GetString("ID_DraftSettings_ButtonSelectAll", resourceCulture); }
        }

        public static string ID_DraftSettings_cb_Allow
        {
            get { return ResourceManager.GetString("ID_DraftSettings_cb_Allow", resourceCulture); }
        }

        public static string ID_DraftSettings_cb_Center
        {
            get { return ResourceManager.GetString("ID_DraftSettings_cb_Center", resourceCulture); }
        }

        public static string ID_DraftSettings_cb_Display
        {
            get { return ResourceManager.GetString("ID_DraftSettings_cb_Display", resourceCulture); }
        }

        public static string ID_DraftSettings_cb_Endpoint
        {
            get { return ResourceManager.GetString("ID_DraftSettings_cb_Endpoint", resourceCulture); }
        }

        public static string ID_DraftSettings_cb_Equal
        {
            get { return ResourceManager.GetString("ID_DraftSettings_cb_Equal", resourceCulture); }
        }

        public static string ID_DraftSettings_cb_Extension
        {
            get { return ResourceManager.GetString("ID_DraftSettings_cb_Extension", resourceCulture); }
        }

        public static string ID_DraftSettings_cb_Follow
        {
            get { return ResourceManager.GetString("ID_DraftSettings_cb_Follow", resourceCulture); }
        }

        public static string ID_DraftSettings_cb_GridOn
        {
            get { return ResourceManager.GetString("ID_DraftSettings_cb_GridOn", resourceCulture); }
        }

        public static string ID_DraftSettings_cb_Insertion
        {
            get { return ResourceManager.GetString("ID_DraftSettings_cb_Insertion", resourceCulture); }
        }

        public static string ID_DraftSettings_cb_Intersection
        {
            get { return ResourceManager.GetString("ID_DraftSettings_cb_Intersection", resourceCulture); }
        }

        public static string ID_DraftSettings_cb_Midpoint
        {
            get { return ResourceManager.GetString("ID_DraftSettings_cb_Midpoint", resourceCulture); }
        }

        public static string ID_DraftSettings_cb_Nearest
        {
            get { return ResourceManager.GetString("ID_DraftSettings_cb_Nearest", resourceCulture); }
        }

        public static string ID_DraftSettings_cb_Node
        {
            get { return ResourceManager.GetString("ID_DraftSettings_cb_Node", resourceCulture); }
        }

        public static string ID_DraftSettings_cb_OSnap
        {
            get { return ResourceManager.GetString("ID_DraftSettings_cb_OSnap", resourceCulture); }
        }

        public static string ID_DraftSettings_cb_OTrack
        {
            get { return ResourceManager.GetString("ID_DraftSettings_cb_OTrack", resourceCulture); }
        }

        public static string ID_DraftSettings_cb_Parallel
        {
            get { return ResourceManager.GetString("ID_DraftSettings_cb_Parallel", resourceCulture); }
        }

        public static string ID_DraftSettings_cb_Prependicular
        {
            get { return ResourceManager.GetString("ID_DraftSettings_cb_Prependicular", resourceCulture); }
        }

        public static string ID_DraftSettings_cb_PTrack
        {
            get { return ResourceManager.GetString("ID_DraftSettings_cb_PTrack", resourceCulture); }
        }

        public static string ID_DraftSettings_cb_Quadrant
        {
            get { return ResourceManager.GetString("ID_DraftSettings_cb_Quadrant", resourceCulture); }
        }

        public static string ID_DraftSettings_cb_ShowVPUcs
        {
            get { return ResourceManager.GetString("ID_DraftSettings_cb_ShowVPUcs", resourceCulture); }
        }
    }
}
