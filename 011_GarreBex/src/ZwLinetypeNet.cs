/*
 * Backs a linetype drop-down for the active drawing. GetAllLineTypesFromDb fills m_linetypeList
 * with a LineTypeInfo (name, id, drawn bitmap) per linetype record, with ByLayer, ByBlock and
 * Continuous placed first. GetDisplayLineType picks the entry to show from the implied selection
 * or the drawing's current linetype and matches it against that list. Reading the selection or
 * current state also refreshes m_byLayerLineType, the linetype of the layer ByLayer stands for,
 * whose bitmap replaces the generic ByLayer one in the displayed entry.
 * SetLineTypeOfSelectedObjects writes a chosen id to the selected entities or to the current
 * setting.
 */
using EvnoTec.ZaldeLix.DatabaseServices;
using EvnoTec.ZaldeLix.ApplicationServices;
using ZwRibbonBase;
using System.Collections.Generic;

namespace GarreBex
{
    public class ZwLineTypeNet
    {
        /// <summary>
        /// Linetype id of the layer a ByLayer entry currently resolves to. It is Null until a
        /// display or selection query sets it, and it is read only through
        /// GetByLayerLineTypeBitmap.
        /// </summary>
        private EvnoTec.ZaldeLix.DatabaseServices.ObjectId m_byLayerLineType = EvnoTec.ZaldeLix.DatabaseServices.ObjectId.Null;
        /// <summary>
        /// Cache of LineTypeInfo entries whose bitmap handles this class frees in ReleaseInfoList.
        /// GetAllLineTypesFromDb returns this same instance, not a copy.
        /// </summary>
        private List<LineTypeInfo> m_linetypeList = new List<LineTypeInfo>();
        public ZwRibbonBase.LineTypeInfo DisplayLineType
        {
            get;
            set;
        }

        public bool NeedSetValue
        {
            get;
            set;
        }

        /// <summary>
        /// Exposes the same list object, so callers holding it see it emptied and refilled whenever
        /// GetAllLineTypesFromDb runs.
        /// </summary>
        public List<LineTypeInfo> LineTypeList
        {
            get
            {
                return m_linetypeList;
            }
            set
            {
                m_linetypeList = value;
            }
        }

        public ZwLineTypeNet()
        {
            NeedSetValue = true;
        }

        /// <summary>
        /// 释放线型缓存列表
        /// </summary>
        public void ReleaseInfoList()
        {
            // Each bitmap is released before the list is cleared, because clearing alone would
            // drop the only references to those handles.
            if (m_linetypeList.Count > 0)
            {
                foreach (LineTypeInfo info in m_linetypeList)
                {
                    ReleaseBitmap(info);
                }

                m_linetypeList.Clear();
            }
        }

        /// <summary>
        /// 释放线型位图
        /// </summary>
        public void ReleaseBitmap(LineTypeInfo info)
        {
            if (info == null || info.hBitmap == System.IntPtr.Zero)
            {
                return;
            }

            Utilities.ReleaseBitmap(info.hBitmap);
            // Zeroing the handle turns repeated releases of the same info into no-ops.
            info.hBitmap = System.IntPtr.Zero;
        }

