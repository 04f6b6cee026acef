/*
 * Checks that ZwMnuFile reads a classic menu file into macros and pop menus. Each test loads a
 * file with Load, then reads the result back through GetAllMacro and GetAllPopMenu and compares
 * it, flattened to strings, with an expected list. Sample files come from CuiFileTests.CopySample.
 * The stray-line test writes its own menu text into the folder of such a copy.
 */
using System.Collections.Generic;
using System.IO;
using System.Linq;
using GarreBex;
using Xunit;
using ZwRibbonBase;

namespace GarreBex.Tests
{
    // Classic menu conversion on Data/Sample.mnu (a pop menu with a cascade, two toolbars,
    // ***HELPSTRINGS followed by ***ACCELERATORS).
    public class MnuFileTests
    {
        [Fact]
        public void MnuConvertsToMacrosAndPopMenus()
        {
            ZwMnuFile mnu = new ZwMnuFile();
            Assert.True(mnu.Load(CuiFileTests.CopySample("Sample.mnu", "Sample")));

            // Each macro is flattened to UID, name, command, type and help string joined by
            // spaces. The type field holds the owning menu or toolbar, so ID_Dxf carries
            // ID_MnExport and ID_New carries FILE. A macro with no help string ends in a trailing
            // space, as with "ID_Open Open... ^C^C_open FILE ".
            List<ZwMenuMacro> macros = mnu.GetAllMacro();
            Assert.Equal(
                new[] { "ID_New New... ^C^C_new FILE Creates a new drawing", "ID_Open Open... ^C^C_open FILE ",
                        "ID_Dxf DXF ^C^C_dxfout ID_MnExport ", "ID_Wmf WMF ^C^C_wmfout ID_MnExport ", "ID_Quit Exit ^C^C_quit FILE ",
                        "ID_Line Line ^C^C_line TB_DRAW Creates straight line segments", "ID_Circle Circle ^C^C_circle TB_DRAW ",
                        "ID_Erase Erase ^C^C_erase TB_MODIFY " },
                macros.Select(m => m.UID + " " + m.Macro.Name.sText + " " + m.Macro.Command + " " + m.Macro.type + " " + m.Macro.HelpString.sText));
            // The toolbar entry's small image is carried onto the macro it refers to.
            Assert.Equal("ICON_16_LINE", macros.Single(m => m.UID == "ID_Line").Macro.sSmallImage);

            List<ZwPopMenu> pops = mnu.GetAllPopMenu();
            ZwPopMenu file = pops.Single(p => p.UID == "FILE");
            Assert.Equal("POP1", file.Alias1);
            // Items are encoded so one string list covers all kinds: a sub-menu reference becomes
            // "->" plus its pUID, a separator becomes "-" (IsSeparator is compared with the string
            // "true"), and anything else becomes its macro id.
            Assert.Equal(
                new[] { "ID_MnFile", "ID_New", "ID_Open", "-", "->ID_MnExport", "ID_Quit" },
                file.MenuItems.Select(i => i is ZwPopMenuRef ? "->" + ((ZwPopMenuRef)i).pUID
                    : ((ZwPopMenuItem)i).IsSeparator == "true" ? "-" : ((ZwPopMenuItem)i).MenuItem.MacroRef.MenuMacroID));
            Assert.Equal(new[] { "ID_Dxf", "ID_Wmf" },
                pops.Single(p => p.UID == "ID_MnExport").MenuItems.Select(i => ((ZwPopMenuItem)i).MenuItem.MacroRef.MenuMacroID));
        }

        [Fact]
        public void MnuLoadSkipsStrayLinesAndKeepsTheLastLineOfTheFile()
        {
            // a second menu in one pop section, a comment among the help strings, no blank line at the end
            string path = Path.Combine(Path.GetDirectoryName(CuiFileTests.CopySample("Sample.mnu", "Unused")), "Stray.mnu");
            // Two menus share the ***POP1 section, a // line sits among the help strings, and the
            // help key is written ID_NEW while the macro is ID_New. The expected result pairs
            // ID_New with that help text and lists no other macro.
            File.WriteAllText(path, "***POP1\r\n**FILE\r\nID_New [&New]^C^C_new\r\n**EDIT\r\nID_Undo [&Undo]^C^C_u\r\n\r\n"
                + "***HELPSTRINGS\r\n// help of the file menu\r\nID_NEW [Creates a new drawing]\r\n");
            ZwMnuFile mnu = new ZwMnuFile();

            Assert.True(mnu.Load(path));

            Assert.Equal(new[] { "ID_New ^C^C_new Creates a new drawing" },
                mnu.GetAllMacro().Select(m => m.UID + " " + m.Macro.Command + " " + m.Macro.HelpString.sText));
        }

        [Fact]
        public void MnuLoadOfAMissingFileCreatesNone()
        {
            string path = Path.Combine(Path.GetDirectoryName(CuiFileTests.CopySample("Sample.mnu", "Unused")), "Missing.mnu");

            // A missing path makes Load throw an IOException rather than return false, and the
            // next check shows Load did not create the file.
            Assert.ThrowsAny<IOException>(() => new ZwMnuFile().Load(path));
            Assert.False(File.Exists(path));
        }
    }
}
