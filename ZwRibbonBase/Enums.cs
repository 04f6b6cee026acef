namespace ZwRibbonBase
{
    /// <summary>
    /// Kind of a resource asked from the resource centre: a string, an image or an icon.
    /// The other names are the spellings the callers use for the same three kinds.
    /// </summary>
    public enum EnumResourceType
    {
        String = 0,
        Image = 1,
        Icon = 2,

        STRING = String,
        RESOURCE_STRING = String,
        STRING_TABLE = String,
        StringE = String,
        eString = String,
        Ribbon = String,
        RB = String,
        Str = String,
        strRBMngString = String,
        InterfaceResource = String,
        ResourceString = String,
        string2 = String,
        enumResourceType_String = String,

        IMAGE = Image,
        image = Image,
        BITMAP = Image,
        Bitmap = Image,
        Bmp = Image,
        enumResourceType_Bitmap = Image,

        icon = Icon,
    }

    public enum EnumImageSize
    {
        small = 0,
        large = 1,
        SMALL = small,
    }

    /// <summary>
    /// Commands of the CUI editor's context menus. The Menu* names of the tree items and the
    /// upper-case names the command switches on are one command each.
    /// </summary>
    public enum EnumContextMenu
    {
        NEWWORKSPACE,
        NEWROW,
        NEWSUBPANEL,
        NEWGROUP,
        DELETE,
        DELETECOMMAND,
        NEWTAB,
        RENAME,
        COPY,
        DUPLICATE,
        PASTE,
        CUSTOMIZEWORKSPACE,
        SETASCURRENT,
        SETASDEFAULT,
        QUITCUSTOMWORKSPACE,
        DELETEFROMWORKSPACE,
        NEWQAT,
        INSERTSEPERATOR,
        NEWDROPDOWMENUINQAT,
        NEWSEPERATOR,
        NEWDROPDOWNMENU,
        FIND,
        MenuImportCustomFile,
        MenuTest,
        Cmd_CopyNode,
        Cmd_DelCommand,
        Cmd_ModifyMacro,
        Cmd_RemoveFromList,
        DELIMAGE_NAME,

        MenuNewWorkSpace = NEWWORKSPACE,
        MenuAddRow = NEWROW,
        MenuNewRow = NEWSUBPANEL,
        MenuCustomGroup = NEWGROUP,
        MenuDelete = DELETE,
        MenuDeleteDlgLaunch = DELETECOMMAND,
        MenuNewSheet = NEWTAB,
        MenuCut = RENAME,
        MenuCopy = COPY,
        MenuPasteClip = DUPLICATE,
        MenuPaste = PASTE,
        MenuInstallWorkSpace = CUSTOMIZEWORKSPACE,
        MenuMakeWorkSpaceCurrent = SETASCURRENT,
        MenuUnInstallWorkSpace = SETASDEFAULT,
        MenuWorkSpaceSourceRemove = QUITCUSTOMWORKSPACE,
        MenuWorkSpaceAddCustom = DELETEFROMWORKSPACE,
        MenuAddShortCut = NEWQAT,
        MenuAddCommand = INSERTSEPERATOR,
        MenuQatWorkSpaceAdd = NEWDROPDOWMENUINQAT,
        MenuAddSeparator = NEWSEPERATOR,
        MenuAddBreak = NEWDROPDOWNMENU,
    }

    public enum EnumControlType
    {
        MenuGroup,
    }

    public enum EnumCmdButtonStyle
    {
        LargeWithText,
        LargeWithoutText,
        SmallWithText,
        SmallWithoutText,
    }

    /// <summary>
    /// Kind of a panel's row node in the customisation tree: a row or a sub-panel. The CUI model and
    /// the editor name each kind differently; the names of one kind hold one value.
    /// </summary>
    public enum EnumTreeViewNodeType
    {
        RibbonRow,
        RibbonRowPanel,

        subRow = RibbonRow,
        ProcessRow = RibbonRow,
        SubPanel = RibbonRowPanel,
    }

    /// <summary>
    /// Preset UCS entries of the UCS combo, in list order; UCS_FROM_DB marks a named UCS of the drawing.
    /// </summary>
    public enum UCSControlFlags
    {
        UCS_WORLD_TOP = 0,
        UCS_TOP = 1,
        UCS_DOWN = 2,
        UCS_FRONT = 3,
        UCS_BACK = 4,
        UCS_LEFT = 5,
        UCS_RIGHT = 6,
        UCS_UNNAMED = 7,
        UCS_FROM_DB = 10,
    }

    /// <summary>
    /// Preset views of the view list, in list order.
    /// </summary>
    public enum ViewControlFilters
    {
        VIEW_TOP = 0,
        VIEW_DOWN,
        VIEW_LEFT,
        VIEW_RIGHT,
        VIEW_FRONT,
        VIEW_BACK,
        VIEW_SW_ISO,
        VIEW_SE_ISO,
        VIEW_NE_ISO,
        VIEW_NW_ISO,
    }

    // the licensed edition; 0 (what an unlicensed product reads) is none of them
    public enum ProdType
    {
        PT_CAD = 1,
        PT_Mechanical = 2,
    }
}
