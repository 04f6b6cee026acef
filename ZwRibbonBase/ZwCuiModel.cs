/*
 * Describes customisation records as objects and edits them through reflection instead of
 * per-class code. ZwCUIObjectBase.GetProperties collects public string fields and the text of
 * NameInfo fields, and ToProperties keeps only the names listed in ZwPropertyInfo.G_ProString_Map.
 * UpdateField writes an edited value back by field or property name. ZwCUICopier walks every field
 * of a record, its base classes included, and rebuilds records, lists and maps of this assembly.
 * Classes that store their values elsewhere override the pair: ZwMenuMacro uses its nested macro,
 * ZwRibbonElement its attribute map, and the QAT control item its element's Text.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using System.Reflection;

namespace ZwRibbonBase
{
    // The CUI data model: plain records with public fields, as the CUI parsers fill them and the
    // customisation tree edits them. Lists and nested records start non-null; Clone copies deeply;
    // a ctor(true) gives the new object a new UID.

    public enum EnumPropertyType
    {
        /// <summary>
        /// The zero value, so any entry ToProperties does not mark stays Normal.
        /// </summary>
        Normal,
        /// <summary>
        /// Set by ToProperties for ButtonStyle and SeparatorStyle only.
        /// </summary>
        PT_COMBO,
        /// <summary>
        /// Set by ToProperties for UID and MenuMacroID only.
        /// </summary>
        ReadOnly,
    }

    /// <summary>
    /// One property of a CUI object as the property grid shows it.
    /// </summary>
    public class ZwPropertyInfo
    {
        /// <summary>
        /// property name → resource id of its caption: the properties the property grid shows, in its order
        /// </summary>
        public static Dictionary<string, string> G_ProString_Map = new Dictionary<string, string>()
        {
            { "Name", "ID_RBPROP_Name" },
            { "Text", "ID_RBPROP_Text" },
            { "Command", "ID_RBPROP_Command" },
            { "HelpString", "ID_RBPROP_HelpString" },
            { "SmallImage", "ID_RBPROP_SmallImage" },
            { "LargeImage", "ID_RBPROP_LargeImage" },
            { "Id", "ID_RBPROP_Id" },
            { "MenuMacroID", "ID_RBPROP_MenuMacroID" },
            { "CommandID", "ID_RBPROP_CommandID" },
            { "PanelId", "ID_RBPROP_PanelId" },
            { "ButtonStyle", "ID_RBPROP_ButtonStyle" },
            { "SeparatorStyle", "ID_RBPROP_SeparatorStyle" },
            { "DisplayMode", "ID_RBPROP_DisplayMode" },
            { "MinWidth", "ID_RBPROP_MinWidth" },
            { "Behavior", "ID_RBPROP_Behavior" },
            { "ListStyle", "ID_RBPROP_ListStyle" },
            { "Grouping", "ID_RBPROP_Grouping" },
            { "DisplayType", "ID_RBPROP_DisplayType" },
            { "ResizeStyle", "ID_RBPROP_ResizeStyle" },
            { "KeyTip", "ID_RBPROP_KeyTip" },
            { "Alias", "ID_RBPROP_Alias" },
            { "Rule", "ID_RBPROP_Rule" },
            { "Tabs", "ID_RBPROP_Tabs" },
            { "DefaultWorkspace", "ID_RBPROP_DefaultWorkspace" },
            { "StartOn", "ID_RBPROP_StartOn" },
            { "MenuBar", "ID_RBPROP_MenuBar" },
            { "StatusBar", "ID_RBPROP_StatusBar" },
            { "ScrollBars", "ID_RBPROP_ScrollBars" },
            { "ScreenMenus", "ID_RBPROP_ScreenMenus" },
            { "NavigationBar", "ID_RBPROP_NavigationBar" },
            { "LayoutModelTabs", "ID_RBPROP_LayoutModelTabs" },
            { "UID", "ID_RBPROP_UID" },
        };

        /// <summary>
        /// The value exactly as the source map held it: null for a string field holding null, or
        /// any object taken from a ZwRibbonElement's Attrs.
        /// </summary>
        public object value;
        /// <summary>
        /// A key of G_ProString_Map, not the caption's resource id.
        /// </summary>
        public string sName;
        public EnumPropertyType eProperty;
    }

    /// <summary>
    /// The result of ToProperties, keyed by property name with one ZwPropertyInfo per name.
    /// </summary>
    public class ZwObjectPropertes
    {
        /// <summary>
        /// Each value is a ZwPropertyInfo; the object type keeps the field open to other values.
        /// </summary>
        public Dictionary<string, object> m_properties = new Dictionary<string, object>();
    }

    /// <summary>
    /// Base of the CUI objects: copy, property list and update by field name.
    /// </summary>
    public abstract class ZwCUIObjectBase
    {
        /// <summary>
        /// GUID format "N" gives 32 hex digits without hyphens, so each UID is "ID_" plus 32
        /// upper-case characters, 35 in all. Each call gives a new value.
        /// </summary>
        internal static string NewUID()
        {
            return "ID_" + Guid.NewGuid().ToString("N").ToUpperInvariant();
        }

        /// <summary>
        /// Copies the runtime type, so a subclass clones as that subclass. The result is typed
        /// object, and callers cast it.
        /// </summary>
        public virtual object Clone()
        {
            return ZwCUICopier.Copy(this);
        }

        /// <summary>
        /// Sets the public field or property called sName, converting the value to its type; a name
        /// (NameInfo) takes the value as its text.
        /// </summary>
        public virtual void UpdateField(string sName, object value)
        {
            // Public instance fields only, matched ignoring case, so "name" finds Name. A field
            // wins over a property of the same name.
            FieldInfo field = GetType().GetField(sName, BindingFlags.Public | BindingFlags.Instance | BindingFlags.IgnoreCase);
            // A NameInfo field keeps its sUID and bxLate; only its text changes.
            if (field != null && field.FieldType == typeof(NameInfo))
            {
                NameInfo name = field.GetValue(this) as NameInfo;
                // A null NameInfo field is created before its text is set.
                if (name == null)
                    field.SetValue(this, name = new NameInfo());
                // A null value becomes the empty text, not null.
                name.sText = value == null ? string.Empty : value.ToString();
                return;
            }
            if (field != null)
            {
                // A value ConvertTo cannot convert throws from Enum.Parse or Convert.ChangeType,
                // and the field keeps its old value.
                field.SetValue(this, ConvertTo(value, field.FieldType));
                return;
            }
            // Reached only when no field matches. A property that is missing or has no setter
            // leaves the object unchanged without error.
            PropertyInfo prop = GetType().GetProperty(sName, BindingFlags.Public | BindingFlags.Instance | BindingFlags.IgnoreCase);
            if (prop != null && prop.CanWrite)
                prop.SetValue(this, ConvertTo(value, prop.PropertyType), null);
        }

        /// <summary>
        /// The public text fields (a string, or a name by its text) that the property grid shows
        /// (ZwPropertyInfo.G_ProString_Map), in the grid's order.
        /// </summary>
        public virtual ZwObjectPropertes GetProperties()
        {
            // Fields of other types (bool, int, lists, nested records) never reach the grid here.
            Dictionary<string, object> values = new Dictionary<string, object>();
            foreach (FieldInfo field in GetType().GetFields(BindingFlags.Public | BindingFlags.Instance))
            {
                // A string field holding null still gives an entry, with a null value.
                if (field.FieldType == typeof(string))
                    values[field.Name] = field.GetValue(this);
                else if (field.FieldType == typeof(NameInfo) && field.GetValue(this) != null)
                    values[field.Name] = (field.GetValue(this) as NameInfo).sText;
            }
            // Only names that are keys of the map survive. For ZwRibbonPanelSource the fields UID,
            // Text, KeyTip, Alias and Name yield Name, Text, KeyTip, Alias, UID, while
            // HiddenInEditor, a bool, and Row1, a record, are not collected.
            return ToProperties(values);
        }

        /// <summary>
        /// The named values the property grid shows, in its order: UID and MenuMacroID read only,
        /// ButtonStyle and SeparatorStyle chosen from a list.
        /// </summary>
        protected static ZwObjectPropertes ToProperties(IDictionary<string, object> values)
        {
            // Used by every GetProperties here, so all objects share the same name filter and
            // marking rules.
            ZwObjectPropertes props = new ZwObjectPropertes();
            // Walks the map's keys, so entries are added in the map's enumeration order rather
            // than in the order of the source.
            foreach (string sName in ZwPropertyInfo.G_ProString_Map.Keys)
            {
                object value;
                // Names of the source map that are not keys of G_ProString_Map are dropped; a key
                // present with a null value is kept.
                if (!values.TryGetValue(sName, out value))
                    continue;
                // The entry starts as EnumPropertyType.Normal, the enum's zero value.
                ZwPropertyInfo info = new ZwPropertyInfo();
                info.sName = sName;
                info.value = value;
                // Exact, case-sensitive comparisons against the map keys.
                if (sName == "UID" || sName == "MenuMacroID")
                    info.eProperty = EnumPropertyType.ReadOnly;
                else if (sName == "ButtonStyle" || sName == "SeparatorStyle")
                    info.eProperty = EnumPropertyType.PT_COMBO;
                // Keyed by name, so each name appears at most once.
                props.m_properties[sName] = info;
            }
            return props;
        }

        /// <summary>
        /// Null is returned as is, and so is a value already of the target type. An enum is parsed
        /// by name ignoring case, so "smallwithtext" gives EnumCmdButtonStyle.SmallWithText.
        /// Anything else goes through Convert.ChangeType with the invariant culture, so "120"
        /// becomes 120 for an int field and "True" becomes true for a bool.
        /// </summary>
        private static object ConvertTo(object value, Type type)
        {
            if (value == null || type.IsInstanceOfType(value))
                return value;
            if (type.IsEnum)
                return Enum.Parse(type, value.ToString(), true);
            return Convert.ChangeType(value, type, System.Globalization.CultureInfo.InvariantCulture);
        }
    }

    /// <summary>
    /// Deep copy of the CUI records: records of this library and their lists and maps are copied,
    /// anything else (strings, values, a file the record belongs to) is shared.
    /// </summary>
    internal static class ZwCUICopier
    {
        /// <summary>
        /// The copy has the runtime type of the source, so a list of base records that holds a
        /// subclass copies that subclass.
        /// </summary>
        public static T Copy<T>(T source) where T : class
        {
            return (T)CopyValue(source);
        }

        private static object CopyValue(object value)
        {
            // Null fields stay null in the copy.
            if (value == null)
                return null;
            Type type = value.GetType();
            // A generic list is rebuilt through its parameterless constructor with every item
            // copied, so two copies never share the list.
            if (value is IList && type.IsGenericType)
            {
                IList copy = (IList)Activator.CreateInstance(type);
                foreach (object item in (IList)value)
                    copy.Add(CopyValue(item));
                return copy;
            }
            // Keys are shared and only the values are copied; for a ZwRibbonElement's Attrs the
            // string values come back as the same strings.
            if (value is IDictionary && type.IsGenericType)
            {
                IDictionary copy = (IDictionary)Activator.CreateInstance(type);
                foreach (DictionaryEntry entry in (IDictionary)value)
                    copy[entry.Key] = CopyValue(entry.Value);
                return copy;
            }
            // Strings, enums and other value types, and any class defined outside this assembly,
            // are returned unchanged and shared by source and copy.
            if (type.Assembly != typeof(ZwCUICopier).Assembly || !type.IsClass)
                return value;
            // Uses the parameterless constructor, non-public ones included. A class without one,
            // such as ZwRibbonRowNodeData, makes Activator throw. For classes with a bool
            // constructor no new UID is made, so the copy keeps the source's UID.
            object target = Activator.CreateInstance(type, true);
            // DeclaredOnly on each level up the hierarchy copies private base-class fields as
            // well, and each field exactly once. Field initialiser values are overwritten with
            // copies.
            for (Type t = type; t != null && t != typeof(object); t = t.BaseType)
                foreach (FieldInfo field in t.GetFields(BindingFlags.Public | BindingFlags.NonPublic | BindingFlags.Instance | BindingFlags.DeclaredOnly))
                    field.SetValue(target, CopyValue(field.GetValue(value)));
            // Two fields that refer to one record receive two separate copies.
            return target;
        }
    }

    public class MDVersion
    {
        /// <summary>
        /// Plain ints, all 0 until set.
        /// </summary>
        public int iMajorVersion;
        public int iMinorVersion;
        public int iUserVersion;
    }

    /// <summary>
    /// A text with its own UID and flag; every UpdateField path here changes only sText.
    /// </summary>
    public class NameInfo
    {
        public bool bxLate;
        public string sUID = string.Empty;
        public string sText = string.Empty;

        /// <summary>
        /// Makes a NameInfo display as its text.
        /// </summary>
        public override string ToString()
        {
            return sText;
        }
    }

    public class ZwHelpString
    {
        /// <summary>
        /// ZwMenuMacro's UpdateField edits only sText; the flag and UID stay as loaded.
        /// </summary>
        public bool xlate;
        public string UID = string.Empty;
        public string sText = string.Empty;
    }

    public class ZwCLICommand
    {
        public bool xlate;
        public string UID = string.Empty;
        public string sText = string.Empty;
    }

    public class ZwToolTipTitle
    {
        /// <summary>
        /// A string here, where the other text records hold this flag as a bool.
        /// </summary>
        public string xlate = string.Empty;
        public string UID = string.Empty;
        public string Text = string.Empty;
    }

    public class ZwToolTip
    {
        public string HelpTopic = string.Empty;
    }

    /// <summary>
    /// The dialog-box launcher of a ribbon panel.
    /// </summary>
    public class RenviVelLauncher : ZwCUIObjectBase
    {
        /// <summary>
        /// Through the base GetProperties this record shows CommandID, KeyTip and UID, in map
        /// order; CommandType is not a map key and is not shown.
        /// </summary>
        public string UID = string.Empty;
        public string CommandID = string.Empty;
        public string CommandType = string.Empty;
        public string KeyTip = string.Empty;
        public MDVersion ModifiedRev = new MDVersion();
    }

    #region menu group and macros

    /// <summary>
    /// Not a ZwCUIObjectBase; its values are edited through the ZwMenuMacro that holds it.
    /// </summary>
    public class ZwMacro
    {
        public string type = string.Empty;
        public string sSource = string.Empty;
        /// <summary>
        /// The macro text that the Command property shows and sets.
        /// </summary>
        public string Command = string.Empty;
        public string sSmallImage = string.Empty;
        public string sLargeImage = string.Empty;
        public MDVersion Revision = new MDVersion();
        public MDVersion ModifiedRev = new MDVersion();
        public NameInfo Name = new NameInfo();
        public ZwHelpString HelpString = new ZwHelpString();
        public ZwCLICommand CLICommand = new ZwCLICommand();
        public ZwToolTip ToolTip = new ZwToolTip();
    }

    /// <summary>
    /// The command of a custom ribbon control (layer combo, colour combo, ...): its control id, how it
    /// shows and its width.
    /// </summary>
    public class ZwCustomMacro : ZwMacro
    {
        /// <summary>
        /// Map keys as well, but ZwMenuMacro.GetProperties never lists them.
        /// </summary>
        public string Id = string.Empty;
        public string DisplayMode = string.Empty;
        public int MinWidth;
    }

    public class ZwMenuMacro : ZwCUIObjectBase
    {
        public string UID = string.Empty;
        /// <summary>
        /// True only for an object built by the constructor with true.
        /// </summary>
        public bool IsNewCommand;
        public ZwMacro Macro = new ZwMacro();

        public ZwMenuMacro()
        {
        }

        /// <summary>
        /// With false, or with the parameterless constructor, UID stays empty.
        /// </summary>
        public ZwMenuMacro(bool bNewUID)
        {
            if (bNewUID)
            {
                UID = NewUID();
                IsNewCommand = true;
            }
        }

        /// <summary>
        /// The command's name, description, macro and images.
        /// </summary>
        public override ZwObjectPropertes GetProperties()
        {
            // Reads the nested records directly, so Macro and its Name and HelpString must not be
            // null; they start non-null. Map order gives Name, Command, HelpString, SmallImage,
            // LargeImage, then UID as read-only.
            Dictionary<string, object> values = new Dictionary<string, object>();
            values["Name"] = Macro.Name.sText;
            values["HelpString"] = Macro.HelpString.sText;
            values["Command"] = Macro.Command;
            values["SmallImage"] = Macro.sSmallImage;
            values["LargeImage"] = Macro.sLargeImage;
            values["UID"] = UID;
            return ToProperties(values);
        }

        public override void UpdateField(string sName, object value)
        {
            // Null becomes the empty string for each of the nested values.
            string sValue = value == null ? string.Empty : value.ToString();
            switch (sName)
            {
                case "Name":
                    Macro.Name.sText = sValue;
                    break;
                case "HelpString":
                    Macro.HelpString.sText = sValue;
                    break;
                case "Command":
                    Macro.Command = sValue;
                    break;
                case "SmallImage":
                    Macro.sSmallImage = sValue;
                    break;
                case "LargeImage":
                    Macro.sLargeImage = sValue;
                    break;
                // Other names go to reflection on this class's own fields, so "UID" sets UID;
                // "Text" matches nothing and changes nothing.
                default:
                    base.UpdateField(sName, value);
                    break;
            }
        }

        public override string ToString()
        {
            // Shows the macro's name text.
            return Macro.Name.sText;
        }
    }

    public class ZwMacroGroup
    {
        public string Name = string.Empty;
        public string Citizen = string.Empty;
        /// <summary>
        /// Each macro keeps its own UID; a copy of the group copies every macro.
        /// </summary>
        public List<ZwMenuMacro> Macros = new List<ZwMenuMacro>();
    }

    public class ZwMenuGroup
    {
        public string Name = string.Empty;
        public string DisplayName = string.Empty;
        public string xsi = string.Empty;
        public string xsd = string.Empty;
        public List<ZwMacroGroup> MacroGroup = new List<ZwMacroGroup>();
    }

    #endregion

    #region ribbon

    /// <summary>
    /// A ribbon control of a panel row: its XML element name, its attributes and its children.
    /// </summary>
    public class ZwRibbonElement : ZwCUIObjectBase
    {
        /// <summary>
        /// The XML element name; ZwRibbonRow sets it to "RibbonRow".
        /// </summary>
        public string CtrName = string.Empty;
        public string CmdName = string.Empty;
        public string Name = string.Empty;
        /// <summary>
        /// UpdateField("SeparatorStyle") writes Attrs, not this field.
        /// </summary>
        public string SeparatorStyle = string.Empty;
        /// <summary>
        /// The only store GetProperties and UpdateField use; the Name, CmdName and SeparatorStyle
        /// fields are not read or written by them.
        /// </summary>
        public Dictionary<string, object> Attrs = new Dictionary<string, object>();
        public List<ZwRibbonElement> SubElements = new List<ZwRibbonElement>();
        public MDVersion ModifiedRev = new MDVersion();
        public ZwToolTipTitle ToolTipTitle = new ZwToolTipTitle();

        public ZwRibbonElement()
        {
        }

        /// <summary>
        /// The new UID is an attribute, so GetProperties shows it as the read-only UID.
        /// </summary>
        public ZwRibbonElement(bool bNewUID)
        {
            if (bNewUID)
                Attrs["UID"] = NewUID();
        }

        /// <summary>
        /// The element's attributes.
        /// </summary>
        public override ZwObjectPropertes GetProperties()
        {
            // Only keys in G_ProString_Map are shown; values pass through whatever their type.
            return ToProperties(Attrs);
        }

        /// <summary>
        /// Sets the attribute called sName.
        /// </summary>
        public override void UpdateField(string sName, object value)
        {
            // Any name is accepted and a missing attribute is added, always as a string, with null
            // stored as the empty string.
            Attrs[sName] = value == null ? string.Empty : value.ToString();
        }

        /// <summary>
        /// The element's caption (its Text attribute), else its name or its command's name.
        /// </summary>
        public override string ToString()
        {
            // A Text that is not a string counts as empty. With Text "" and Name "", the CmdName
            // is returned.
            object text;
            if (Attrs.TryGetValue("Text", out text) && !string.IsNullOrEmpty(text as string))
                return (string)text;
            return string.IsNullOrEmpty(Name) ? CmdName : Name;
        }
    }

    public class ZwRibbonRow : ZwRibbonElement
    {
        public ZwRibbonRow()
        {
            // The base parameterless constructor runs first, so a row has no UID attribute.
            CtrName = "RibbonRow";
        }
    }

    /// <summary>
    /// Tree data of a panel row or sub-panel: its label, its line number and the element it shows.
    /// </summary>
    public class ZwRibbonRowNodeData
    {
        public EnumTreeViewNodeType EType;
        public string Label = string.Empty;
        /// <summary>
        /// Copied by value in Clone.
        /// </summary>
        public int LineNum;
        /// <summary>
        /// Clone deep-copies it when it is a CUI object and shares it otherwise.
        /// </summary>
        public object data;

        public ZwRibbonRowNodeData(EnumTreeViewNodeType eType)
        {
            EType = eType;
        }

        /// <summary>
        /// Built by hand because the class has no parameterless constructor, which ZwCUICopier
        /// needs.
        /// </summary>
        public ZwRibbonRowNodeData Clone()
        {
            ZwRibbonRowNodeData copy = new ZwRibbonRowNodeData(EType);
            copy.Label = Label;
            copy.LineNum = LineNum;
            copy.data = data is ZwCUIObjectBase ? (data as ZwCUIObjectBase).Clone() : data;
            return copy;
        }

        public override string ToString()
        {
            return Label;
        }
    }

    public class ZwRibbonPanelBreak
    {
        public string UID = string.Empty;
        public string Id = string.Empty;
        public MDVersion ModifiedRev = new MDVersion();
    }

    public class ZwRibbonPanelSource : ZwCUIObjectBase
    {
        public string UID = string.Empty;
        public string Text = string.Empty;
        public string KeyTip = string.Empty;
        public string Alias = string.Empty;
        public bool HiddenInEditor;
        /// <summary>
        /// True only for an object built by the constructor with true.
        /// </summary>
        public bool bNewlyCreated;
        public MDVersion ModifiedRev = new MDVersion();
        public NameInfo Name = new NameInfo();
        public RenviVelLauncher DialogBoxLauncher = new RenviVelLauncher();
        /// <summary>
        /// A single row record, while Row2 holds a list of rows; a copy copies both.
        /// </summary>
        public ZwRibbonRow Row1 = new ZwRibbonRow();
        public List<ZwRibbonRow> Row2 = new List<ZwRibbonRow>();
        public ZwRibbonPanelBreak panelBreak = new ZwRibbonPanelBreak();

        public ZwRibbonPanelSource()
        {
        }

        public ZwRibbonPanelSource(bool bNewUID)
        {
            if (bNewUID)
            {
                UID = NewUID();
                bNewlyCreated = true;
            }
        }

        public override string ToString()
        {
            return Name.sText;
        }
    }

    public class ZwRibbonPanelSourceReference : ZwCUIObjectBase
    {
        public string UID = string.Empty;
        public string PanelId = string.Empty;
        public string ResizeStyle = string.Empty;
        public MDVersion ModifiedRev = new MDVersion();

        /// <summary>
        /// Hides, not overrides, the base Clone: it makes the same deep copy, typed for callers
        /// holding this class, and a call through a ZwCUIObjectBase reference still returns object.
        /// </summary>
        public new ZwRibbonPanelSourceReference Clone()
        {
            return (ZwRibbonPanelSourceReference)base.Clone();
        }
    }

    public class ZwRibbonTabSource : ZwCUIObjectBase
    {
        public string UID = string.Empty;
        public string Text = string.Empty;
        public string KeyTip = string.Empty;
        public string DisplayType = string.Empty;
        public string Alias = string.Empty;
        public MDVersion ModifiedRev = new MDVersion();
        public NameInfo Name = new NameInfo();
        /// <summary>
        /// Copied item by item with the tab, so a cloned tab has its own references.
        /// </summary>
        public List<ZwRibbonPanelSourceReference> pPanels = new List<ZwRibbonPanelSourceReference>();

        public ZwRibbonTabSource()
        {
        }

        /// <summary>
        /// Only sets UID; unlike the panel source, no new-object flag exists.
        /// </summary>
        public ZwRibbonTabSource(bool bNewUID)
        {
            if (bNewUID)
                UID = NewUID();
        }

        public override string ToString()
        {
            return Name.sText;
        }
    }

    /// <summary>
    /// A tab shown by a contextual tab selector.
    /// </summary>
    public class ZwRibbonTabSourceInContext : ZwRibbonTabSource
    {
        /// <summary>
        /// No bool constructor, so a contextual tab always starts without a UID.
        /// </summary>
        public ZwRibbonTabSourceInContext()
        {
        }
    }

    /// <summary>
    /// A contextual tab state: the rule and the ids of the tabs it shows.
    /// </summary>
    public class ZwRibbonTabSelector : ZwCUIObjectBase
    {
        public string Rule = string.Empty;
        public string UID = string.Empty;
        /// <summary>
        /// Several tab ids in one string, separated as GetTabNames splits them.
        /// </summary>
        public string Tabs = string.Empty;
        public MDVersion ModifiedRev = new MDVersion();

        public IEnumerable<string> GetTabNames()
        {
            // Splits on spaces, commas and semicolons and drops empty parts, so "A, B;;C" gives A,
            // B, C; a null Tabs gives no names.
            return (Tabs ?? string.Empty).Split(new char[] { ' ', ',', ';' }, StringSplitOptions.RemoveEmptyEntries);
        }
    }

    #endregion

    #region quick access toolbar

    public class ZwQuickAccessToolbarStandardItem : ZwCUIObjectBase
    {
        public string UID = string.Empty;
        public string Id = string.Empty;
        public string SeparatorStyle = string.Empty;
        /// <summary>
        /// What the item displays; the Name edit of the control item sets it.
        /// </summary>
        public string showName = string.Empty;
        public MDVersion ModifiedRev = new MDVersion();

        public ZwQuickAccessToolbarStandardItem()
        {
        }

        public ZwQuickAccessToolbarStandardItem(bool bNewUID)
        {
            if (bNewUID)
                UID = NewUID();
        }

        public override string ToString()
        {
            return showName;
        }
    }

    /// <summary>
    /// A QAT item that is a ribbon control (button, split button).
    /// </summary>
    public class ZwQuickAccessToolbarStandardItem2 : ZwQuickAccessToolbarStandardItem
    {
        /// <summary>
        /// Its Text attribute is the item's name.
        /// </summary>
        public ZwRibbonElement element = new ZwRibbonElement();

        public ZwQuickAccessToolbarStandardItem2()
        {
        }

        /// <summary>
        /// The UID goes to the item only; the element is built without one.
        /// </summary>
        public ZwQuickAccessToolbarStandardItem2(bool bNewUID)
            : base(bNewUID)
        {
        }

        /// <summary>
        /// The name of the item is the text of its control.
        /// </summary>
        public override void UpdateField(string sName, object value)
        {
            // Names other than "Name" go to reflection on the item's own fields.
            if (sName != "Name")
            {
                base.UpdateField(sName, value);
                return;
            }
            // Stored as a string in the element's Attrs, with null as the empty string.
            element.UpdateField("Text", value);
            showName = value == null ? string.Empty : value.ToString();
        }
    }

    public class ZwQuickAccessToolbar : ZwCUIObjectBase
    {
        public string UID = string.Empty;
        public string Alias = string.Empty;
        public MDVersion ModifiedRev = new MDVersion();
        public NameInfo Name = new NameInfo();
        /// <summary>
        /// May hold ZwQuickAccessToolbarStandardItem2 entries; copies keep each entry's runtime
        /// type.
        /// </summary>
        public List<ZwQuickAccessToolbarStandardItem> Items = new List<ZwQuickAccessToolbarStandardItem>();

        public ZwQuickAccessToolbar()
        {
        }

        public override string ToString()
        {
            return Name.sText;
        }
    }

    public class ZwQuickAccessToolbarRoot
    {
        public string xsi = string.Empty;
        public string xsd = string.Empty;
        public List<ZwQuickAccessToolbar> qat = new List<ZwQuickAccessToolbar>();
    }

    #endregion

    #region accelerators, pop menus, toolbars

    public class ZwMacroRef
    {
        public string MenuMacroID = string.Empty;
    }

    public class ZwMenuItemRef
    {
        public ZwMacroRef MacroRef = new ZwMacroRef();
    }

    public class ZwKeyCombo
    {
        public string AccelChar = string.Empty;
        public string accKeys = string.Empty;
        /// <summary>
        /// Held as text, not as a bool.
        /// </summary>
        public string bUseVirtual = string.Empty;
    }

    public class ZwAccelerator
    {
        public ZwKeyCombo KeyCombo = new ZwKeyCombo();
        public ZwMenuItemRef MenuItem = new ZwMenuItemRef();
    }

    public class ZwMenuAccelerator
    {
        public string UID = string.Empty;
        public MDVersion ModifiedRev = new MDVersion();
        public ZwAccelerator Accelerator = new ZwAccelerator();
    }

    public class ZwAcceleratorRoot
    {
        public string xsi = string.Empty;
        public string xsd = string.Empty;
        public List<ZwMenuAccelerator> Accelerators = new List<ZwMenuAccelerator>();
    }

    /// <summary>
    /// The common base of ZwPopMenuItem and ZwPopMenuRef in MenuItems, so a menu mixes items and
    /// cascades in one list.
    /// </summary>
    public class ZwPopMenuItemBase
    {
        public string UID = string.Empty;
        public MDVersion ModifiedRev = new MDVersion();
    }

    public class ZwPopMenuItem : ZwPopMenuItemBase
    {
        public string IsSeparator = string.Empty;
        public string hasDiesel = string.Empty;
        public NameInfo NameRef = new NameInfo();
        public ZwMenuItemRef MenuItem = new ZwMenuItemRef();
    }

    /// <summary>
    /// A cascade: a reference to another pop menu by its UID.
    /// </summary>
    public class ZwPopMenuRef : ZwPopMenuItemBase
    {
        public string pUID = string.Empty;
    }

    public class ZwPopMenu
    {
        public string hasDiesel = string.Empty;
        public string UID = string.Empty;
        public string Alias1 = string.Empty;
        public string Alias2 = string.Empty;
        public MDVersion ModifiedRev = new MDVersion();
        public NameInfo Name = new NameInfo();
        /// <summary>
        /// Copies keep each entry's runtime type, item or cascade.
        /// </summary>
        public List<ZwPopMenuItemBase> MenuItems = new List<ZwPopMenuItemBase>();

        public override string ToString()
        {
            return Name.sText;
        }
    }

    public class ZwPopMenuRoot
    {
        public string xsi = string.Empty;
        public string xsd = string.Empty;
        public List<ZwPopMenu> PopMenus = new List<ZwPopMenu>();
    }

    public class ZwToolbarFlyout
    {
        public string UseOwnIcon = string.Empty;
        public string pTargetAlias = string.Empty;
        public string UID = string.Empty;
        public string SmallImage = string.Empty;
        public string LargeImage = string.Empty;
        public MDVersion ModifiedRev = new MDVersion();
        public NameInfo FlyoutName = new NameInfo();
    }

    public class ZwToolbarButton
    {
        public string IsSeparator = string.Empty;
        public string UID = string.Empty;
        public MDVersion ModifiedRev = new MDVersion();
        public NameInfo Name = new NameInfo();
        public ZwMenuItemRef MenuItem = new ZwMenuItemRef();
    }

    public class ZwToolbar
    {
        public string ToolbarOrient = string.Empty;
        public string ToolbarVisible = string.Empty;
        public string xval = string.Empty;
        public string yval = string.Empty;
        public string rows = string.Empty;
        public string UID = string.Empty;
        public string Alias = string.Empty;
        public MDVersion ModifiedRev = new MDVersion();
        public NameInfo Name = new NameInfo();
        /// <summary>
        /// Unlike the other nested records here, starts null, and a copy of a toolbar without a
        /// flyout keeps null.
        /// </summary>
        public ZwToolbarFlyout ToolbarFlyout;
        public List<ZwToolbarButton> ToolbarButtons = new List<ZwToolbarButton>();
    }

    public class ZwToolbarRoot
    {
        public string xsi = string.Empty;
        public string xsd = string.Empty;
        public List<ZwToolbar> ToolBars = new List<ZwToolbar>();
    }

    #endregion

    #region workspaces

    /// <summary>
    /// Not a ZwCUIObjectBase, so it has no property list or UpdateField, only this deep copy.
    /// </summary>
    public class ZwWorkSpaceConfig
    {
        public NameInfo Name = new NameInfo();
        public bool bDisplay;
        public bool bMyWorkspace;
        public MDVersion mdVer = new MDVersion();
        public string sUID = string.Empty;

        /// <summary>
        /// Through ZwCUICopier, so Name and mdVer are copied, not shared.
        /// </summary>
        public ZwWorkSpaceConfig Clone()
        {
            return ZwCUICopier.Copy(this);
        }

        public override string ToString()
        {
            return Name.sText;
        }
    }

    public class ZwWSPop
    {
        public string MenuGroup = string.Empty;
        public string pUID = string.Empty;
        public string UID = string.Empty;
        public int Display;
        public MDVersion mdVer = new MDVersion();
    }

    public class ZwWSToolbar
    {
        public string MenuGroup = string.Empty;
        public string pUID = string.Empty;
        public string ToolbarOrient = string.Empty;
        public string UID = string.Empty;
        public int Display;
        public int xval;
        public int yval;
        public int rows;
        public int dockrow;
        public int dockcolumn;
        public MDVersion mdVer = new MDVersion();
    }

    public class ZwWSQuickAccessToolbarReference
    {
        public string MenuGroup = string.Empty;
        public string ToolbarId = string.Empty;
        public string Orientation = string.Empty;
        public string UID = string.Empty;
        public string showname = string.Empty;
        public MDVersion mdVer = new MDVersion();
    }

    public class ZwWSESW
    {
        public string Display = string.Empty;
        public string DockFloat = string.Empty;
        public string Orientation = string.Empty;
        public string AllowDock = string.Empty;
        public string AutoHide = string.Empty;
        public string UseTransparency = string.Empty;
        public string DefaultGroup = string.Empty;
        public string ClassName = string.Empty;
        public string CommandName = string.Empty;
        public string UID = string.Empty;
        public int xval;
        public int yval;
        public int Height;
        public int Width;
        public int dockxval;
        public int dockyval;
        public int dockwidth;
        public int dockheight;
        public int CommandPosition;
        public MDVersion mdVer = new MDVersion();
        public NameInfo Name = new NameInfo();
    }

    public class ZwWSRibbonPanelSourceReference
    {
        public string PanelId = string.Empty;
        public string Orientation = string.Empty;
        public string FloatingOrientation = string.Empty;
        public string UID = string.Empty;
        public string showName = string.Empty;
        public bool Show;
        public int xval;
        public int yval;
        public int FloatingGroup;
        public int FloatingOrder;
        public int PanelResizeOrder;
        public MDVersion ModifiedRev = new MDVersion();
    }

    public class ZwWSRibbonTabSourceReference
    {
        public string MenuGroup = string.Empty;
        public string TabId = string.Empty;
        public string UID = string.Empty;
        public string showName = string.Empty;
        public bool Show;
        public bool IsActive;
        public MDVersion ModifiedRev = new MDVersion();
        /// <summary>
        /// The panels shown under this tab in the workspace; copied with the tab reference.
        /// </summary>
        public List<ZwWSRibbonPanelSourceReference> lstPanel = new List<ZwWSRibbonPanelSourceReference>();
    }

    public class ZwWSRibbon
    {
        public string AutoHideMode = string.Empty;
        public string LockMode = string.Empty;
        public bool ShowPanelTitleInHorizontalOrientation;
        public bool ShowPanelTitleInVerticalOrientation;
        public MDVersion ModifiedRev = new MDVersion();
        public List<ZwWSRibbonTabSourceReference> lstTab = new List<ZwWSRibbonTabSourceReference>();
    }

    /// <summary>
    /// A workspace: its settings and what it shows (menus, toolbars, QAT, palettes, ribbon tabs).
    /// m_pCuiFile is the CUI file it belongs to.
    /// </summary>
    public class ZwWorkSpaceInfo : ZwCUIObjectBase
    {
        /// <summary>
        /// These string fields and Name and UID are map keys, so GetProperties lists them in map
        /// order: Name, DefaultWorkspace, StartOn, MenuBar, StatusBar, ScrollBars, ScreenMenus,
        /// NavigationBar, LayoutModelTabs, UID.
        /// </summary>
        public string StartOn = string.Empty;
        public string ScrollBars = string.Empty;
        public string ScreenMenus = string.Empty;
        public string StatusBar = string.Empty;
        public string NavigationBar = string.Empty;
        public string MenuBar = string.Empty;
        public string LayoutModelTabs = string.Empty;
        /// <summary>
        /// Text, not a bool; ToString treats it as set only when it equals "true" ignoring case.
        /// </summary>
        public string DefaultWorkspace = string.Empty;
        public string UID = string.Empty;
        public MDVersion ModifiedRev = new MDVersion();
        public NameInfo Name = new NameInfo();
        /// <summary>
        /// A bool, so the property grid never shows it; only ToString reads it.
        /// </summary>
        public bool bIsCurrent;
        /// <summary>
        /// Skipped by GetProperties. A clone shares it when its runtime type comes from another
        /// assembly.
        /// </summary>
        public ICUIFile m_pCuiFile;
        public List<ZwWSPop> pop = new List<ZwWSPop>();
        public List<ZwWSToolbar> toolbar = new List<ZwWSToolbar>();
        public List<ZwWSQuickAccessToolbarReference> qat = new List<ZwWSQuickAccessToolbarReference>();
        public List<ZwWSESW> esw = new List<ZwWSESW>();
        public ZwWSRibbon ribbon = new ZwWSRibbon();

        public ZwWorkSpaceInfo()
        {
        }

        public ZwWorkSpaceInfo(bool bNewUID)
        {
            if (bNewUID)
                UID = NewUID();
        }

        /// <summary>
        /// The name, marked as the default and as the current workspace where it is (the CUI tree's label).
        /// </summary>
        public override string ToString()
        {
            string sText = Name.sText;
            // A case-insensitive compare, so "TRUE" counts as set and a null value does not throw.
            // Name "Drafting" with both marks gives "Drafting", a space, the default caption, a
            // space and the current caption.
            if (string.Compare(DefaultWorkspace, "true", true) == 0)
                sText += " " + ZwWpfHelp.m_ResCenter.GetResource("ID_RBWS_DEFAULT");
            if (bIsCurrent)
                sText += " " + ZwWpfHelp.m_ResCenter.GetResource("ID_RBWS_CURRENT");
            return sText;
        }
    }

    #endregion
}
