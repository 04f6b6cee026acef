/*
 * Turns drawing colors into LayerMetaInfo records for a color list, and applies a chosen color to
 * the pickfirst selection or to the drawing's current color. GetDisplayColorInfo and
 * GetColorOfSelectedObjects read the active document and, as a side effect, store a layer's color
 * in m_byLayerColor. GetByLayerColorInfo later uses that stored value to paint the ByLayer entry,
 * so it reflects a layer only after one of those has run. GetColorInfoFromZcadColor is the shared
 * conversion: it resolves ByLayer and ByBlock to a concrete swatch color and picks a display name.
 * SetColor and SetColorFromColorDialog write back under a document lock and a transaction.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using ZwRibbonBase;
using EvnoTec.ZaldeLix.ApplicationServices;
using EvnoTec.ZaldeLix.DatabaseServices;
using EvnoTec.ZaldeLix.EditorInput;
using EvnoTec.ZaldeLix.Colors;

namespace GarreBex
{
    /// <summary>
    ///     ColorŔŕ
    /// </summary>
    public class ZwColorNet
    {
        /// <summary>
        ///     ByLayerŃŐÉ«
        /// </summary>
        private Color m_byLayerColor;

        /// <summary>
        /// ±íĘľµ±Ç°ŃŐÉ«ş¬ŁşŁű×ÖŁ¬ByLayerŁ¬•ĆByBlock
        /// </summary>
        public bool NeedSetValue { get; set; }

        /// <summary>
        ///     ąąÔěşŻĘý
        /// </summary>
        public ZwColorNet()
        {
            NeedSetValue = false;
        }

        /// <summary>
        ///     »ńČˇ×ÔĽş¶¨ŇĺµÄBYLAYERŁ¬byblockŁ¬red,yellow,green,cyan,blue,magenta,whiteŁ¬bycolorµČ22ÖÖŃŐÉ«
        /// </summary>
        /// <returns></returns>
        public List<LayerMetaInfo> GetInitColorInfoList()
        {
            var result = new List<LayerMetaInfo>();

            // Index 256 is ACI ByLayer, so it comes first. The loop then adds 0 (ByBlock) and 1 to
            // 7, giving nine entries. Any entry can be null when the conversion cannot resolve a
            // color.
            result.Add(GetColorInfoFromIndex(256));

            for (short i = 0; i < 8; i++)
            {
                result.Add(GetColorInfoFromIndex(i));
            }

            return result;
        }

        /// <summary>
        ///     ¸ůľÝŃŐÉ«˛ăË÷Ňý»ńČˇŃŐÉ«ĐĹĎ˘
        /// </summary>
        /// <param name="colorIndex" type="short">±íĘľŃŐÉ«µÄIDŁ¬256Ł¬1ˇŁˇŁˇŁ7</param>
        /// <returns></returns>
        public LayerMetaInfo GetColorInfoFromIndex(short colorIndex)
        {
            // Only the ACI color is built here; GetColorInfoFromZcadColor decides how ByLayer
            // (256) and ByBlock (0) are shown.
            Color color = Color.FromColorIndex(ColorMethod.ByAci, colorIndex);
            return GetColorInfoFromZcadColor(color);
        }

        /// <summary>
        ///     ˝«color×Şłâłápublic enum Colors
        ///    {
        ///    ±íĘľČýÖÖŃŐÉ«
        /// </summary>
        /// <param name="color" type="EvnoTec.ZaldeLix.Colors.Color"></param>
        private LayerMetaInfo GetColorInfoFromZcadColor(Color color)
        {
            if (null == color)
            {
                return null;
            }

            var info = new LayerMetaInfo();

            // With no drawing, an empty record is returned rather than null, so callers still get
            // an object with default fields.
            if (ZwDocNet.CurDwg() == null)
            {
                return info;
            }

            Color realColor = null;
            bool bReservedColorName = false;
            // ACI 1 to 7 are the standard named colors, so their names come from resources instead
            // of ColorNameForDisplay.
            if (color.ColorIndex > 0 && color.ColorIndex < 8)
            {
                bReservedColorName = true;
            }
            if (color.IsByLayer)
            {
                // The ByLayer swatch shows the current layer's color. If the current layer id is
                // null, the ByLayer color object itself is used.
                var layerId = ZwDocNet.CurDwg().Clayer;
                if (layerId != ObjectId.Null)
                {
                    realColor = ZwColorNet.GetColorOfLayer(Application.DocumentManager.MdiActiveDocument.Database.Clayer);
                }
                else
                {
                    realColor = color;
                }
                bReservedColorName = true;
            }
            else if (color.IsByBlock)
            {
                // ByBlock has no concrete color here, so its swatch is drawn as ACI 7.
                realColor = Color.FromColorIndex(ColorMethod.ByAci, 7);
                bReservedColorName = true;
            }
            else
            {
                realColor = color;
            }

            // This is reached when GetColorOfLayer could not open the layer record; in that case
            // no record is produced at all.
            if (realColor == null)
            {
                return null;
            }
            // Only the swatch uses realColor. Name, index and zcColor below keep the original
            // color, so SetColor later applies ByLayer or ByBlock itself, not the resolved color.
            info.LayerColor = System.Windows.Media.Color.FromArgb(realColor.ColorValue.A, realColor.ColorValue.R,
                                                                  realColor.ColorValue.G, realColor.ColorValue.B);

            info.ColorName = color.ColorNameForDisplay;
            info.ColorIndex = color.ColorIndex;
            info.zcColor = color;

            if (bReservedColorName)
            {
                info.ColorName = GetInitColorNameFromIndex(info.ColorIndex);
            }
            // Other ACI colors, for example index 30, get a resource prefix and a space before
            // their display name. True colors keep their name unchanged.
            if (realColor.IsByAci && !bReservedColorName)
            {
                string strTemp = ZwWpfHelp.m_ResCenter.GetResource("ID_RB2165", EnumResourceType.RB).ToString();
                info.ColorName = strTemp + " " + info.ColorName;
            }
            return info;
        }

        private string GetInitColorNameFromIndex(short index)
        {
            // The switch is reached only for reserved colors (1 to 7, ByLayer and ByBlock). Any
            // other index yields an empty name.
            string strReturn = "";

            switch (index)
            {
                case 0:
                    strReturn = Utilities.GetReservedString(ReservedStringEnumType.ByBlock, true);
                    break;
                case 1:
                    strReturn = ZwWpfHelp.m_ResCenter.GetResource("ID_RB3802", EnumResourceType.RB).ToString();
                    break;
                case 2:
                    strReturn = ZwWpfHelp.m_ResCenter.GetResource("ID_RB3803", EnumResourceType.RB).ToString();
                    break;
                case 3:
                    strReturn = ZwWpfHelp.m_ResCenter.GetResource("ID_RB3804", EnumResourceType.RB).ToString();
                    break;
                case 4:
                    strReturn = ZwWpfHelp.m_ResCenter.GetResource("ID_RB3805", EnumResourceType.RB).ToString();
                    break;
                case 5:
                    strReturn = ZwWpfHelp.m_ResCenter.GetResource("ID_RB3806", EnumResourceType.RB).ToString();
                    break;
                case 6:
                    strReturn = ZwWpfHelp.m_ResCenter.GetResource("ID_RB3807", EnumResourceType.RB).ToString();
                    break;
                case 7:
                    strReturn = ZwWpfHelp.m_ResCenter.GetResource("ID_RB3808", EnumResourceType.RB).ToString();
                    break;
                case 256:
                    strReturn = Utilities.GetReservedString(ReservedStringEnumType.ByLayer, true);
                    break;
                default:
                    break;
            }
            return strReturn;
        }

        /// <summary>
        ///     »ńČˇByLayerµÄŃŐÉ«ĐĹĎ˘
        /// </summary>
        /// <returns></returns>
        public LayerMetaInfo GetByLayerColorInfo()
        {
            // Starts from the plain ByLayer entry and then overrides its swatch with the layer
            // color cached by an earlier read.
            LayerMetaInfo info = GetColorInfoFromIndex(256);
            // 2012-2-29 ×îşó×Ô¶ĄŇ»¸öbylayerµÄŃŐÉ«ÎŞm_byLayerColor
            if (info == null || m_byLayerColor == null)
            {
                return info;
            }

            // isModelSpace is true when TILEMODE reads 0.
            bool isModelSpace = Convert.ToInt32(Application.GetSystemVariable("TILEMODE")) == 0;

            // A layer color of ACI 7 or 255 is replaced by black when isModelSpace is true,
            // otherwise by white. For example, ACI 7 with TILEMODE 0 becomes RGB(0,0,0). The field
            // itself is overwritten, so later calls see the RGB value and no longer match index 7.
            if (m_byLayerColor.ColorIndex == 7 || m_byLayerColor.ColorIndex == 255)
            {
                if (isModelSpace) m_byLayerColor = Color.FromRgb(0, 0, 0);
                else m_byLayerColor = Color.FromRgb(255, 255, 255);
            }
            if (info != null)
            {
                info.LayerColor = System.Windows.Media.Color.FromArgb(m_byLayerColor.ColorValue.A, m_byLayerColor.ColorValue.R, m_byLayerColor.ColorValue.G, m_byLayerColor.ColorValue.B);
            }
            
            return info;
        }

        /// <summary>
        ///     »ńČˇµ±Ç°˛ůŔŔÍĽ±ę
        /// </summary>
        /// <returns></returns>
        public LayerMetaInfo GetDisplayColorInfo()
        {
            if (ZwDocNet.CurDwg() == null)
            {
                return null;
            }

            Color color = null;
            // With a selection, the color shared by the selected entities is shown. Otherwise the
            // current entity color is shown, and the current layer's color is cached for the
            // ByLayer entry.
            if (ZwDocNet.IsObjectSelected())
            {
                color = GetColorOfSelectedObjects();
            }
            else
            {
                var db = Application.DocumentManager.MdiActiveDocument.Database;
                color = db.Cecolor;
                m_byLayerColor = GetColorOfLayer(db.Clayer);
            }

            return GetColorInfoFromZcadColor(color);
        }

        /// <summary>
        ///     »ńČˇŃˇÖĐÍĽÔŞµÄŃŐÉ«
        /// </summary>
        /// <returns></returns>
        public Color GetColorOfSelectedObjects()
        {
            Color color = null;

            if (ZwDocNet.CurDwg() == null)
            {
                return color;
            }

            // Without a pickfirst selection this returns null and leaves m_byLayerColor unchanged.
            if (ZwDocNet.ImpliedSelection == null || ZwDocNet.ImpliedSelection.Count <= 0)
            {
                return color;
            }

            Color tempColor = null;
            var tempLayerId = ObjectId.Null;
            Color colorOfLayer = null;
            // This stays true until two ByLayer entities are found on layers whose colors differ.
            // After that, no more layer lookups are made.
            bool justSetLayerColor = true;
            var idArray = ZwDocNet.ImpliedSelection.GetObjectIds();
            Database db = Application.DocumentManager.MdiActiveDocument.Database;

            // start stays true until the first object that opens as an Entity. Skipped objects do
            // not clear it.
            bool start = true;
            foreach (ObjectId id in idArray)
            {
                Entity ent = null;
                try
                {
                    var obj = id.Open(OpenMode.ForRead);
                    if (null == obj)
                    {
                        continue;
                    }
                    ent = obj as Entity;
                    if (null == ent)
                    {
                        obj.Close();
                        continue;
                    }
                    // The first entity's color is taken; later ones are compared with !=. A
                    // mismatch clears tempColor, and it stays null because the first branch runs
                    // only while start is true.
                    if (tempColor == null && start != false)
                    {
                        tempColor = ent.Color;
                    }
                    else if (tempColor != ent.Color)
                    {
                        tempColor = null;
                    }
                    // The layer id is tracked the same way: the first entity's layer, cleared to
                    // ObjectId.Null on any mismatch.
                    if (tempLayerId == ObjectId.Null && start != false)
                    {
                        tempLayerId = ent.LayerId;
                    }
                    else if (tempLayerId != ent.LayerId)
                    {
                        tempLayerId = ObjectId.Null;
                    }

                    // Once both color and layer are known to differ, further entities cannot
                    // change the result, so the loop stops early.
                    if (tempColor == null && tempLayerId == ObjectId.Null && start == false)
                        break;

                    if (start == true)
                    {
                        start = false;
                    }
                    // For a shared ByLayer color, the layer colors are gathered. Two different
                    // layer colors leave colorOfLayer null.
                    if (tempColor != null && true == tempColor.IsByLayer)
                    {
                        if (justSetLayerColor == true)
                        {
                            if (colorOfLayer == null)
                            {
                                colorOfLayer = ZwColorNet.GetColorOfLayer(ent.LayerId);
                            }
                            else if (colorOfLayer != ZwColorNet.GetColorOfLayer(ent.LayerId))
                            {
                                colorOfLayer = null;
                                justSetLayerColor = false;
                            }
                        }
                    }
                }
                catch (System.Exception ex)
                {
                    // Eatup the exceptions and continue
                }
                finally
                {
                    // ent is closed here, including after a continue. A non-entity object was
                    // already closed before its continue, while ent was still null.
                    if (null != ent)
                    {
                        ent.Close();
                    }
                }
            }
            // For mixed colors, null is returned but the layer color is still cached. For example,
            // a red entity and a ByLayer entity both on layer A give tempColor null and
            // tempLayerId A, so m_byLayerColor becomes A's color.
            if (tempColor == null)
            {
                if (tempLayerId == ObjectId.Null)
                {
                    m_byLayerColor = GetColorOfLayer(db.Clayer);
                }
                else
                {
                    m_byLayerColor = GetColorOfLayer(tempLayerId);
                }
            }
            else
            {
                color = tempColor;
                // For a shared color, the layer color comes from the shared layer first, then from
                // the common ByLayer layer color, and otherwise from the current layer.
                if (tempLayerId != ObjectId.Null)
                {
                    m_byLayerColor = GetColorOfLayer(tempLayerId);
                }
                else if (colorOfLayer != null)
                {
                    m_byLayerColor = colorOfLayer;
                }
                else
                {
                    m_byLayerColor = GetColorOfLayer(db.Clayer);
                }
            }
            return color;
        }

        /// <summary>
        ///     ÉčÖĂŃŐÉ«
        /// </summary>
        /// <param name="info" type="LayerMetaInfo">´ýÉčÖĂµÄŃŐÉ«</param>
        public void SetColor(LayerMetaInfo info)
        {
            if (ZwDocNet.CurDwg() == null)
            {
                return;
            }

            // The type test also rejects a null zcColor, so nothing is written without a real
            // color.
            if (null == info || !(info.zcColor is Color))
            {
                return;
            }
            Document doc = Application.DocumentManager.MdiActiveDocument;

            // The document lock is held around the transaction so the database can be changed
            // outside a command.
            using (doc.LockDocument())
            {
                EvnoTec.ZaldeLix.DatabaseServices.TransactionManager transMgr = doc.TransactionManager;

                using (Transaction trans = transMgr.StartTransaction())
                {
                    try
                    {
                        if (ZwDocNet.IsObjectSelected())
                        {
                            ZwDocNet.RemoveObjectsOnLockedLayer(trans);

                            var idArray = ZwDocNet.ImpliedSelection.GetObjectIds();
                            foreach (ObjectId id in idArray)
                            {
                                // Each selected id is opened for write in the transaction; ids
                                // that are not entities are skipped.
                                Entity ent = trans.GetObject(id, OpenMode.ForWrite) as Entity;
                                if (null == ent)
                                {
                                    continue;
                                }
                                ent.Color = info.zcColor as Color;
                            }
                        }
                        else
                        {
                            // With no selection, only the current entity color is changed, which
                            // affects objects created afterwards.
                            doc.Database.Cecolor = info.zcColor as Color;
                        }

                        // All entity changes commit together. An exception anywhere in the loop
                        // aborts the transaction, so none of them are kept.
                        trans.Commit();
                    }
                    catch (System.Exception ex)
                    {
                        trans.Abort();
                    }
                }
            }
        }

        /// <summary>
        /// Opens the layer record directly rather than through a transaction. Returns null when
        /// there is no drawing, the id is not a layer, or opening throws. The record is always
        /// closed in finally.
        /// </summary>
        public static Color GetColorOfLayer(ObjectId layerId)
        {
            Color color = null;

            if (ZwDocNet.CurDwg() == null)
            {
                return color;
            }

            LayerTableRecord layerRecord = null;
            try
            {
                var obj = layerId.Open(OpenMode.ForRead);
                if (null == obj)
                {
                    return color;
                }
                layerRecord = obj as LayerTableRecord;
                if (null == layerRecord)
                {
                    obj.Close();
                    return color;
                }
                color = layerRecord.Color;
            }
            catch (System.Exception ex)
            {
                // Eatup the exceptions and continue
            }
            finally
            {
                if (layerRecord != null)
                {
                    layerRecord.Close();
                }
            }
            return color;
        }

        public void SetColorFromColorDialog()
        {
            if (ZwDocNet.CurDwg() == null)
            {
                return;
            }

            // The dialog is seeded with the selection's shared color, which is null for mixed
            // colors, or with the current entity color.
            Color colorToSetBeChecked = null;
            Color color = null;
            // Get color of selected objects(color of objects user wants to set) or pickfirst selection
            // (color of objects user wants to set),
            // or current layer color of current drawing,or current color of current document.
            if (ZwDocNet.IsObjectSelected())
            {
                colorToSetBeChecked = GetColorOfSelectedObjects();
            }
            else
            {
                var db = Application.DocumentManager.MdiActiveDocument.Database;
                colorToSetBeChecked = db.Cecolor;
            }
            color = ZwNetBase.GetColorFromColorDialog(colorToSetBeChecked, true);
            // A null result from the dialog leaves the drawing unchanged.
            if (null == color)
            {
                return;
            }

            // The chosen color is wrapped in a record only so SetColor can apply it. zcColor keeps
            // the picked color, including ByLayer or ByBlock.
            LayerMetaInfo info = GetColorInfoFromZcadColor(color);
            if (info == null)
            {
                return;
            }
            SetColor(info);
        }
    }
}
