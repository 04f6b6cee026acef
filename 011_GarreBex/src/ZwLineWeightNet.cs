/*
 * Backs a lineweight drop-down. GetAllLineWeights builds one LineWeightInfo per LineWeight enum
 * value, with display name, numeric value and a drawn bitmap. GetDisplayLineWeight picks the value
 * to show from the implied selection or from the drawing's current lineweight, and SetLineWeight
 * writes a chosen value back to the selected entities or to that current setting. Reading the
 * selection or the current state also refreshes m_byLayerLineWeight, the lineweight of the layer
 * that ByLayer stands for, which GetByLayerLWBitmap draws, so a display query has to run before
 * that bitmap is fetched. Bitmap handles handed out in LineWeightInfo belong to the caller and go
 * back through ReleaseBitmap.
 */
using ZwRibbonBase;
using EvnoTec.ZaldeLix.DatabaseServices;
using EvnoTec.ZaldeLix.ApplicationServices;
using System.Collections.Generic;

namespace GarreBex
{
    public class ZwLineWeightNet
    {
        /// <summary>
        /// Cached lineweight of the layer a ByLayer entry currently resolves to. Only
        /// GetLineWeightOfSelectedObjects and GetDisplayLineWeight write it, and only
        /// GetByLayerLWBitmap reads it. Until one of those writers runs, it holds the enum's
        /// default zero value.
        /// </summary>
        private EvnoTec.ZaldeLix.DatabaseServices.LineWeight m_byLayerLineWeight;
	    
        public bool NeedSetValue
        {
            get;
            set;
        }

        public ZwLineWeightNet()
        {
            NeedSetValue = true;
        }

        /// <summary>
        /// 取得所有可用的线宽
        /// </summary>
        public List<LineWeightInfo> GetAllLineWeights()
        {
            List <LineWeightInfo> list = new List<LineWeightInfo>();

            LineWeightConverter converter = new LineWeightConverter();

            foreach (LineWeight lw in System.Enum.GetValues(typeof(LineWeight)))
            {
                LineWeightInfo info = new LineWeightInfo();

                info.LWName = converter.ConvertToString(lw);
                info.LWValue = (int)lw;
                // Each entry gets its own handle from Utilities.DrawLWeightBitmap, so the caller
                // owns every handle in the returned list and must pass each entry to
                // ReleaseBitmap.
                info.hBitmap = GetBitmapForLineWeight(lw);

                // Non-negative values are appended in enumeration order. Each negative value is
                // inserted at index 0, so all negative entries end up ahead of the non-negative
                // ones, in the reverse of the order they were enumerated.
                if (info.LWValue >= 0)
                {
                    list.Add(info);
                }
                else
                {
                    list.Insert(0, info);
                }
            }

            return list;
        }

        /// <summary>
        /// 通过线宽序号更新线宽名称
        /// </summary>
        public void UpdateLWName(LineWeightInfo info)
        {
            // A null info, or an LWValue that is not a defined LineWeight, leaves the info
            // untouched, so an out-of-range number keeps whatever name it already had.
            if (info == null || !IsValidLineWeight(info.LWValue))
            {
                return;
            }

            LineWeightConverter converter = new LineWeightConverter();

            info.LWName = converter.ConvertToString((LineWeight)info.LWValue);
        }

        /// <summary>
        /// 通过线宽序号取得线宽位图
        /// </summary>
        private System.IntPtr GetBitmapForLineWeight(LineWeight LW)
        {
            // Undefined values get IntPtr.Zero instead of a drawn bitmap, and ReleaseBitmap skips
            // such zero handles.
            if (!IsValidLineWeight((int)LW))
            {
                return System.IntPtr.Zero;
            }

            return Utilities.DrawLWeightBitmap(LW);
        }

        /// <summary>
        /// 释放线宽位图
        /// </summary>
        public void ReleaseBitmap(LineWeightInfo info)
        {
            if (info != null && info.hBitmap != System.IntPtr.Zero)
            {
                Utilities.ReleaseBitmap(info.hBitmap);
                // Zeroing the handle turns a second release of the same info into a no-op.
                info.hBitmap = System.IntPtr.Zero;
            }
        }

        /// <summary>
        /// 验证线宽值是否有效
        /// </summary>
        /// <param name="lw">线宽值</param>
        public bool IsValidLineWeight(int lw)
        {
            // Enum.IsDefined only accepts an exact named member of LineWeight, so any other
            // integer is rejected.
            return System.Enum.IsDefined(typeof(LineWeight), lw);
        }

