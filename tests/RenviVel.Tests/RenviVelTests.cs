/*
 * Checks the data behind the dialogs that runs without WPF: layer state names, the VBA project and
 * published sheet lists, field names and their categories, cell styles, and the culture switch for
 * the resource strings. Each test builds the default collections and compares them with fixed
 * expected values, so any change to those defaults shows up here.
 */
using System.Collections.Generic;
using System.Globalization;
using System.Linq;
using RenviVel;
using RenviVel.Properties;
using Xunit;

namespace RenviVel.Tests
{
    // The dialogs' data that runs without WPF: the lists they bind and the strings they show.
    // One class: Ini.SetCulture changes the strings for all.
    public class RenviVelTests
    {
        [Fact]
        public void LayerStateNamesShowSpaceAndSameAsFromTheResources()
        {
            LayerStateName layout = new LayerStateName("Plan", false, false, "d");
            LayerStateName made = new LayerStateName("UnnamedState");

            // The four-argument constructor with false, false shows Layout and no. The name-only
            // constructor gives Model and yes, both taken from the resources.
            Assert.Equal(new[] { "Layout", "no" }, new[] { layout.Space, layout.SameAs });
            Assert.Equal(new[] { "Model", "yes" }, new[] { made.Space, made.SameAs });
            // The default myLayerState list holds three states with these spaces, in this order.
            Assert.Equal(new[] { "Model", "Layout", "Model" }, new myLayerState().Select(s => s.Space));
        }

        [Fact]
        public void VbaProjectsAreTheSameOnlyByNameAndPositionSoALoadedFileIsFoundAgain()
        {
            VBAProjects projects = new VBAProjects();

            // The default list holds "ZALDELIX Project1" with this path at index 1; a project not
            // yet added gives -1.
            Assert.Equal(1, projects.IndexOf(new VBAProject("ZALDELIX Project1", @"d:\progrme files\simpleline.zvb")));
            Assert.Equal(-1, projects.IndexOf(new VBAProject("LoadedProject", @"c:\123.zvb")));
            projects.Add(new VBAProject("LoadedProject", "/tmp/a.zvb"));
            // Add appends after the three defaults, so a new object with the same name and path is
            // found at index 3.
            Assert.Equal(3, projects.IndexOf(new VBAProject("LoadedProject", "/tmp/a.zvb")));
        }

        [Fact]
        public void APublishedSheetListsTheDefaultPageSetupFirstAndIsFoundByItsName()
        {
            PublishedFile sheet = new PublishedFile("Drawing2_Model", new List<string> { "ps1", "ps2" });

            // The default page setup is placed before the given ones, so two page setups give
            // three items.
            Assert.Equal(new[] { "Default page setup", "ps1", "ps2" }, sheet.PageSetups);
            Assert.Equal(3, sheet.NumOfItems);
            // The default PublishedFiles find Drawing1_Layout2 at index 2 even when the page setup
            // list is empty.
            Assert.Equal(2, new PublishedFiles().IndexOf(new PublishedFile("Drawing1_Layout2", new List<string>())));
        }

        [Fact]
        public void FieldNamesFallIntoTheCategoriesTheFilterOffersAndTheFirstShowsAll()
        {
            List<string> types = new FieldTypeCollection().Select(t => t.Name).ToList();
            FieldNamesCollection names = new FieldNamesCollection();

            Assert.Equal(7, types.Count);
            Assert.Equal(RenviVelRes.ID_Field_Type1, types[0]);
            Assert.Equal(25, names.Count);
            Assert.All(names, n => Assert.Contains(n.Category, types.Skip(1)));
            // The first, show-all category holds no names; the others hold 4+9+1+2+2+7 = 25, which
            // is every field name.
            Assert.Equal(new[] { 0, 4, 9, 1, 2, 2, 7 }, types.Select(t => names.Count(n => n.Category == t)));
        }

        [Fact]
        public void CellStylesStartWithTheBuiltInOnesAndTakeTheUsersAfter()
        {
            myCellStyles styles = new myCellStyles();
            styles.Add(new CellStyleItem("Mine", true));

            Assert.Equal(new[] { "Title", "Header", "Data", "Mine" }, styles.Select(s => s.ToString()));
            // The built-in Title, Header and Data come first and are not user-defined; the added
            // style follows them.
            Assert.Equal(new[] { false, false, false, true }, styles.Select(s => s.IsUserDefined));
        }

        [Fact]
        public void SetCultureSwitchesTheStringsByNameOrLocaleIdAndRefusesAnUnknownCulture()
        {
            try
            {
                Ini.SetCulture("en-US");
                Assert.Equal("Continue", RenviVelRes.ID_NewDimStyle_ContinueTitle);
                // The locale id 2052 is accepted in place of a culture name and selects zh-CN.
                Ini.SetCulture("2052");
                Assert.Equal("zh-CN", RenviVelRes.Culture.Name);
                Assert.Equal("继续", RenviVelRes.ID_NewMleaderStyle_ContinueTitle);

                // An unknown name throws and leaves the previous culture in place.
                Assert.Throws<CultureNotFoundException>(() => Ini.SetCulture("xx-unknown"));
                Assert.Equal("zh-CN", RenviVelRes.Culture.Name);
            }
            finally
            {
                // Resetting to null makes the resources follow the current UI culture again for
                // the other tests.
                RenviVelRes.Culture = null;
            }
        }
    }
}