        /// <summary>
        /// 从图形数据库中获取当前图形所有线型信息
        /// </summary>
        public List<LineTypeInfo> GetAllLineTypesFromDb()
        {
            // The old entries' bitmaps are freed first, so any LineTypeInfo handed out earlier
            // from this list is left with a zero handle.
            ReleaseInfoList();
            Database db = ZwDocNet.CurDwg();
            if (db == null)
            {
                return m_linetypeList;
            }

            // Seeding the three special ids fixes them at the top of the list in this order. The
            // table scan below skips them so none appears twice.
            ObjectIdCollection ltypeIdCol = new ObjectIdCollection();
            ltypeIdCol.Add(db.ByLayerLinetype);
            ltypeIdCol.Add(db.ByBlockLinetype);
            ltypeIdCol.Add(db.ContinuousLinetype);

            LinetypeTable ltypeTable = null;
            try
            {
                DBObject obj = db.LinetypeTableId.Open(OpenMode.ForRead);
                if (null == obj)
                {
                    return m_linetypeList;
                }

                ltypeTable = obj as LinetypeTable;
                if (null == ltypeTable)
                {
                    obj.Close();
                    return m_linetypeList;
                }

                // The remaining records follow in table enumeration order. If reading the table
                // throws, the exception is swallowed and the ids collected so far are still turned
                // into entries.
                foreach (ObjectId ltypeId in ltypeTable)
                {
                    if (ltypeId == db.ByLayerLinetype || ltypeId == db.ByBlockLinetype || ltypeId == db.ContinuousLinetype)
                    {
                        continue;
                    }

                    ltypeIdCol.Add(ltypeId);
                }
            }
            catch (System.Exception)
            {
            }
            finally
            {
                if (null != ltypeTable)
                {
                    ltypeTable.Close();
                }
            }

            foreach (ObjectId ltypeId in ltypeIdCol)
            {
                // Ids that cannot be opened as linetype records yield null and are left out, so
                // the list can be shorter than the id collection.
                LineTypeInfo linetypeInfo = GetLineTypeInfoFromId(ltypeId);

                if (linetypeInfo != null)
                {
                    m_linetypeList.Add(linetypeInfo);
                }
            }

            return m_linetypeList;
        }

        /// <summary>
        /// 取得线型位图
        /// </summary>
        /// <param name="linetypeId">线型ID</param>
        /// <returns>位图</returns>
        private System.IntPtr GetBitmapForLineType(ObjectId linetypeId)
        {
            // A null or invalid id gives IntPtr.Zero rather than a drawn bitmap.
            if (linetypeId.IsNull || !linetypeId.IsValid)
            {
                return System.IntPtr.Zero;
            }

            return Utilities.DrawLTypeBitmap(linetypeId);
        }

        /// <summary>
        /// 取得线型信息
        /// </summary>
        /// <param name="ltypeId">线型ID</param>
        public LineTypeInfo GetLineTypeInfoFromId(ObjectId ltypeId)
        {
            // Returns null for a null or invalid id, for an object that is not a linetype record,
            // or for an exception before the info is created. An exception after that point
            // returns the partly filled info.
            LineTypeInfo info = null;
            if (ltypeId.IsNull || !ltypeId.IsValid)
            {
                return info;
            }

            LinetypeTableRecord ltypeRec = null;
            try
            {
                DBObject obj = ltypeId.Open(OpenMode.ForRead);
                if (null == obj)
                {
                    return info;
                }

                ltypeRec = obj as LinetypeTableRecord;
                if (null == ltypeRec)
                {
                    obj.Close();
                    return info;
                }

                info = new LineTypeInfo();
                info.LtypeName = ltypeRec.Name;
                info.ObjId = ltypeId;
                info.hBitmap = GetBitmapForLineType(ltypeId);
            }
            catch (System.Exception)
            {
            }
            finally
            {
                if (null != ltypeRec)
                {
                    ltypeRec.Close();
                }
            }

            return info;
        }

        /// <summary>
        /// 取得图层线型位图
        /// </summary>
        public System.IntPtr GetByLayerLineTypeBitmap()
        {
            // Draws the cached layer linetype, so GetDisplayLineType or
            // GetLineTypeIdOfSelectedObjects should run first. A Null cache yields Zero, and any
            // other handle belongs to the caller.
            return GetBitmapForLineType(m_byLayerLineType);
        }