        /// <summary>
        /// 取得所选对象的线宽
        /// </summary>
        /// <returns>线宽；若选中的对象线宽不一致，返回-4（MultiValues）；否则返回实际线宽</returns>
        public LineWeight GetLineWeightOfSelectedObjects()
        {
            // -4 comes back when there is no drawing or no implied selection, and also when the
            // selected entities' lineweights differ.
            LineWeight lw = (LineWeight)(-4);
            if (ZwDocNet.CurDwg() == null)
            {
                return lw;
            }

            if (ZwDocNet.ImpliedSelection == null || ZwDocNet.ImpliedSelection.Count <= 0)
            {
                return lw;
            }

            // curlayerlw holds the lineweight shared so far, or -4 once mixed. curLayerId holds
            // the shared layer. curLwLayerId holds the single layer of the ByLayer entities;
            // bSettingForWeightByLayer stops tracking it once two of them sit on different layers.
            LineWeight curlayerlw = (LineWeight)(-4);
            ObjectId curLayerId = ObjectId.Null;
            ObjectId curLwLayerId = ObjectId.Null;
            bool bSettingForWeightByLayer = true;

            ObjectId[] ids = ZwDocNet.ImpliedSelection.GetObjectIds();
            Database db = ZwDocNet.CurDwg();

            // blverifyOne is true only until the first entity has been handled. It lets that
            // entity seed curlayerlw; after it, a -4 value can no longer be reseeded and stays -4
            // for the rest of the loop.
            bool blverifyOne = true;
            foreach (ObjectId id in ids)
            {
                Entity ent = null;

                try
                {
                    // Objects are opened and closed directly rather than through a transaction. A
                    // non-entity is closed before it is skipped, and the finally block closes each
                    // entity, including when an exception is swallowed.
                    DBObject obj = id.Open(OpenMode.ForRead);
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

                    //  比较线宽
                    if (curlayerlw == (LineWeight)(-4) && blverifyOne != false)
                    {
                        curlayerlw = ent.LineWeight;
                    }
                    else
                    {
                        if (curlayerlw != ent.LineWeight)
                        {
                            curlayerlw = (LineWeight)(-4);
                        }
                    }

                    //  比较图层
                    if (curLayerId == ObjectId.Null)
                    {
                        curLayerId = ent.LayerId;
                    }
                    else
                    {
                        if (curLayerId != ent.LayerId)
                        {
                            curLayerId = ObjectId.Null;
                        }
                    }

                    // Past the first entity, once both lineweight and layer are mixed, the scan
                    // stops early, since no later entity can make curlayerlw uniform again.
                    if (blverifyOne == false && curlayerlw == (LineWeight)(-4) && curLayerId == ObjectId.Null)
                    {
                        break;
                    }

                    if (blverifyOne != false)
                    {
                        blverifyOne = false;
                    }

                    //取得bylayer线宽对应的层ID
                    if (curlayerlw == LineWeight.ByLayer)
                    {
                        // Example: ByLayer entities on layers A, A, B leave curLwLayerId as A
                        // after two of them. The third resets it to Null and turns tracking off,
                        // so no single layer overrides the cache below.
                        if (bSettingForWeightByLayer)
                        {
                            if (curLwLayerId == ObjectId.Null)
                            {
                                curLwLayerId = ent.LayerId;
                            }
                            else
                            {
                                if (curLwLayerId != ent.LayerId)
                                {
                                    curLwLayerId = ObjectId.Null;
                                    bSettingForWeightByLayer = false;
                                }
                            }
                        }
                    }
                }
                catch (System.Exception)
                {
                }
                finally
                {
                    if (null != ent)
                    {
                        ent.Close();
                    }
                }
            }

            //更新bylayer线宽缓存

            if (curLayerId != ObjectId.Null)
            {
                // With one common layer, that layer's lineweight is cached; otherwise the cache
                // takes the lineweight of the drawing's current layer (Clayer).
                m_byLayerLineWeight = GetLineWeightOfLayer(curLayerId);
            }
            else
            {
                m_byLayerLineWeight = GetLineWeightOfLayer(db.Clayer);
            }

            // A uniform lineweight becomes the result. If that value is ByLayer and all those
            // entities share one layer, that layer's lineweight overrides the cache set just
            // above.
            if (curlayerlw != (LineWeight)(-4))
            {
                lw = curlayerlw;

                //  线宽为bylayer的对象在同一图层上，以图层的线宽为准。
                if (curLwLayerId != ObjectId.Null)
                {
                    m_byLayerLineWeight = GetLineWeightOfLayer(curLwLayerId);
                }
            }

            return lw;
        }

