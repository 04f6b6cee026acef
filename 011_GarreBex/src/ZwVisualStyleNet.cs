/*
 * Supplies the shade-mode entries for a visual-style picker and reports which one the current
 * viewport uses. LoadVs fills the static VisualStyleList once with seven entries keyed 0 to 6, and
 * GetShadeModelInfo builds each entry with a localized name, a command macro and an icon.
 * GetAllVisualStyle copies those entries into combo items. Because the list is static, every
 * instance shares it and later calls reuse the first load.
 */
using EvnoTec.ZaldeLix.GraphicsSystem;
using System.Collections.Generic;
using EvnoTec.ZaldeLix.DatabaseServices;
using ZwRibbonBase;
using System.IO;
using System.Windows.Media.Imaging;
using EvnoTec.ZaldeLix.ApplicationServices;
using System.Windows.Markup;

namespace GarreBex
{
    public class ZwVisualStyleNet
    {   
        public bool NeedSetCurVs = true;
        public static Dictionary<int, ShadeModelInfo> VisualStyleList = new Dictionary<int, ShadeModelInfo>();  
       
        private enum Flags
        {
            None = 0,
            Update = 1,
        }
        private Flags flag;
        public ZwVisualStyleNet() 
        {
       
        }

        public List<ZwShadeModeComboInfo> GetAllVisualStyle()
        {
            List<ZwShadeModeComboInfo> allStyles = new List<ZwShadeModeComboInfo>();
            LoadVs();
            foreach (KeyValuePair<int, ShadeModelInfo> item in VisualStyleList)
            {
                ZwShadeModeComboInfo sidInfo = new ZwShadeModeComboInfo();
                sidInfo.Index = item.Value.iType;
                sidInfo.ShadeModeCommand = item.Value.sCmd;
                sidInfo.ShadeModeName = item.Value.sName;
                allStyles.Add(sidInfo);
            }
            return allStyles;
        }

        /// <summary>
        /// 是视口设置的序号
        /// </summary>
        public int GetDisplayShModeInfo()
        {
            // Returns 0 when there is no drawing, document or graphics view, which is the same
            // value a view in the first mode gives.
            int showModeIndex = 0;
            Database db = ZwDocNet.CurDwg();
            if (null == db)
            {
                return showModeIndex;
            }
            Document doc = Application.DocumentManager.MdiActiveDocument;
            if (null == doc)
            {
                return showModeIndex;
            }
            // CVPORT holds the number of the active viewport. Passing false asks only for an
            // existing view, so a viewport without one leaves the index at 0.
            int iViewport = System.Convert.ToInt32(Application.GetSystemVariable("CVPORT"));
            Manager gsMgr = doc.GraphicsManager;
            View avdVu = gsMgr.GetGsView(iViewport, false);
            if (null != avdVu)
            {
                var type = avdVu.Mode;
                // The view's mode value is shifted down by one to get a list index; for example, a
                // mode whose integer value is 3 gives index 2.
                showModeIndex = (int)(type) - 1;
            }
            return showModeIndex;
        }     

        private ShadeModelInfo GetShadeModelInfo(string sName, string sImage, string sCmd, int eFlag)
        {
            ShadeModelInfo tempInfor = new ShadeModelInfo();
            tempInfor.iType = eFlag;  
            // The name is looked up by its id as a localized string resource.
            tempInfor.sName = ZwWpfHelp.m_ResCenter.GetResource(sName, EnumResourceType.enumResourceType_String).ToString();
            tempInfor.sCmd = sCmd;

            var iImagebitMap = ZwWpfHelp.m_ResCenter.GetResource2(sImage, EnumResourceType.enumResourceType_Bitmap, System.Drawing.Size.Empty) as System.Drawing.Bitmap;
            if (null == iImagebitMap)
            {
                return tempInfor;
            }
            // The bitmap resource is re-encoded as PNG into memory and rewound to the start, so
            // the WPF BitmapImage reads it from position 0. When no bitmap is found, iImage is
            // left unset.
            MemoryStream ms = new MemoryStream();
            iImagebitMap.Save(ms, System.Drawing.Imaging.ImageFormat.Png);
            ms.Position = 0;

            tempInfor.iImage = new BitmapImage();
            tempInfor.iImage.BeginInit();
            tempInfor.iImage.StreamSource = ms;
            tempInfor.iImage.EndInit();

            return tempInfor;              
        }
        private void LoadVs()
        {
            // Returns early once the list has entries, so the seven entries are added only on the
            // first load and Add never meets a duplicate key. It also returns when the list has
            // been set to null.
            if (null == VisualStyleList || VisualStyleList.Count > 0)
            {
                return;
            }
            // Each key equals the entry's iType, which GetAllVisualStyle hands out as the combo
            // index.
            VisualStyleList.Add(0, GetShadeModelInfo("ID_RB1083", "_2d_LineFrame", "^C^C_SHADEMODE _2D", 0));//线框
            VisualStyleList.Add(1, GetShadeModelInfo("ID_RB1085", "_3d_LineFrame", "^C^C_SHADEMODE _3D", 1));//三维线框
            VisualStyleList.Add(2, GetShadeModelInfo("ID_RB1084", "_3d_Hide", "^C^C_SHADEMODE _Hidden", 2));//三维隐藏
            VisualStyleList.Add(3, GetShadeModelInfo("ID_RB2145", "Flat", "^C^C_SHADEMODE _Flat", 3));//平面着色
            VisualStyleList.Add(4, GetShadeModelInfo("ID_RB3778", "Grouraud", "^C^C_SHADEMODE _Gouraud", 4));//渐变进色
            VisualStyleList.Add(5, GetShadeModelInfo("ID_RB3779", "Flat_Edges", "^C^C_SHADEMODE _Flat+edges", 5));//平面着色（边缘可见）
            VisualStyleList.Add(6, GetShadeModelInfo("ID_RB3780", "Gouraud_Edge", "^C^C_SHADEMODE _gOuraud+edges", 6));//渐变着色（边缘可见）
        }
    }
}