        /// <summary>
        /// 取得图层上所选择对象的线型ID
        /// </summary>
        public ObjectId GetLineTypeIdOfSelectedObjects()
        {
            // Returns Null when nothing is selected, there is no drawing, or the selected
            // entities' linetypes differ; otherwise it returns their common linetype id.
            ObjectId ltypeId = ObjectId.Null;

            if (ZwDocNet.ImpliedSelection == null || ZwDocNet.ImpliedSelection.Count <= 0)
            {
                return ltypeId;
            }

            Database db = ZwDocNet.CurDwg();
            if (db == null)
            {
                return ltypeId;
            }

            // curLtypeId and curHLayerId hold the common linetype and layer so far, each becoming
            // Null after a mismatch. hLayerOfByLayerLType holds the single layer of the ByLayer
            // entities until bSettingForByLayer turns off because two of them disagree.
            ObjectId curLtypeId = ObjectId.Null;
            ObjectId curHLayerId = ObjectId.Null;
            ObjectId hLayerOfByLayerLType = ObjectId.Null;
            bool bSettingForByLayer = true;

            ObjectId[] ids = ZwDocNet.ImpliedSelection.GetObjectIds();
            // blverifyOne lets only the first entity seed both trackers. After that, a Null
            // tracker is compared against each entity instead of being reseeded, so a mismatch
            // stays Null.
            bool blverifyOne = true;
            foreach (ObjectId id in ids)
            {
                Entity ent = null;

                try
                {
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

                    //  比较线型
                    if (curLtypeId == ObjectId.Null && blverifyOne != false)
                    {
                        curLtypeId = ent.LinetypeId;
                    }
                    else
                    {
                        if (curLtypeId != ent.LinetypeId)
                        {
                            curLtypeId = ObjectId.Null;
                        }
                    }

                    //  比较图层
                    if (curHLayerId == ObjectId.Null && blverifyOne != false)
                    {
                        curHLayerId = ent.LayerId;
                    }
                    else
                    {
                        if (curHLayerId != ent.LayerId)
                        {
                            curHLayerId = ObjectId.Null;
                        }
                    }

                    // After the first entity, once both linetype and layer are mixed, no later
                    // entity can change the result, so the loop stops.
                    if (blverifyOne == false && curLtypeId == ObjectId.Null && curHLayerId == ObjectId.Null)
                    {
                        break;
                    }

                    if (blverifyOne != false)
                    {
                        blverifyOne = false;
                    }

                    //  ByLayer
                    if (curLtypeId != ObjectId.Null && curLtypeId == db.ByLayerLinetype)
                    {
                        // The layer is tracked only while every entity seen so far uses the
                        // ByLayer linetype. Example: two ByLayer lines on layer A keep A here; a
                        // third on layer B resets it to Null and stops tracking.
                        if (bSettingForByLayer)
                        {
                            if (hLayerOfByLayerLType == ObjectId.Null)
                            {
                                hLayerOfByLayerLType = ent.LayerId;
                            }
                            else
                            {
                                if (hLayerOfByLayerLType != ent.LayerId)
                                {
                                    hLayerOfByLayerLType = ObjectId.Null;
                                    bSettingForByLayer = false;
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

            //  取得图层的线型，更新bylayer线型缓存
            if (curHLayerId != ObjectId.Null)
            {
                // One common layer supplies the cached linetype; with mixed layers, the drawing's
                // current layer (Clayer) supplies it.
                m_byLayerLineType = GetLineTypeOfLayer(curHLayerId);
            }
            else
            {
                m_byLayerLineType = GetLineTypeOfLayer(db.Clayer);
            }

            ltypeId = curLtypeId;

            //  选择集中的对象都是BYLAYER，则取得图层的线型
            if (hLayerOfByLayerLType != ObjectId.Null)
            {
                // When all entities use ByLayer on one layer, that layer's linetype overrides the
                // cache. Example: ByLayer lines on layers A and B return the ByLayer id, while the
                // cache keeps Clayer's linetype.
                m_byLayerLineType = GetLineTypeOfLayer(hLayerOfByLayerLType);
            }

            return ltypeId;
        }

        /// <summary>
        /// 取得图层的线型
        /// </summary>
        /// <param name="layerId">图层ID</param>
        /// <returns>线型</returns>
        private ObjectId GetLineTypeOfLayer(ObjectId layerId)
        {
            // Returns the layer record's LinetypeObjectId. It returns Null for a null or invalid
            // id, no drawing, a non-layer object, or an exception while reading.
            ObjectId layerLineType = ObjectId.Null;
            if (layerId.IsNull || !layerId.IsValid)
            {
                return layerLineType;
            }

            if (ZwDocNet.CurDwg() == null)
            {
                return layerLineType;
            }

            LayerTableRecord ltd = null;
            try
            {
                DBObject obj = layerId.Open(OpenMode.ForRead);
                if (obj == null)
                {
                    return layerLineType;
                }

                ltd = obj as LayerTableRecord;
                if (ltd == null)
                {
                    obj.Close();
                    return layerLineType;
                }

                layerLineType = ltd.LinetypeObjectId;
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

            return layerLineType;
        }

        /// <summary>
        /// 设置所选对象的线型
        /// </summary>
        /// <param name="info">线型信息</param>
        public void SetLineTypeOfSelectedObjects(LineTypeInfo info)
        {
            if (null == ZwDocNet.CurDwg())
            {
                return;
            }

            ObjectId ltypeId = ObjectId.Null;
            // ObjId is tested with is ObjectId before the cast, so an info carrying any other kind
            // of value, or null, is ignored.
            if (info == null || !(info.ObjId is ObjectId))
            {
                return;
            }
            ltypeId = (ObjectId)info.ObjId;

            if (ltypeId == ObjectId.Null || !ltypeId.IsValid)
            {
                return;
            }

            Document doc = Application.DocumentManager.MdiActiveDocument;
            // The document is locked and all writes share one transaction, which any exception
            // inside aborts so none of the changes are kept.
            using (doc.LockDocument())
            {
                EvnoTec.ZaldeLix.DatabaseServices.TransactionManager tm = doc.TransactionManager;
                using (Transaction tr = tm.StartTransaction())
                {
                    try
                    {
                        if (ZwDocNet.IsObjectSelected())
                        {
                            // This call runs before the ids are read, so the loop sees the implied
                            // selection as that call leaves it.
                            ZwDocNet.RemoveObjectsOnLockedLayer(tr);

                            ObjectId[] ids = ZwDocNet.ImpliedSelection.GetObjectIds();
                            foreach (ObjectId id in ids)
                            {
                                Entity ent = tr.GetObject(id, OpenMode.ForWrite) as Entity;
                                if (null == ent)
                                {
                                    continue;
                                }

                                ent.LinetypeId = ltypeId;
                            }
                        }
                        else
                        {
                            // Without a selection, the chosen linetype becomes the drawing's
                            // Celtype setting instead of changing any entity.
                            doc.Database.Celtype = ltypeId;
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

        /// <summary>
        /// 取得下拉列表显示的线型
        /// </summary>
        public ZwRibbonBase.LineTypeInfo GetDisplayLineType()
        {
            LineTypeInfo info = null;
            if (null == ZwDocNet.CurDwg())
            {
                return info;
            }

            ObjectId ltypeId = ObjectId.Null;
            // With a selection, Null comes back for mixed linetypes and that call refreshes the
            // layer cache. Otherwise the current linetype is shown and the cache takes the current
            // layer's linetype.
            if (ZwDocNet.IsObjectSelected())
            {
                ltypeId = GetLineTypeIdOfSelectedObjects();
            }
            else
            {
                ltypeId = Application.DocumentManager.MdiActiveDocument.Database.Celtype;
                //  get layer of linetype: bylayer for current layer
                m_byLayerLineType = GetLineTypeOfLayer(Application.DocumentManager.MdiActiveDocument
                                                                                       .Database
                                                                                       .Clayer);
            }

            if (ltypeId != ObjectId.Null)
            {
                // A non-empty cache is searched and the matching cached instance is returned; if
                // nothing matches, the result stays null. Only an empty cache leads to a freshly
                // built info, whose bitmap the caller then owns.
                if (m_linetypeList != null && m_linetypeList.Count > 0)
                {
                    foreach (LineTypeInfo lt in m_linetypeList)
                    {
                        if ((ObjectId)(lt.ObjId) == ltypeId)
                        {
                            info = lt;
                            break;
                        }
                    }
                }
                else
                {
                    info = GetLineTypeInfoFromId(ltypeId);
                }
            }

            if (info != null)
            {
                // For the ByLayer entry, the generic bitmap is freed and replaced by one drawn for
                // the cached layer linetype. Since info may be the cached list entry, the list
                // itself then holds the new handle, and ReleaseInfoList frees it.
                if ((ObjectId)(info.ObjId) == ZwDocNet.CurDwg().ByLayerLinetype)
                {
                    ReleaseBitmap(info);
                    info.hBitmap = GetByLayerLineTypeBitmap();
                }
            }

            return info;
        }
    }
}