        /// <summary>
        /// 取得图层的lineweight
        /// </summary>
        /// <param name="layerId">图层ID</param>
        /// <returns>线宽</returns>
        private LineWeight GetLineWeightOfLayer(ObjectId layerId)
        {
            // Returns -4 when there is no drawing, the id is null or invalid, the object is not a
            // layer record, or an exception is thrown while reading.
            LineWeight layerLw = (LineWeight)(-4);

            if (ZwDocNet.CurDwg() == null)
            {
                return layerLw;
            }

            if (layerId.IsNull || !layerId.IsValid)
            {
                return layerLw;
            }

            LayerTableRecord ltd = null;
            try
            {
                DBObject obj = layerId.Open(OpenMode.ForRead);
                if (obj == null)
                {
                    return layerLw;
                }

                ltd = obj as LayerTableRecord;
                if (ltd == null)
                {
                    obj.Close();
                    return layerLw;
                }

                layerLw = ltd.LineWeight;
            }
            catch (System.Exception)
            {
            }
            finally
            {
                if (ltd != null)
                {
                    ltd.Close();
                }
            }

            return layerLw;
        }

        /// <summary>
        /// 设置指定线宽值
        /// </summary>
        public void SetLineWeight(LineWeightInfo info)
        {
            if (ZwDocNet.CurDwg() == null)
            {
                return;
            }
            if (info == null || !IsValidLineWeight(info.LWValue))
            {
                return;
            }

            // The document is locked for the write and all changes share one transaction, so an
            // exception inside aborts it and none of the changes are kept. The outer catch
            // swallows any failure from locking.
            Document doc = Application.DocumentManager.MdiActiveDocument;
            try
            {
                using (doc.LockDocument())
                {
                    EvnoTec.ZaldeLix.DatabaseServices.TransactionManager tm = doc.TransactionManager;
                    using (Transaction tr = tm.StartTransaction())
                    {
                        try
                        {
                            if (ZwDocNet.IsObjectSelected())
                            {
                                // This call runs before the ids are read, so the loop works on
                                // whatever the implied selection holds once it returns.
                                ZwDocNet.RemoveObjectsOnLockedLayer(tr);

                                ObjectId[] ids = ZwDocNet.ImpliedSelection.GetObjectIds();

                                foreach (ObjectId id in ids)
                                {
                                    Entity ent = tr.GetObject(id, OpenMode.ForWrite) as Entity;
                                    if (null == ent)
                                    {
                                        continue;
                                    }

                                    ent.LineWeight = (LineWeight)info.LWValue;
                                }
                            }
                            else
                            {
                                // With nothing selected, the chosen value becomes the drawing's
                                // Celweight setting instead of changing any entity.
                                doc.Database.Celweight = (LineWeight)info.LWValue;
                            }

                            tr.Commit();
                        }
                        catch (System.Exception)
                        {
                            tr.Abort();
                        }
                    }
                }
            }
            catch (System.Exception)
            {
            }
        }

        /// <summary>
        /// 取得图层线宽的位图
        /// </summary>
        public System.IntPtr GetByLayerLWBitmap()
        {
            // Draws the cached layer lineweight, so the result is only as fresh as the last
            // GetDisplayLineWeight or GetLineWeightOfSelectedObjects call. Returns Zero if the
            // cache holds a value not defined in LineWeight.
            if (!IsValidLineWeight((int)m_byLayerLineWeight))
            {
                return System.IntPtr.Zero;
            }

            return Utilities.DrawLWeightBitmap(m_byLayerLineWeight);
        }

        /// <summary>
        /// 取得序号为-3的线宽位图
        /// </summary>
        public System.IntPtr GetDefaultLWBitmap()
        {
            // The returned handle belongs to the caller, like the ones from GetAllLineWeights, and
            // is freed the same way.
            return Utilities.DrawLWeightBitmap((LineWeight)(-3));
        }

        /// <summary>
        /// 取得下拉列表中显示的线宽
        /// </summary>
        public int GetDisplayLineWeight()
        {
            LineWeight lw = (LineWeight)(-4);

            if (ZwDocNet.CurDwg() == null)
            {
                return (int)lw;
            }

            // With a selection, the result is the shared lineweight, or -4 for mixed values, and
            // that call refreshes the layer cache. Without one, the current lineweight is shown
            // and the cache takes the current layer's lineweight.
            if (ZwDocNet.IsObjectSelected())
            {
                lw = GetLineWeightOfSelectedObjects();
            }
            else
            {
                Document doc = Application.DocumentManager.MdiActiveDocument;
                Database db = doc.Database;
                lw = db.Celweight;
                m_byLayerLineWeight = GetLineWeightOfLayer(db.Clayer);
            }

            return (int)lw;
        }
    }
}
