/*
 * Parses a classic text menu file into a tree of ClassicMenu nodes and converts that tree into
 * macro and pop-menu objects. Load reads lines and passes each section header (three stars) to
 * ThreeStars. ThreeStars sets the section kind, sends group headers (two stars) to TwoStars or
 * ToolBarTwo_Stars, and sends plain lines to Accelerator or HelpString. These readers share
 * m_stackMenu: the node on top receives new children. Each reader returns the first line it did
 * not consume, so its caller can carry on from there. After Load, GetAllMacro and GetAllPopMenu
 * walk the section nodes kept in m_3Menu.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.IO;
using ZwRibbonBase;

namespace GarreBex
{
    /// <summary>
    /// 2010菜单文件类型
    /// </summary>
    public enum EnumMenuControlType
    {
        /// <summary>
        /// This is the first member, so its value is 0. Any ClassicMenu whose eType is never
        /// assigned reads as EnumMenuPop. That includes section and group nodes, toolbar nodes, and
        /// every non-separator item built by GetMenu.
        /// </summary>
        EnumMenuPop,
        EnumMenuItem,//菜单项，
        EnumSeparator,//分割符
        EnumRef,//引用
        EnumPopRef,

        EnumToolBar,//工具栏
        EnumToolBarButton, //工具栏按钮
        EnumControl,//右侧备忘索引

        EnumAccelerator,//快捷键
        EnumHelpString//备忘字条
    }

    public enum EnumMenuType
    { 
        EnumToplevel,
        EnumToolBar,
        EnumAccelerator,
        EnumHelpString
    }
    /// <summary>
    /// One node of the parsed tree: a section, group, menu item, toolbar, button, separator,
    /// accelerator or help string. The kind is told by eType and IsSeparator, and children go in
    /// SubMenus.
    /// </summary>
    public class ClassicMenu
    {
        public string sID;
        public string sLabel;
        public string sAlize;
        public string sLargeImage;
        public string sSmallImage;
        public string sHelpString;
        public string sAccKey;
        public string sCommand;
        public bool IsSeparator;

        public List<ClassicMenu> SubMenus = new List<ClassicMenu>();

        /// <summary>
        /// 命令栏参数
        /// </summary>
        public string sLayout;
        /// <summary>
        /// sShow, sLeft, sRight and sInt, like sLayout, are set only by GetToolBar. They come from
        /// the comma-separated arguments of a _TOOLBAR line, in that order after the label.
        /// </summary>
        public string sShow;
        public string sLeft;
        public string sRight;
        public string sInt;

        public EnumMenuControlType eType;
        public override string ToString()
        {
            return this.sID;
        }
    }

    /// <summary>
    /// 菜单文件转换基类
    /// </summary>
    public class ZwMenuFileBase : IZwFile
    {
        /// <summary>
        /// 加载文本文件
        /// </summary>
        /// <param name="sFile"></param>
        /// <returns>成功打开</returns>
        public virtual bool Load(string sFile)
        {
            // Stores the path and always reports success. Opening and reading the file is left to
            // derived classes.
            m_sFile = sFile;
            return true;
        }

        /// <summary>
        /// 保存菜单文件
        /// </summary>
        /// <param name="sFile"></param>
        /// <returns></returns>
        public virtual bool Save(string sFile)
        {
            // Writes nothing and always returns true.
            return true;
        }
        protected string m_sFile = string.Empty;
    }


    /// <summary>
    /// MNU文件（2007菜单文件）
    /// </summary>
    public class ZwMnuFile : ZwMenuFileBase, IMnuFile
    {
        /// <summary>
        /// Load opens the stream and reader and leaves them open. Only the finalizer closes the
        /// reader.
        /// </summary>
        FileStream m_stream;
        StreamReader m_read;
        /// <summary>
        /// Holds one node per three-star header, in file order, whatever the section kind.
        /// GetAllMacro and GetAllPopMenu start from these nodes.
        /// </summary>
        List<ClassicMenu> m_3Menu = new List<ClassicMenu>();

        /// <summary>
        /// 用于备份CUI中没有的宏的转换信息
        /// </summary>
        List<ZwPopMenu> m_pops = new List<ZwPopMenu>();
        
        /// <summary>
        /// 堆栈，用于记录层次
        /// </summary>
        Stack<ClassicMenu> m_stackMenu = new Stack<ClassicMenu>();

        /// <summary>
        /// Set by ThreeStars from a section header. It starts as EnumToplevel (value 0). A header
        /// naming none of the known keywords leaves the previous kind in place.
        /// </summary>
        EnumMenuType m_menuType;


        ClassicMenu m_toolBarRoot;

        /// <summary>
        /// Closes the reader when the object is collected, which is the only point where the file
        /// opened by Load is released.
        /// </summary>
        ~ZwMnuFile()
        {
            if (m_read != null)
            {
                m_read.Close();
            }
        }

        /// <summary>
        /// 加载2007菜单文件
        /// </summary>
        /// <param name="sFile"></param>
        /// <returns></returns>
        public override bool Load(string sFile)
        {
            bool bRes = base.Load(sFile);
            if (!bRes)
            {
                return bRes;
            }

            // FileShare.ReadWrite allows the file to be opened even while another process has it
            // open for writing.
            m_stream = File.Open(m_sFile, FileMode.Open, FileAccess.Read, FileShare.ReadWrite);
            m_read = new StreamReader(m_stream);

            // The first line is read before the loop. Blank lines are skipped, and any other line
            // goes to ThreeStars, which reads on and hands back the next unconsumed line. The loop
            // ends once the reader reports end of stream.
            string sLine = m_read.ReadLine();
            while (!m_read.EndOfStream)
            {
                if (string.IsNullOrEmpty(sLine))
                {
                    sLine = m_read.ReadLine();
                }
                else
                {
                    sLine = ThreeStars(m_read, sLine);
                }
            }
            return bRes;
        }

        /// <summary>
        /// 菜单第一层：***菜单标识，***toolbar（工具栏），***Accelerator（快捷键），***HelpStrings（备忘）
        /// </summary>
        /// <param name="rd"></param>
        private string ThreeStars(StreamReader rd, string s3Star)
        {

            string sLine;
            // A line starting with exactly two stars is a group header, not a section. Such a line
            // arrives here when a group or section loop broke on it. It goes to the group parser
            // for the current kind. In accelerator and help sections the result is an empty
            // string, which Load then skips.
            if (s3Star.Length > 2 && s3Star.Substring(0, 2) == "**" && s3Star.Substring(2, 1) != "*")
            {
                if (m_menuType == EnumMenuType.EnumToolBar)
                {
                    sLine = ToolBarTwo_Stars(rd, s3Star);
                }
                else if (m_menuType == EnumMenuType.EnumToplevel)
                {
                    sLine = TwoStars(rd, s3Star);
                }
                else
                {
                    sLine = string.Empty;
                }

                return sLine;
            }
            //三个星
            string sName = s3Star.Replace("***", "");
            ClassicMenu m3 = new ClassicMenu();

            // The section name is the header with every "***" removed, e.g. "***TOOLBARS" gives
            // "TOOLBARS". The keyword tests are case-insensitive substring checks taken in this
            // order, so the first match decides the kind.
            if (sName.ToUpper().Contains("TOOLBARS"))
            {
                m_menuType = EnumMenuType.EnumToolBar;
                // The toolbar node is pushed here and again below, but the end of this method pops
                // it only once. It therefore stays on the stack as the parent that
                // ToolBarTwo_Stars attaches toolbars to.
                m_stackMenu.Push(m3);
            }
            else if (sName.ToUpper().Contains("ACCELERATORS"))
            {
                // Pops a node left on the stack, such as the toolbar section's extra copy, before
                // this section's node is pushed.
                if (m_stackMenu.Count > 0) m_stackMenu.Pop();
                m_menuType = EnumMenuType.EnumAccelerator;
            }
            else if (sName.ToUpper().Contains("HELPSTRINGS"))
            {
                m_menuType = EnumMenuType.EnumHelpString;
                if (m_stackMenu.Count > 0) m_stackMenu.Pop();
            }
            else if (sName.ToUpper().Contains("TABLET"))
            {
                // Reads the rest of the file, so the loop below sees null at once and nothing
                // after this header is parsed. The node is still recorded.
                rd.ReadToEnd();
            }

            m3.sID = sName;

            m_3Menu.Add(m3);

            m_stackMenu.Push(m3);

            sLine = rd.ReadLine();
            while (sLine != null)
            {
                // A new section header ends this section. That line is returned to Load
                // unconsumed, and Load passes it back here.
                if (sLine.Contains("***"))
                {
                    break;
                }
                if (string.Empty == sLine)
                {
                    sLine = rd.ReadLine();
                    continue;
                }

                // Three-star lines were caught above, so this branch handles group headers.
                if (sLine.Contains("**"))
                {

                    if (m_menuType == EnumMenuType.EnumToolBar)
                    {
                        sLine = ToolBarTwo_Stars(rd, sLine);
                    }
                    else if (m_menuType == EnumMenuType.EnumToplevel)
                    {
                        sLine = TwoStars(rd, sLine);
                    }

                    // The group parser returns the line that stopped it. A header is handed back
                    // unread, and a two-star line then comes back through Load to the two-star
                    // branch at the top of this method.
                    if (sLine.Contains("***") || sLine.Contains("**"))
                    {
                        break;
                    }
                }

                if (m_menuType == EnumMenuType.EnumAccelerator)
                {
                    // Accelerator and HelpString consume lines until a header or end of file. They
                    // return the stopping line, or an empty string at the end.
                    sLine = Accelerator(rd, sLine);
                }
                else if (m_menuType == EnumMenuType.EnumHelpString)
                {
                    sLine = HelpString(rd, sLine);
                }
                else
                {
                    // In menu and toolbar sections, loose lines outside any group are collected
                    // into the section node's sCommand, each followed by CR LF.
                    m3.sCommand += sLine + "\r\n";
                }


                if (sLine.Contains("***") || sLine.Contains("**"))
                {
                    break;
                }

                sLine = rd.ReadLine();
            }
            // Removes the node pushed just before the loop. For toolbars the earlier extra push
            // remains.
            m_stackMenu.Pop();
            return sLine;
        }


        /// <summary>
        /// 备忘标签
        /// </summary>
        /// <param name="rd"></param>
        /// <param name="s3Star"></param>
        /// <returns></returns>
        private string HelpString(StreamReader rd, string s3Star)
        {
            string line = s3Star;
            char[] delimiters = new char[] { '[' };
            while (line != null)
            {
                ClassicMenu m3 = new ClassicMenu();
                m3.eType = EnumMenuControlType.EnumHelpString;
                if (string.IsNullOrEmpty(line))
                {
                    line = rd.ReadLine();
                    continue;
                }
                if (line.Contains("***") || line.Contains("**"))
                {
                    break;
                }
                // Splits on '['. The text before it is the ID, and the next part with every ']'
                // removed is the help text; any part after a second '[' is dropped. E.g. "ID_Open
                // [Opens a file]" gives ID "ID_Open" and text "Opens a file". Lines without '['
                // are skipped.
                string[] strArr = line.Split(delimiters);
                if (strArr.Length < 2)
                {
                    line = rd.ReadLine();
                    continue;
                }
                m3.sID = strArr[0].Trim();
                m3.sHelpString = strArr[1].Replace("]", "").Trim();

                line = rd.ReadLine();

                // Each entry goes under the node on top of the stack, which is the help-string
                // section node pushed by ThreeStars.
                m_stackMenu.Peek().SubMenus.Add(m3);
            }

            // At end of file ReadLine gives null. It is returned as an empty string so callers can
            // call Contains on it.
            return line ?? string.Empty;
        }
        /// <summary>
        /// 快捷键映射
        /// </summary>
        /// <param name="rd"></param>
        /// <param name="s3Star"></param>
        /// <returns></returns>
        private string Accelerator(StreamReader rd, string s3Star)
        {
            string line = s3Star;

            while (line != null)
            {
                if (string.IsNullOrEmpty(line))
                {
                    line = rd.ReadLine();
                    continue;
                }
                ClassicMenu m3 = new ClassicMenu();
                m3.eType = EnumMenuControlType.EnumAccelerator;
                if (line.Contains("***") || line.Contains("**"))
                {
                    break;
                }
                int index = line.IndexOf('[');
                // This is the "ID... [key]" form. The ID is the text before the character that
                // precedes '[', and the key is everything after '[' with ']' removed. E.g.
                // "ID_Copy [CTRL+C]" gives ID "ID_Copy" and key "CTRL+C". Lines matching neither
                // form are skipped. The StartsWith test is case-sensitive.
                if (line.StartsWith("ID"))
                {
                    string sID = line.Substring(0, index - 1);
                    m3.sID = sID.Trim();
                    m3.sAccKey = line.Substring(index + 1).Replace("]", "").Trim();

                    m_stackMenu.Peek().SubMenus.Add(m3);
                }
                else if (line.StartsWith("[CONTROL"))
                {
                    // This is the "[CONTROL...]command" form. The bracketed text becomes sAccKey
                    // and the text after the first ']' becomes sCommand, so these entries have no
                    // sID. E.g. "[CONTROL+K]CMD" gives key "CONTROL+K" and command "CMD".
                    char[] chArr = new char[] { ']' };
                    string[] strArr = line.Split(chArr);
                    m3.sAccKey = strArr[0].Replace("[", "").Trim();
                    m3.sCommand = strArr[1].Trim();

                    m_stackMenu.Peek().SubMenus.Add(m3);
                }
                line = rd.ReadLine();
            }
            return line ?? string.Empty;
        }

        /// <summary>
        /// 工具条二级菜单
        /// </summary>
        /// <param name="rd"></param>
        /// <param name="s3Star"></param>
        /// <returns></returns>
        private string ToolBarTwo_Stars(StreamReader rd, string s3Star)
        {
            // The ID is the header with every "**" removed. If the line right after the header
            // also contains "**", it is taken as sAlize and consumed.
            string id = s3Star.Replace("**", "");
            ClassicMenu m3 = new ClassicMenu();
            m3.sID = id;
            string line = rd.ReadLine();
            if (line.Contains("**"))
            {
                string toolBarAli = line.Replace("**", "");
                m3.sAlize = toolBarAli;
                line = rd.ReadLine();
            }

            m_stackMenu.Push(m3);
            // The loop stops at any header line, which is returned unconsumed, or once the stream
            // is exhausted.
            while (!rd.EndOfStream)
            {
                if (line.Contains("***") || line.Contains("**"))
                {
                    break;
                }
                if (string.IsNullOrEmpty(line))
                {
                    line = rd.ReadLine();
                    continue;
                }

                char[] delimiters = new char[] { '[' };
                // Splits only at the first '['. Lines are skipped if they have no '[', if they
                // have nothing before '[' and are not a "--]" separator, or if they start with
                // "//".
                string[] strArr = line.Split(delimiters, 2, StringSplitOptions.None);

                //排除是命令和控件的行
                if (strArr == null || strArr.Count() != 2 || (string.IsNullOrEmpty(strArr[0].Trim()) && !strArr[1].Contains("--]")) || line.Substring(0, 2).CompareTo("//") == 0)
                {
                    line = rd.ReadLine();
                    continue;
                }
                // Each accepted line becomes a child of this toolbar node, which is on top of the
                // stack.
                ClassicMenu m2 = GetToolBar(line, strArr);
                m_stackMenu.Peek().SubMenus.Add(m2);

                line = rd.ReadLine();
            }
            // Pops the toolbar node and adds it under the node now on top. Within a toolbar
            // section that node is the section's extra copy.
            m_stackMenu.Pop();

            if (m_stackMenu.Peek() != null)
            {
                m_stackMenu.Peek().SubMenus.Add(m3);
            }

            return line;
        }
        /// <summary>
        /// 菜单二级菜单
        /// </summary>
        /// <param name="rd"></param>
        /// <param name="s3Star"></param>
        /// <returns></returns>
        private string TwoStars(StreamReader rd, string s3Star)
        {
            string id = s3Star.Replace("**", "");
            ClassicMenu m3 = new ClassicMenu();
            m3.sID = id;
            string line = rd.ReadLine();
            if (line.Contains("**"))
            {
                string toolBarAli = line.Replace("**", "");
                m3.sAlize = toolBarAli;
                line = rd.ReadLine();
            }

            m_stackMenu.Push(m3);
            while (!rd.EndOfStream)
            {
                if (line.Contains("***") || line.Contains("**"))
                {
                    break;
                }
                if (string.IsNullOrEmpty(line))
                {
                    line = rd.ReadLine();
                    continue;
                }

                char[] delimiters = new char[] { '[' };
                // Uses the same line filtering as ToolBarTwo_Stars.
                string[] strArr = line.Split(delimiters, 2, StringSplitOptions.None);

                //排除是命令和控件的行
                if (strArr == null || strArr.Count() != 2 || (string.IsNullOrEmpty(strArr[0].Trim()) && !strArr[1].Contains("--]")) || line.Substring(0, 2).CompareTo("//") == 0)
                {
                    line = rd.ReadLine();
                    continue;
                }
                ClassicMenu m2 = GetMenu(line, strArr);

                bool bAdd = true;
                // A remainder starting with "->" opens a submenu. The item is added to the current
                // parent, its label loses the marker, and it is pushed so the following items nest
                // under it. Both marker tests need more than three characters after '['.
                if (strArr[1].Trim().Length > 3 && strArr[1].Trim().Substring(0, 2) == "->")
                {
                    m_stackMenu.Peek().SubMenus.Add(m2);
                    m2.sLabel = m2.sLabel.Substring(2);
                    m_stackMenu.Push(m2);

                    bAdd = false;
                }
                else if (strArr[1].Trim().Length > 3 && strArr[1].Trim().Substring(0, 2) == "<-")
                {
                    // A "<-" item is the last one in its submenu. It is added to the open submenu,
                    // which is then popped. E.g. "A [->Tools]", "B [Item]", "C [<-Last]" put B and
                    // C under Tools.
                    m2.sLabel = m2.sLabel.Substring(2);
                    m_stackMenu.Peek().SubMenus.Add(m2);
                    m_stackMenu.Pop();

                    bAdd = false;
                }

                if (bAdd)
                {
                    m_stackMenu.Peek().SubMenus.Add(m2);
                }

                line = rd.ReadLine();
            }
            // Pops the group node and, when a node remains below it, adds the group to that node
            // (normally the section).
            m_stackMenu.Pop();

            if (m_stackMenu.Count > 0)
            {
                m_stackMenu.Peek().SubMenus.Add(m3);
            }

            return line;
        }

        private ClassicMenu GetToolBar(string sLine, string[] sArr)
        {
            ClassicMenu m = new ClassicMenu();
            // Any line containing "--]" becomes a separator with no ID.
            if (sLine.Contains("--]"))
            {
                m.IsSeparator = true;
                m.eType = EnumMenuControlType.EnumSeparator;
                return m;
            }

            char[] delimiters2 = new char[] { ',' };
            char[] signArr = new char[] { ']' };
            string[] arr3 = null;

            // For _TOOLBAR lines, the text between the first '(' and the first ')' is split on
            // commas. The parts become the label (quotes removed) and then sLayout, sShow, sLeft,
            // sRight and sInt, which are kept untrimmed.
            if (sLine.ToUpper().Contains("_TOOLBAR"))
            {
                int tagIndex = sArr[1].IndexOf('(');
                int tagIndex2 = sArr[1].IndexOf(')');
                string sTemp = sArr[1].Substring(tagIndex + 1, tagIndex2 - tagIndex - 1);

                string[] arr2 = sTemp.Split(delimiters2);
                m.sLabel = arr2[0].Replace("\"", "");
                m.sLayout = arr2[1];
                m.sShow = arr2[2];
                m.sLeft = arr2[3];
                m.sRight = arr2[4];
                m.sInt = arr2[5];
            }
            else if (sLine.ToUpper().Contains("_BUTTON"))
            {
                // For _BUTTON lines, the first three comma fields inside the parentheses are the
                // label, small image and large image. The command is the untrimmed text after the
                // first ']'. E.g. _Button("Open", "s.bmp", "l.bmp")]OPEN gives label Open, images
                // s.bmp and l.bmp, and command OPEN.
                int tagIndex = sArr[1].IndexOf('(');
                int tagIndex2 = sArr[1].IndexOf(')');
                string sTemp = sArr[1].Substring(tagIndex + 1, tagIndex2 - tagIndex - 1);

                string[] arr2 = sTemp.Split(delimiters2);
                m.sLabel = arr2[0].Replace("\"", "");
                m.sSmallImage = arr2[1].Replace("\"", "").Trim();
                m.sLargeImage = arr2[2].Replace("\"", "").Trim();

                arr3 = sArr[1].Split(signArr);
                m.sCommand = arr3[1];
                m.eType = EnumMenuControlType.EnumToolBarButton;
            }
            else if (sLine.ToUpper().Contains("_CONTROL"))
            {
                // For _CONTROL lines, the whole text inside the parentheses becomes the label,
                // unsplit.
                m.eType = EnumMenuControlType.EnumControl;
                int tagIndex = sArr[1].IndexOf('(');
                int tagIndex2 = sArr[1].IndexOf(')');
                m.sLabel = sArr[1].Substring(tagIndex + 1, tagIndex2 - tagIndex - 1);
            }
            // Every non-separator line, including one matching no keyword, takes its ID from the
            // trimmed text before '['.
            m.sID = sArr[0].Trim();
            return m;
        }
        private ClassicMenu GetMenu(string sLine, string[] sArr)
        {
            ClassicMenu m = new ClassicMenu();
            if (sLine.Contains("--]"))
            {
                m.IsSeparator = true;
                m.eType = EnumMenuControlType.EnumSeparator;
            }
            else
            {

                // The part after '[' is split at its first ']'. The text before is the label and
                // the text after is the command. E.g. "ID_New [&New]CMD" gives label "&New" and
                // command "CMD". An empty remainder leaves the command empty. eType is not set
                // here.
                m.sID = sArr[0].Trim();
                char[] delimiters = new char[] { ']' };
                string[] strArr = sArr[1].Split(delimiters, 2, StringSplitOptions.None);
                m.sLabel = TrimString(strArr[0].Trim(), "[");
                m.sCommand = strArr[1] == string.Empty ? string.Empty : TrimString(strArr[1].Trim(), "]");
            }


            return m;
        }
        /// <summary>
        /// Removes every occurrence of the mask, not only at the ends. E.g. ("a]b]", "]") gives
        /// "ab".
        /// </summary>
        private string TrimString(string sSourc, string sMask)
        {
            return sSourc.Replace(sMask, "");
        }


        #region **************转换生成2010菜单文件
        /// <summary>
        /// 保存菜单文件
        /// </summary>
        /// <param name="sFile"></param>
        /// <returns></returns>
        public override bool Save(string sFile)
        {
            return base.Save(sFile);
        }

        /// <summary>
        /// 获取宏转换信息
        /// </summary>
        /// <returns></returns>
        public List<ZwMenuMacro> GetAllMacro()
        {
            List<ZwMenuMacro> lstMacro = new List<ZwMenuMacro>();

            foreach (var menu in m_3Menu)
            {
                if (menu.SubMenus.Count == 0)
                {
                    continue;
                }

                // Macros build up in one list across all sections. An ID found again in a later
                // section, compared case-insensitively, updates the same macro; this is how help
                // strings reach menu macros.
                GeneratorMacro(lstMacro, menu, null);
            }

            return lstMacro;
        }
        /// <summary>
        /// 获取菜单组转换信息
        /// </summary>
        /// <returns></returns>
        public List<ZwPopMenu> GetAllPopMenu()
        {
            // Clears the list first so repeated calls do not duplicate results. GeneratorPop adds
            // nested pops to this same list, so they come before the pop that refers to them.
            m_pops.Clear();

            foreach (var menu in m_3Menu)
            {
                if (menu.SubMenus.Count == 0)
                {
                    continue;
                }
                // Only sections holding exactly one group are converted. That group becomes the
                // top pop menu.
                if (menu.SubMenus.Count == 1)
                {
                    ZwPopMenu pop = GeneratorPop(menu.SubMenus[0], null);
                    if (pop != null)
                    {
                        // Replaces the Alias1 set from the group's label with the section name.
                        pop.Alias1 = menu.sID;                        
                        m_pops.Add(pop);
                    }
                }
                
            }
            return m_pops;
        }

        /// <summary>
        /// 转换菜单
        /// </summary>
        /// <param name="menu"></param>
        /// <param name="parentMenu"></param>
        /// <returns></returns>
        private ZwPopMenu GeneratorPop(ClassicMenu menu, ClassicMenu parentMenu)
        {
            // Only EnumMenuPop nodes convert; this includes group nodes, whose eType is never set.
            // A non-null parent yields null, and the only call passes null.
            if (menu.eType != EnumMenuControlType.EnumMenuPop)
            {
                return null;
            }
            if (parentMenu == null)
            {
                ZwPopMenu popSpan = new ZwPopMenu();
                popSpan.UID = menu.sID;
                popSpan.Alias1 = menu.sLabel;
                popSpan.Alias2 = menu.sAlize;
                popSpan.hasDiesel = "false";

                if (menu.SubMenus != null)
                {
                    foreach (var subMenu1 in menu.SubMenus)
                    {
                        // A child with children of its own becomes a separate pop menu. Each of
                        // its children becomes an item, the pop is added to m_pops, and the top
                        // pop gets a reference pointing at it through pUID. Deeper children are
                        // converted as plain items.
                        if (subMenu1.SubMenus.Count > 0)
                        {
                            ZwPopMenu pop = new ZwPopMenu();
                            pop.UID = subMenu1.sID;
                            foreach (var subMenu2 in subMenu1.SubMenus)
                            {
                                pop.MenuItems.Add(GeneratorPopItem(pop, subMenu2, subMenu1));
                            }

                            m_pops.Add(pop);

                            ZwPopMenuRef popRef = new ZwPopMenuRef();
                            // The "N" format gives 32 hex digits with no hyphens, so every
                            // reference gets a fresh UID.
                            popRef.UID = System.Guid.NewGuid().ToString("N");
                            popRef.pUID = pop.UID;
                            popSpan.MenuItems.Add(popRef);
                        }
                        else
                        {
                            // Children without children of their own become items directly in the
                            // top pop.
                            popSpan.MenuItems.Add(GeneratorPopItem(popSpan, subMenu1, menu));
                        }
                    }
                }
                return popSpan;
            }
            return null;
        }

        /// <summary>
        /// 菜单组转换信息
        /// </summary>
        /// <param name="menu"></param>
        /// <param name="parentMenu"></param>
        /// <returns></returns>
        private ZwPopMenuItemBase GeneratorPopItem(ZwPopMenu pop, ClassicMenu menu, ClassicMenu parentMenu)
        {
            ZwPopMenuItem item = new ZwPopMenuItem();
            item.hasDiesel = "false";

            // A separator carries only its flags. Other items get the label as text, a fresh UID,
            // and the menu ID as the macro reference, which links them to the macro GeneratorMacro
            // creates under that ID.
            if (menu.eType == EnumMenuControlType.EnumSeparator)
            {
                item.IsSeparator = "true";
                return item;
            }
            item.IsSeparator = "false";
            item.NameRef.sText = menu.sLabel;
            item.UID = System.Guid.NewGuid().ToString("N");
            item.MenuItem.MacroRef.MenuMacroID = menu.sID;
            return item;
        }

        /// <summary>
        /// 生成宏信息
        /// </summary>
        /// <param name="macros"></param>
        /// <param name="menu"></param>
        /// <param name="parentMenu"></param>
        private void GeneratorMacro(List<ZwMenuMacro> macros, ClassicMenu menu, ClassicMenu parentMenu)
        {
            // Recurses down to leaves. Only leaf nodes produce macros, and each child is passed
            // along with its immediate parent.
            if (menu.SubMenus.Count > 0)
            {
                foreach (var submenu in menu.SubMenus)
                {
                    GeneratorMacro(macros, submenu, menu);
                }
            }
            else
            {
                // Leaves without a command or a parent are skipped, except help strings. Those are
                // kept so their text can be attached to a macro with the same ID.
                if (string.IsNullOrEmpty(menu.sCommand) || parentMenu == null)
                {
                    if (menu.eType != EnumMenuControlType.EnumHelpString)
                    {
                        return;
                    }
                }

                // Looks up an existing macro by UID, ignoring case. If none is found, a new one is
                // appended before its fields are set.
                ZwMenuMacro macro = macros.Find(s => string.Compare(menu.sID, s.UID, true) == 0);
                if (macro == null)
                {
                    macro = new ZwMenuMacro();
                    macros.Add(macro);
                }
                // This branch covers ordinary menu items. The label loses any "->" and "<-"
                // markers and then passes through TrimMacro, TrimAccelerator and
                // TrimAcceleratorKey, in that order.
                if (menu.eType == EnumMenuControlType.EnumMenuPop)
                {
                    macro.UID = menu.sID;
                    macro.Macro.Command = menu.sCommand;

                    string sName = menu.sLabel.Replace("->", "").Replace("<-", "");
                    sName = TrimMacro(sName);

                    sName = TrimAccelerator(sName);
                    sName = TrimAcceleratorKey(sName);
                    macro.Macro.Name.sText = sName;
                    // type holds the ID of the immediate parent, such as the group or the submenu
                    // item the entry sits under.
                    macro.Macro.type = parentMenu.sID;
                }
                else if (menu.eType == EnumMenuControlType.EnumToolBarButton)
                {
                    macro.UID = menu.sID;
                    macro.Macro.Command = menu.sCommand;

                    string sName = menu.sLabel.Replace("->", "").Replace("<-", "");

                    sName = TrimMacro(sName);

                    sName = TrimAccelerator(sName);

                    sName = TrimAcceleratorKey(sName);

                    macro.Macro.Name.sText = sName;
                    macro.Macro.type = parentMenu.sID;

                    // Images are copied only for toolbar buttons.
                    macro.Macro.sSmallImage = menu.sSmallImage;
                    macro.Macro.sLargeImage = menu.sLargeImage;
                }
                else if (menu.eType == EnumMenuControlType.EnumHelpString)
                {
                    // Help strings set only the help text. When the ID already matched an earlier
                    // menu or button, that macro gains the text.
                    macro.Macro.HelpString.sText = menu.sHelpString;
                }

            }
        }

        /// <summary>
        /// 去掉不兼容字符
        /// </summary>
        /// <param name="sName"></param>
        /// <returns></returns>
        private string TrimMacro(string sName)
        {
            if (!sName.Contains('$'))
            {
                return sName;
            }

            string sRetest = sName;

            Stack<string> icStack = new Stack<string>();

            // Scans from the start, skipping the first '$' and tracking open '(' on a stack. The
            // cut comes after the first character at which no '(' is open. E.g. "$(if,x)Open"
            // gives "Open". If a '(' is never closed, iResult stays 0 and the name is returned
            // whole.
            int iTemp = -1;
            int iResult = 0;
            int count = 0;
            foreach (var c in sName)
            {
                if (c == '$' && iTemp < 0)
                {
                    iTemp = count;
                    count++;
                    continue;
                }
                else if (c == '(')
                {
                    icStack.Push("(");
                    count++;
                    continue;
                }
                else if (c == ')')
                {
                    icStack.Pop();
                    count++;
                }
                else
                {
                    count++;
                }
                if (icStack.Count == 0)
                {
                    iResult = count;
                    break;
                }
            }
            sRetest = sName.Substring(iResult);

            return sRetest;
        }

        /// <summary>
        /// 去掉管理器显示信息
        /// </summary>
        /// <param name="sName"></param>
        /// <returns></returns>
        private string TrimAccelerator(string sName)
        {
            // "\\t" is a backslash followed by 't', two characters, not a tab. The name is cut at
            // the first such pair, e.g. Copy\tCtrl+C gives Copy.
            if (!sName.Contains("\\t"))
            {
                return sName;
            }

            int ind = sName.IndexOf("\\t");

            return sName.Substring(0, ind);
        }

        /// <summary>
        /// 去掉快捷键信息
        /// </summary>
        /// <param name="sName"></param>
        /// <returns></returns>
        private string TrimAcceleratorKey(string sName)
        {
            // If "(&" occurs, the four characters starting there, such as "(&O)", are removed
            // wherever that text appears, and other '&' characters are kept. E.g. "Open(&O)" gives
            // "Open".
            if (sName.Contains("(&"))
            {
                int ind = sName.IndexOf("(&");

                string sRes = sName.Substring(ind, 4);

                return sName.Replace(sRes, "");
            }

            else
            {
                // Otherwise every '&' is removed, e.g. "&Open" gives "Open".
                return sName.Replace("&", "");
            }
        }
        #endregion
    }
}
