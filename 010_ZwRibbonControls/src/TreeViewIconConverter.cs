/*
 * Chooses a 16-pixel icon for a tree-view header and returns it as a BitmapImage built from a
 * relative Uri. String headers are matched, ignoring case, against localized names fetched from
 * ZwWpfHelp.m_ResCenter and against two ZwCUIFile node-name constants; any other header is matched
 * by its runtime type, and a few types also look at an Id or CtrName. Tests run in order and the
 * first match wins. A type that matches none keeps the initial path, while an unmatched string
 * gets its own fallback. ConvertBack throws, so the converter works only one-way.
 */
using System;
using System.Windows.Data;
using System.Windows.Media.Imaging;

using ZwRibbonBase;
using GarreBex;

namespace ZwRibbonControls
{
    /// <summary>
    /// 用于根据作为TreeViewItem的Header的各种数据类型，查找相关的图标文件并装载。
    /// </summary>
    class TreeViewIconConverter : IValueConverter
    {
        public object Convert(object value, Type targetType, object parameter,
            System.Globalization.CultureInfo culture)
        {

            // Only null is rejected here; unlike the layer converters, there is no empty-string
            // check.
            if (value == null)
            {
                return null;
            }

            // Kept only for headers whose type matches none of the branches below.
            string imagePath = "..\\ZWRC_16_RIBBONTAB.ico";
            if (value is string)
            {
                // The third argument true makes each comparison case-insensitive. Each branch
                // fetches its resource text again, so a header that matches late triggers one
                // lookup for every earlier branch.
                if (string.Compare(value.ToString(), ZwWpfHelp.m_ResCenter.GetResource("ID_RB3004", EnumResourceType.Ribbon).ToString(), true) == 0)
                {
                    imagePath = "..\\Image\\ZWRC_16_ZALDELIX.ico";
                }
                else if (string.Compare(value.ToString(), ZwWpfHelp.m_ResCenter.GetResource("ID_RB3005", EnumResourceType.Ribbon).ToString(), true) == 0)
                {
                    imagePath = "..\\Image\\TreeNode\\ZWRC_16_WORKSPACE.ico";
                }
                else if (string.Compare(value.ToString(), ZwWpfHelp.m_ResCenter.GetResource("ID_RB3006", EnumResourceType.Ribbon).ToString(), true) == 0)
                {
                    imagePath = "..\\Image\\TreeNode\\ZWRC_16_QAT.ico";
                }
                else if (string.Compare(value.ToString(), ZwWpfHelp.m_ResCenter.GetResource("ID_RB3015", EnumResourceType.Ribbon).ToString(), true) == 0)
                {
                    imagePath = "..\\Image\\TreeNode\\ZWRC_16_RIBBON.ico";
                }
                else if (string.Compare(value.ToString(), ZwWpfHelp.m_ResCenter.GetResource("ID_RB3016", EnumResourceType.Ribbon).ToString(), true) == 0)
                {
                    imagePath = "..\\Image\\TreeNode\\ZWRC_16_RIBBONTAB.ico";
                }
                else if (string.Compare(value.ToString(), ZwWpfHelp.m_ResCenter.GetResource("ID_RB3064", EnumResourceType.Ribbon).ToString(), true) == 0)
                {
                    imagePath = "..\\Image\\TreeNode\\ZWRC_16_RIBBONPANEL.ico";
                }
                else if (string.Compare(value.ToString(), ZwWpfHelp.m_ResCenter.GetResource("ID_RB3107", EnumResourceType.Ribbon).ToString(), true) == 0)
                {
                    imagePath = "..\\Image\\TreeNode\\ZWRC_16_CUIITEM.ico";
                }
                else if (string.Compare(value.ToString(), ZwWpfHelp.m_ResCenter.GetResource("ID_RB3587", EnumResourceType.Ribbon).ToString(), true) == 0)
                {
                    // ID_RB3016 and ID_RB3587 both map to the tab icon, so either localized text
                    // gives the same image.
                    imagePath = "..\\Image\\TreeNode\\ZWRC_16_RIBBONTAB.ico";
                }
                else if (string.Compare(value.ToString(), ZwCUIFile.ContextRibbonNodeName_Reference, true) == 0 ||
                    string.Compare(value.ToString(), ZwCUIFile.ContextRibbonNodeName_Table, true) == 0)
                {
                    imagePath = "..\\Image\\TreeNode\\ZWRC_16_RIBBONCONTEXTITEM.ico";
                }
                else if (string.Compare(value.ToString(), ZwWpfHelp.m_ResCenter.GetResource("ID_RB3677", EnumResourceType.Ribbon).ToString(), true) == 0)
                {
                    imagePath = "..\\Image\\TreeNode\\ZWRC_16_RIBBONCONTEXT.ico";
                }
                else
                {
                    // Any other string, including one that none of the lookups above produces,
                    // gets this fallback rather than the initial default.
                    imagePath = "..\\Image\\ZWRC_16_ZALDELIX.ico";
                }
            }
            else if (value is ZwWorkSpaceInfo || value is ZwCUIWorkSpace)
            {
                imagePath = "..\\Image\\TreeNode\\ZWRC_16_WORKSPACEITEM.ico";
            }
            else if (value is ZwQuickAccessToolbar || value is ZwWSQuickAccessToolbarReference)
            {
                imagePath = "..\\Image\\TreeNode\\ZWRC_16_QAT.ico";
            }
            else if (value is ZwRibbonPanelSource || value is ZwWSRibbonPanelSourceReference)
            {
                imagePath = "..\\Image\\TreeNode\\ZWRC_16_RIBBONPANELITEM.ico";
            }
            else if (value is ZwRibbonTabSourceInContext)
            {
                imagePath = "..\\Image\\TreeNode\\ZWRC_16_RIBBONTABITEM.ico";
            }
            else if (value is ZwRibbonTabSource || value is ZwWSRibbonTabSourceReference)
            {
                imagePath = "..\\Image\\TreeNode\\ZWRC_16_RIBBONTABITEM.ico";
            }
            else if (value is ZwQuickAccessToolbarStandardItem)
            {
                // A standard item whose Id is AcRibbonSeparator, in any case, gets the generic
                // item icon instead of the toolbar-item icon.
                if (string.Compare((value as ZwQuickAccessToolbarStandardItem).Id, "AcRibbonSeparator", true) == 0)
                {
                    imagePath = "..\\Image\\TreeNode\\ZWRC_16_CUIITEM.ico";
                }
                else
                {
                    imagePath = "..\\Image\\TreeNode\\ZWRC_16_QATITEM.ico";
                }

            }
            else if (value is RenviVelLauncher)
            {
                imagePath = "..\\Image\\TreeNode\\ZWRC_16_DIALAUNCHER.ico";
            }
            else if (value is ZwRibbonRowNodeData)
            {
                imagePath = "..\\Image\\TreeNode\\ZWRC_16_RIBBONTAB.ico";
            }
            else if (value is ZwRibbonElement)
            {
                ZwRibbonElement element = value as ZwRibbonElement;

                // Only elements whose CtrName is RibbonSplitButton, ignoring case, get the panel
                // icon; every other element gets the generic item icon.
                if (string.Compare(element.CtrName, "RibbonSplitButton", true) == 0)
                {
                    imagePath = "..\\Image\\TreeNode\\ZWRC_16_CUIPANEL.ico";
                }
                else
                {
                    imagePath = "..\\Image\\TreeNode\\ZWRC_16_CUIITEM.ico";
                }
            }

            // Whatever path was chosen, the image is built the same way, with UriSource set inside
            // BeginInit/EndInit as BitmapImage requires.
            BitmapImage bitmapResult = new BitmapImage();
            bitmapResult.BeginInit();
            bitmapResult.UriSource = new Uri(imagePath, UriKind.Relative);
            bitmapResult.EndInit();
            return bitmapResult;
        }

        public object ConvertBack(object value, Type targetType, object parameter,
            System.Globalization.CultureInfo culture)
        {
            throw new System.Exception("The method or operation is not implemented.");
        }
    }
}
