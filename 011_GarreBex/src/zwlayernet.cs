/*
 * Reads and changes the layer table records of the current drawing for a ribbon layer control.
 * Each record is turned into a LayerInfo that holds a display colour, the name and the on/off,
 * frozen, locked, modified and viewport-frozen flags. Read methods open objects directly with Open
 * and close them in finally blocks. SetLayer and ModifyLayer lock the active document and make
 * their changes inside a transaction. GetDisplayLayerId picks the layer to show: the shared layer
 * of the implied selection when something is selected, otherwise the drawing's current layer. Many
 * failures are caught and discarded, so callers get null, ObjectId.Null or an empty list rather
 * than an exception.
 */
using System;
using System.Windows.Forms;
using System.Collections.Generic;
using EvnoTec.ZaldeLix.ApplicationServices;
using EvnoTec.ZaldeLix.DatabaseServices;
using EvnoTec.ZaldeLix.Geometry;
using EvnoTec.ZaldeLix.EditorInput;
using EvnoTec.ZaldeLix.Colors;
using ZwRibbonBase;
using System.Windows.Media;

namespace GarreBex
{
    /// <summary>
    /// Keeps no drawing state of its own apart from the fields below; every query reads the drawing
    /// returned by ZwDocNet.CurDwg or the active document at the moment it is called.
    /// </summary>
    public class ZwLayerNet
    {
        /// <summary>
        /// 当前图层
        /// </summary>
        LayerInfo m_Clayer;
        public bool NeedSetValue { get; set; }
        public bool NeedUpdateContent { get; set; }
        /// <summary>
        /// Copied from the static ZwWpfHelp.m_MsgCenter when the instance is built, so it refers to
        /// whatever that static held at construction time.
        /// </summary>
        private ZwRibbonBase.CWpfMessageCenter m_MsgCenter = ZwWpfHelp.m_MsgCenter;

        public ZwLayerNet()
        {
            NeedSetValue = true;
            NeedUpdateContent = true;
        }

        /// <summary>
        /// 获取当前显示图层的信息
        /// </summary>
        /// <returns>如果返回空说明有错误</returns>
        public ZwRibbonBase.LayerInfo GetDisplayLayerInfo()
        {
            // When the selection spans several layers, GetDisplayLayerId gives ObjectId.Null, and
            // GetLayerInfoById then returns null for it.
            return GetLayerInfoById(GetDisplayLayerId());
        }

        public ZwRibbonBase.LayerInfo GetLayerInfoByIdObj(Object layerId)
        {
            if (null == layerId)
            {
                return null;
            }

            // Unboxing cast: a non-null argument that is not an ObjectId throws
            // InvalidCastException, and nothing here catches it.
            return GetLayerInfoById((ObjectId)layerId);
        }

        /// <summary>
        /// 获取图层的信息
        /// </summary>
        /// <remarks>如果layerId没有数据库对应，返回一个空对象，如果返回空说明有错误</remarks>
        /// <param name="layerId">图层的id</param>
        /// <returns>获取图层的信息</returns>
        /// 
        public ZwRibbonBase.LayerInfo GetLayerInfoById(ObjectId layerId)
        {
            // Null or invalid ids are rejected before any database access, so the result is null
            // rather than an exception.
            if (ObjectId.Null == layerId || !layerId.IsValid)
            {
                return null;
            }

            if (null == ZwDocNet.CurDwg())
            {
                return null;
            }

            EvnoTec.ZaldeLix.DatabaseServices.Database dwg = ZwDocNet.CurDwg();
            if (null == dwg)
            {
                return null;
            }

            EvnoTec.ZaldeLix.DatabaseServices.LayerTableRecord layerTableRecord = null;
            ZwRibbonBase.LayerInfo retVal = null;

            try
            {
                // Objects opened with Open must be closed by hand; the finally block only covers
                // the case where the object turns out to be a layer record.
                DBObject dbObj = layerId.Open(OpenMode.ForRead);
                if (null == dbObj)
                {
                    return retVal;
                }

                layerTableRecord = dbObj as EvnoTec.ZaldeLix.DatabaseServices.LayerTableRecord;

                if (null == layerTableRecord)
                {
                    // A non-layer object is closed here because layerTableRecord stays null, so
                    // the finally block would skip it.
                    dbObj.Close();
                    return retVal;
                }

                retVal = new ZwRibbonBase.LayerInfo();

                EvnoTec.ZaldeLix.Colors.Color color = layerTableRecord.Color;
                // Read on every call, so the colour mapping below follows whichever space is
                // active at the moment of the query.
                bool TileMode = Convert.ToInt32(EvnoTec.ZaldeLix.ApplicationServices.Application.GetSystemVariable("TILEMODE")) == 0;
                // Colour indices 7 and 255 become explicit RGB values: black when TILEMODE is 0,
                // white otherwise. Example: a layer with index 7 while TILEMODE is 1 gets
                // 255,255,255. Every other colour keeps its stored value.
                if ((color.ColorIndex == 7) || (color.ColorIndex == 255))
                {
                    if (TileMode)
                    {
                        color = EvnoTec.ZaldeLix.Colors.Color.FromRgb((byte)0, (byte)0, (byte)0);
                    }
                    else
                    {
                        color = EvnoTec.ZaldeLix.Colors.Color.FromRgb((byte)255, (byte)255, (byte)255);
                    }
                }

                // The stored colour is copied channel by channel into a WPF colour, alpha
                // included.
                retVal.LayerColor = System.Windows.Media.Color.FromArgb(
                        color.ColorValue.A,
                        color.ColorValue.R,
                        color.ColorValue.G,
                        color.ColorValue.B);
                retVal.ObjectId = layerId;
                retVal.LayerName = layerTableRecord.Name;
                // The ribbon flag is the inverse of the record's IsOff.
                retVal.IsSwitchOn = !layerTableRecord.IsOff;
                retVal.IsFrozen = layerTableRecord.IsFrozen;
                retVal.IsLocked = layerTableRecord.IsLocked;
                retVal.IsModified = layerTableRecord.IsModified;
                retVal.IsLayFrozen = ZwDocNet.IsVpFrozen(layerTableRecord);
            }
            catch (System.Exception e)
            {
                // If a property read throws after the LayerInfo has been created, the partly
                // filled object is still returned, not null.
                ;
            }
            finally
            {
                // Runs on every exit path, including the early return above, so the layer record
                // opened for read is always closed once the cast has succeeded.
                if (null != layerTableRecord)
                {
                    layerTableRecord.Close();
                }
            }

            return retVal;
        }

        /// <summary>
        /// 获取图层的信息
        /// </summary>
        /// <param name="layerName">图层的名称</param>
        /// <returns>LayerInfo对象如果没有这个图层返回null</returns>
        public ZwRibbonBase.LayerInfo GetLayerInfoByName(string layerName)
        {
            // Looks up the layer by name in the layer table, then hands the id to
            // GetLayerInfoById, which opens the record while the table is still open for read.
            EvnoTec.ZaldeLix.DatabaseServices.Database dwg = ZwDocNet.CurDwg();
            if (null == dwg)
            {
                return null;
            }

            EvnoTec.ZaldeLix.DatabaseServices.LayerTable layers = null;

            try
            {
                DBObject dbObj = dwg.LayerTableId.Open(OpenMode.ForRead);
                if (null == dbObj)
                {
                    return null;
                }

                layers = dbObj as EvnoTec.ZaldeLix.DatabaseServices.LayerTable;

                if (null == layers)
                {
                    // The opened object is not a layer table, so it is closed here; the finally
                    // block would not see it.
                    dbObj.Close();
                    return null;
                }

                // A failure in the name lookup lands in the catch below, and the method ends with
                // null.
                ObjectId layerId = layers[layerName];
                // The finally block still closes the table after this return has been evaluated.
                return GetLayerInfoById(layerId);
            }
            catch (System.Exception e)
            {
                ;
            }
            finally
            {
                if (null != layers)
                {
                    layers.Close();
                }
            }

            // Reached only after an exception has been swallowed.
            return null;
        }

        /// <summary>
        /// 获取当前zwCAD里面所有图层的信息
        /// </summary>
        /// <returns>所有图层信息集合</returns>
        public List<LayerInfo> GetAllLayersFromDb()
        {

            // Returned as is, possibly empty, when there is no drawing or the table cannot be
            // opened; callers never get null.
            List<LayerInfo> layerInfos = new List<LayerInfo>();

            EvnoTec.ZaldeLix.DatabaseServices.Database dwg = ZwDocNet.CurDwg();
            if (null == dwg)
            {
                return layerInfos;
            }
            // Read once before the loop, so every layer in one call is mapped with the same
            // TILEMODE value.
            bool TileMode = Convert.ToInt32(EvnoTec.ZaldeLix.ApplicationServices.Application.GetSystemVariable("TILEMODE")) == 0;

            EvnoTec.ZaldeLix.DatabaseServices.LayerTable layers = null;

            try
            {
                DBObject dbObj = dwg.LayerTableId.Open(OpenMode.ForRead);
                if (null == dbObj)
                {
                    return layerInfos;
                }

                layers = dbObj as EvnoTec.ZaldeLix.DatabaseServices.LayerTable;

                if (null == layers)
                {
                    dbObj.Close();
                    return layerInfos;
                }

                // Each layer has its own try/finally, so a record that fails to open or read is
                // skipped without losing the layers already collected.
                foreach (ObjectId layerId in layers)
                {
                    EvnoTec.ZaldeLix.DatabaseServices.LayerTableRecord layerTableRecord = null;
                    try
                    {
                        DBObject dbLayerInnerObj = layerId.Open(OpenMode.ForRead);
                        if (null == dbLayerInnerObj)
                        {
                            continue;
                        }

                        layerTableRecord = dbLayerInnerObj as EvnoTec.ZaldeLix.DatabaseServices.LayerTableRecord;

                        if (null == layerTableRecord)
                        {
                            dbLayerInnerObj.Close();
                            continue;
                        }

                        EvnoTec.ZaldeLix.Colors.Color color = layerTableRecord.Color;
                        // The same index 7 and 255 mapping as in GetLayerInfoById, so both methods
                        // report the same colour for a given layer.
                        if ((color.ColorIndex == 7) || (color.ColorIndex == 255))
                        {
                            if (TileMode)
                            {
                                color = EvnoTec.ZaldeLix.Colors.Color.FromRgb((byte)0, (byte)0, (byte)0);
                            }
                            else
                            {
                                color = EvnoTec.ZaldeLix.Colors.Color.FromRgb((byte)255, (byte)255, (byte)255);
                            }
                        }

                        LayerInfo layerInfo = new LayerInfo();
                        layerInfo.LayerColor = System.Windows.Media.Color.FromArgb(
                                                color.ColorValue.A,
                                                color.ColorValue.R,
                                                color.ColorValue.G,
                                                color.ColorValue.B);
                        layerInfo.ObjectId = layerId;
                        layerInfo.LayerName = layerTableRecord.Name;
                        layerInfo.IsSwitchOn = !layerTableRecord.IsOff;
                        layerInfo.IsFrozen = layerTableRecord.IsFrozen;
                        layerInfo.IsLocked = layerTableRecord.IsLocked;
                        layerInfo.IsModified = layerTableRecord.IsModified;
                        layerInfo.IsLayFrozen = ZwDocNet.IsVpFrozen(layerTableRecord);

                        layerInfos.Add(layerInfo);

                    }
                    catch (System.Exception e)
                    {
                        ;
                    }
                    finally
                    {
                        if (null != layerTableRecord)
                        {
                            layerTableRecord.Close();
                        }
                    }

                }
            }
            catch (System.Exception e)
            {
                // A failure while walking the table still returns the layers gathered up to that
                // point.
                ;
            }
            finally
            {
                if (null != layers)
                {
                    layers.Close();
                }
            }

            return layerInfos;
        }

        /// <summary>
        /// 获得当前要显示图层的内部Id
        /// </summary>
        /// <returns></returns>
        public ObjectId GetDisplayLayerId()
        {
            ObjectId layerId = ObjectId.Null;

            // With a selection, the result is the selection's common layer, or ObjectId.Null if
            // the selected objects lie on different layers; it does not fall back to the current
            // layer.
            if (ZwDocNet.IsObjectSelected())
            {
                layerId = GetLayerIdOfSelectedObjects();
            }
            else
            {
                layerId = GetCurrentLayerId();
            }

            return layerId;
        }

        /// <summary>
        /// 获得当前图层的内部Id
        /// </summary>
        /// <returns></returns>
        public ObjectId GetCurrentLayerId()
        {
            ObjectId layerId = ObjectId.Null;

            if (null == ZwDocNet.CurDwg())
            {
                return layerId;
            }

            try
            {
                // Clayer is the drawing's current layer id; a failure leaves ObjectId.Null.
                layerId = ZwDocNet.CurDwg().Clayer;
            }
            catch (System.Exception e)
            {
                ;
            }

            return layerId;
        }

        /// <summary>
        /// 通过图层Id获得其名称
        /// </summary>
        /// <param name="layerId">每层Id号</param>
        /// <returns>图层名称，如果返回null说明有错误</returns>
        public string GetLayerNameByLayerId(ObjectId layerId)
        {
            // Null is returned when there is no drawing, the id does not open, the object is not a
            // layer record, or any exception occurs.
            string layerName = null;

            if (null == ZwDocNet.CurDwg())
            {
                return layerName;
            }

            EvnoTec.ZaldeLix.DatabaseServices.LayerTableRecord layerTableRecord = null;

            try
            {
                DBObject dbObj = layerId.Open(OpenMode.ForRead);
                if (null == dbObj)
                {
                    return layerName;
                }

                layerTableRecord = dbObj as EvnoTec.ZaldeLix.DatabaseServices.LayerTableRecord;

                if (null == layerTableRecord)
                {
                    // Closed here because only layer records are closed in the finally block.
                    dbObj.Close();
                    return layerName;
                }

                layerName = layerTableRecord.Name;
            }
            catch (System.Exception e)
            {
                ;
            }
            finally
            {
                if (null != layerTableRecord)
                {
                    layerTableRecord.Close();
                }
            }

            return layerName;

        }

        /// <summary>
        /// 获得选中对象的Layer Id
        /// </summary>
        /// <remarks> 如果返回<see cref="ObjectId.Null"/>，那么可能有两种情景：1、选中对象集合不属于同一层上的对象、非法
        /// 对象打开等2、内部数据库出现错误【不可能】</remarks>
        /// <returns></returns>
        public ObjectId GetLayerIdOfSelectedObjects()
        {
            ObjectId layerId = ObjectId.Null;

            if (null == ZwDocNet.CurDwg())
            {
                return layerId;
            }

            try
            {
                // The implied (pick-first) selection; without one the method returns
                // ObjectId.Null.
                SelectionSet ss = ZwDocNet.ImpliedSelection;
                if (null == ss)
                {
                    return layerId;
                }

                // The first entity's layer becomes the reference, and any later entity on another
                // layer resets the result to ObjectId.Null and stops the loop. Example: entities
                // on A, A, B give Null; entities on A, A give A. Objects that fail to open or are
                // not entities are skipped.
                foreach (ObjectId id in ss.GetObjectIds())
                {
                    EvnoTec.ZaldeLix.DatabaseServices.Entity entity = null;

                    try
                    {
                        DBObject dbObj = id.Open(OpenMode.ForRead);
                        if (null == dbObj)
                        {
                            continue;
                        }

                        entity = dbObj as EvnoTec.ZaldeLix.DatabaseServices.Entity;

                        if (null == entity)
                        {
                            dbObj.Close();
                            continue;
                        }

                        if (layerId == ObjectId.Null)
                        {
                            layerId = entity.LayerId;
                        }
                        else
                        {
                            if (layerId != entity.LayerId)
                            {
                                layerId = ObjectId.Null;
                                // The finally block still runs after this break, so the entity is
                                // closed.
                                break;
                            }
                        }
                    }
                    catch (System.Exception e)
                    {
                        ;
                    }
                    finally
                    {
                        if (null != entity)
                        {
                            entity.Close();
                        }
                    }
                }
            }
            catch (System.Exception e)
            {
                ;
            }

            return layerId;
        }


        /// <remarks> 注意如果关闭，冻结或者锁定该图层后，该操作返回false，最终会影响zwCAD的显示使其为空白，需要将其打开(resume)才能重新显示</remarks>
        /// <returns></returns>
        /// 
        public bool SetLayer(LayerInfo info)
        {
            // The ObjectId is stored as an object, so it is type-checked before it is unboxed; a
            // null info throws NullReferenceException here.
            if (!(info.ObjectId is ObjectId) || (ObjectId)info.ObjectId == ObjectId.Null || null == ZwDocNet.CurDwg())
            {
                return false;
            }

            ObjectId layerId = (ObjectId)info.ObjectId;

            EvnoTec.ZaldeLix.ApplicationServices.Document AcadDoc = EvnoTec.ZaldeLix.ApplicationServices.Application.DocumentManager.MdiActiveDocument;
            // The document lock and the transaction are both held in using blocks. Any return
            // before Commit disposes the transaction uncommitted, so nothing written up to that
            // point is kept.
            using (AcadDoc.LockDocument())
            {
                EvnoTec.ZaldeLix.DatabaseServices.TransactionManager tmpAcTransMgr = AcadDoc.TransactionManager;
                using (EvnoTec.ZaldeLix.DatabaseServices.Transaction tmpAcTrans = tmpAcTransMgr.StartTransaction())
                {
                    try
                    {
                        // Opened through the transaction, so it needs no Close call.
                        EvnoTec.ZaldeLix.DatabaseServices.LayerTableRecord layerTableRecord = tmpAcTrans.GetObject(layerId, OpenMode.ForRead) as EvnoTec.ZaldeLix.DatabaseServices.LayerTableRecord;

                        if (null == layerTableRecord)
                        {
                            return false;
                        }

                        ZwDocNet.RemoveObjectsOnLockedLayer(tmpAcTrans);

                        // With a selection, the selected entities are moved onto the layer.
                        // Without one, the layer becomes the drawing's current layer.
                        if (ZwDocNet.IsObjectSelected())
                        {
                            ObjectId[] ids = ZwDocNet.ImpliedSelection.GetObjectIds();

                            // 修改图层
                            foreach (ObjectId objeId in ids)
                            {
                                // Ids that are not entities come back as null through the as-cast
                                // and are skipped.
                                EvnoTec.ZaldeLix.DatabaseServices.Entity acEnt = tmpAcTrans.GetObject(objeId, OpenMode.ForWrite) as EvnoTec.ZaldeLix.DatabaseServices.Entity;
                                if (null == acEnt)
                                {
                                    continue;
                                }

                                // Only entities not already on the target layer are written.
                                if (acEnt.LayerId != (ObjectId)info.ObjectId)
                                {
                                    acEnt.LayerId = (ObjectId)info.ObjectId;
                                }
                            }

                            // Moving objects onto a frozen or off layer leaves them invisible, so
                            // the selection is cleared and a warning reports how many objects were
                            // moved; the move itself is still committed.
                            if (layerTableRecord.IsFrozen || layerTableRecord.IsOff)
                            {
                                AcadDoc.Editor.SetImpliedSelection(new ObjectId[0]);

                                //这部分消息是选择对象层被冻结关闭锁定,请进行解冻等操作以选中该图层下的实体
                                string strLyr1752Msg = ZwWpfHelp.m_ResCenter.GetResource("ID_RB3822", EnumResourceType.strRBMngString).ToString();
                                string strLyr1752Msg1 = ZwWpfHelp.m_ResCenter.GetResource("ID_RB3826", EnumResourceType.strRBMngString).ToString();
                                // The count of moved objects, ids.Length, is formatted into the
                                // second resource string and appended to the first.
                                string strLyr1752Msg2 = strLyr1752Msg + String.Format(strLyr1752Msg1, ids.Length);
                                string strLyr1752Cap = ZwWpfHelp.m_ResCenter.GetResource("ID_RB3823", EnumResourceType.strRBMngString).ToString();
                                MessageBox.Show(strLyr1752Msg2, strLyr1752Cap, MessageBoxButtons.OK, MessageBoxIcon.Warning);
                            }
                        }
                        else
                        {
                            // A frozen or dependent layer is not made current; the warning is
                            // shown and the uncommitted transaction is discarded.
                            if (layerTableRecord.IsFrozen || layerTableRecord.IsDependent)
                            {
                                //如果不满足以下两个条件中任一一个，则不能设置为当前层
                                string strLyr1752Msg = ZwWpfHelp.m_ResCenter.GetResource("ID_RB3824", EnumResourceType.strRBMngString).ToString();
                                string strLyr1752Cap = ZwWpfHelp.m_ResCenter.GetResource("ID_RB3825", EnumResourceType.strRBMngString).ToString();
                                MessageBox.Show(strLyr1752Msg, strLyr1752Cap, MessageBoxButtons.OK, MessageBoxIcon.Warning);

                                return false;
                            }
                            else
                            {
                                AcadDoc.Database.Clayer = (ObjectId)info.ObjectId;
                            }
                        }

                        tmpAcTrans.Commit();
                    }
                    catch (EvnoTec.ZaldeLix.Runtime.Exception e)
                    {
                        // Only the platform's runtime exception is caught here. The transaction is
                        // disposed uncommitted and the method returns false; other exception types
                        // propagate to the caller.
                        return false;
                    }
                }
            }

            return true;
        }

        /// <summary>
        /// Returns the m_Clayer field as stored; it does not query the drawing, unlike
        /// GetCurrentLayerId.
        /// </summary>
        public LayerInfo GetCurrentLayer()
        {
            return m_Clayer;
        }


        /// <summary>
        /// info.nIndex chooses the single property to change: 0 on/off, 1 freeze, 2 lock, 4 colour
        /// through a dialog, 5 freeze in the current viewport. Any other value changes nothing yet
        /// still commits and returns true.
        /// </summary>
        public bool ModifyLayer(LayerInfo info)
        {
            bool retVal = false;

            if (null == ZwDocNet.CurDwg())
            {
                return retVal;
            }

            // This unboxing sits outside any try, so a non-ObjectId value throws to the caller.
            ObjectId layerId = (ObjectId)info.ObjectId;
            if (layerId == ObjectId.Null || !layerId.IsValid)
            {
                return retVal;
            }

            bool bCurrentLayer = false;
            // Worked out before the document is locked; the on/off and freeze cases use it to
            // guard the current layer.
            if (layerId == GetCurrentLayerId())
            {
                bCurrentLayer = true;
            }

            // 修改层状态后显示有延迟，需要强调刷新
            bool bNeedRefrenshLayerState = false;

            EvnoTec.ZaldeLix.ApplicationServices.Document AcadDoc = EvnoTec.ZaldeLix.ApplicationServices.Application.DocumentManager.MdiActiveDocument;
            using (AcadDoc.LockDocument())
            {
                EvnoTec.ZaldeLix.DatabaseServices.TransactionManager tmpAcTransMgr = AcadDoc.TransactionManager;
                using (EvnoTec.ZaldeLix.DatabaseServices.Transaction tmpAcTrans = tmpAcTransMgr.StartTransaction())
                {
                    // Opened for write outside the try, so a failure here propagates rather than
                    // returning false.
                    EvnoTec.ZaldeLix.DatabaseServices.LayerTableRecord layerTableRecord = tmpAcTrans.GetObject(layerId, OpenMode.ForWrite) as EvnoTec.ZaldeLix.DatabaseServices.LayerTableRecord;
                    if (null == layerTableRecord)
                    {
                        // Returns false with no change, because the transaction is disposed
                        // without Commit.
                        return retVal;
                    }

                    try
                    {
                        switch (info.nIndex)
                        {
                            case 0:                      // 开关
                                {
                                    // Turning off the current layer needs a Yes from the user. Any
                                    // other answer returns false, and the uncommitted transaction
                                    // drops the change.
                                    if (bCurrentLayer && !info.IsSwitchOn)
                                    {
                                        string strLyr1752Msg = ZwWpfHelp.m_ResCenter.GetResource("ID_RB3788", EnumResourceType.strRBMngString).ToString();
                                        string strLyr1752Cap = ZwWpfHelp.m_ResCenter.GetResource("ID_RB3787", EnumResourceType.strRBMngString).ToString();
                                        if (DialogResult.Yes != MessageBox.Show(strLyr1752Msg, strLyr1752Cap, MessageBoxButtons.YesNo))
                                        {
                                            return retVal;
                                        }
                                    }

                                    layerTableRecord.IsOff = !info.IsSwitchOn;
                                }
                                break;

                            case 1:                      // 冻结 解冻
                                {
                                    // Freezing the current layer is refused outright with a
                                    // message, and nothing is committed.
                                    if (bCurrentLayer && info.IsFrozen)
                                    {
                                        string strLyr1752Msg = ZwWpfHelp.m_ResCenter.GetResource("ID_RB3790", EnumResourceType.strRBMngString).ToString();
                                        string strLyr1752Cap = ZwWpfHelp.m_ResCenter.GetResource("ID_RB3789", EnumResourceType.strRBMngString).ToString();
                                        MessageBox.Show(strLyr1752Msg, strLyr1752Cap);
                                        return retVal;
                                    }

                                    layerTableRecord.IsFrozen = info.IsFrozen;

                                    // Only thawing asks for the regeneration further down.
                                    if (!layerTableRecord.IsFrozen)
                                    {
                                        bNeedRefrenshLayerState = true;
                                    }
                                }
                                break;

                            case 2:                      // 锁定
                                {
                                    layerTableRecord.IsLocked = info.IsLocked;
                                    // Both locking and unlocking ask for the regeneration.
                                    bNeedRefrenshLayerState = true;
                                }
                                break;

                            case 4:
                                {
                                    // The layer's present colour seeds the dialog. A null result
                                    // leaves the layer unchanged, but the method still returns
                                    // true.
                                    EvnoTec.ZaldeLix.Colors.Color zColor = ZwColorNet.GetColorOfLayer((ObjectId)info.ObjectId);
                                    EvnoTec.ZaldeLix.Colors.Color zcadColor = ZwNetBase.GetColorFromColorDialog(zColor, false);

                                    if (null != zcadColor)
                                    {
                                        layerTableRecord.Color = zcadColor;
                                        // info.LayerColor is rewritten from the new record colour,
                                        // without the index 7 and 255 mapping used by the read
                                        // methods.
                                        info.LayerColor = System.Windows.Media.Color.FromArgb(
                                            layerTableRecord.Color.ColorValue.A,
                                            layerTableRecord.Color.ColorValue.R,
                                            layerTableRecord.Color.ColorValue.G,
                                            layerTableRecord.Color.ColorValue.B);
                                    }
                                }
                                break;

                            case 5:                      // 当前视口冻结解冻
                                {
                                    EvnoTec.ZaldeLix.EditorInput.Editor e = AcadDoc.Editor;
                                    // When the editor has no current viewport id, zcadViewport
                                    // stays null and the case does nothing.
                                    EvnoTec.ZaldeLix.DatabaseServices.Viewport zcadViewport = (e.CurrentViewportObjectId.IsNull) ? null : tmpAcTrans.GetObject(e.CurrentViewportObjectId, OpenMode.ForWrite) as EvnoTec.ZaldeLix.DatabaseServices.Viewport;

                                    if (null != zcadViewport)
                                    {
                                        // The viewport freeze and thaw calls take an enumerator,
                                        // so the single layer id is wrapped in a one-element
                                        // array.
                                        ObjectId[] oIDs = new ObjectId[1] { layerId };
                                        if (info.IsLayFrozen)
                                        {
                                            zcadViewport.FreezeLayersInViewport(oIDs.GetEnumerator());
                                        }
                                        else
                                        {
                                            zcadViewport.ThawLayersInViewport(oIDs.GetEnumerator());
                                            bNeedRefrenshLayerState = true;
                                        }
                                    }
                                }
                                break;

                            default:
                                break;
                        }

                        retVal = true;

                        // Checked after every case, so a layer left frozen or off also clears the
                        // pick-first selection.
                        if (layerTableRecord.IsFrozen || layerTableRecord.IsOff)
                        {
                            AcadDoc.Editor.SetImpliedSelection(new ObjectId[0]);
                        }

                        if (bNeedRefrenshLayerState)
                        {
                            // 在zwcad2015下实体是不可见的，反初始化到ZwRbPower启动时的情况或者界面上看图层没有刷新，zwcad不知道什么问题
                            EvnoTec.ZaldeLix.ApplicationServices.Utilities.RegenLayers(new ObjectId[1] { layerId }, 1);
                        }

                        tmpAcTrans.Commit();
                    }
                    catch (System.Exception e)
                    {
                        retVal = false;
                        tmpAcTrans.Abort();
                    }
                }
            }

            // The drawing view is focused and the display synchronised only after a successful
            // commit.
            if (retVal)
            {
                EvnoTec.ZaldeLix.Internal.Utils.SetFocusToDwgView();
                EvnoTec.ZaldeLix.Internal.Utils.SynchZcadDisplay();
            }

            return retVal;
        }

        /// <remarks> 如果没查询到层信息，返回一个空对象</remarks>
        /// <returns></returns>
        public LayerInfo GetLayerById(Object sId)
        {
            // A null or non-ObjectId argument returns null, but a missing drawing or a failed open
            // returns an empty LayerInfo. Callers must tell these two results apart.
            if (!(sId is ObjectId))
            {
                return null;
            }

            // Unlike GetLayerInfoById, this method never sets ObjectId on the result.
            LayerInfo retVal = new LayerInfo();

            if (null == ZwDocNet.CurDwg())
            {
                return retVal;
            }

            EvnoTec.ZaldeLix.ApplicationServices.Document AcadDoc = EvnoTec.ZaldeLix.ApplicationServices.Application.DocumentManager.MdiActiveDocument;
            EvnoTec.ZaldeLix.DatabaseServices.Database tmpAcDb = AcadDoc.Database;

            ObjectId layerId = (ObjectId)sId;

            Object TileMode = EvnoTec.ZaldeLix.ApplicationServices.Application.GetSystemVariable("TILEMODE");

            EvnoTec.ZaldeLix.DatabaseServices.LayerTableRecord layerTableRecord = null;
            EvnoTec.ZaldeLix.DatabaseServices.LayerTableRecord layerZeroTableRecord = null;

            try
            {
                DBObject dbObj = layerId.Open(OpenMode.ForRead);
                ObjectId LayZeroId = tmpAcDb.LayerZero;
                // Layer zero is opened as well, so the layer's id can be compared with it below.
                DBObject dbZeroObj = LayZeroId.Open(OpenMode.ForRead);

                if (null != dbObj && null != dbZeroObj)
                {
                    layerTableRecord = dbObj as EvnoTec.ZaldeLix.DatabaseServices.LayerTableRecord;
                    layerZeroTableRecord = dbZeroObj as EvnoTec.ZaldeLix.DatabaseServices.LayerTableRecord;


                    if (null != layerTableRecord)
                    {
                        retVal.LayerColor = new System.Windows.Media.Color();

                        retVal.LayerColor = System.Windows.Media.Color.FromArgb(
                                                layerTableRecord.Color.ColorValue.A,
                                                layerTableRecord.Color.ColorValue.R,
                                                layerTableRecord.Color.ColorValue.G,
                                                layerTableRecord.Color.ColorValue.B);

                        // When TILEMODE is 0 and the layer is layer 0, the RGB channels are forced
                        // to black and the stored alpha is kept. The ids are compared through
                        // their string forms, ignoring case. Indices 7 and 255 are not remapped
                        // here.
                        if (Convert.ToInt32(TileMode) == 0)
                        {
                            ObjectId idD0 = layerZeroTableRecord.ObjectId;
                            if (String.Compare(idD0.ToString(), layerTableRecord.ObjectId.ToString(), true) == 0)
                            {
                                retVal.LayerColor = System.Windows.Media.Color.FromArgb(layerTableRecord.Color.ColorValue.A, 0, 0, 0);
                            }
                        }

                        retVal.LayerName = layerTableRecord.Name;
                        retVal.IsSwitchOn = !layerTableRecord.IsOff;
                        retVal.IsFrozen = layerTableRecord.IsFrozen;
                        retVal.IsLocked = layerTableRecord.IsLocked;
                        retVal.IsModified = layerTableRecord.IsModified;
                        retVal.IsLayFrozen = ZwDocNet.IsVpFrozen(layerTableRecord);
                    }
                    else
                    {
                        // An object that is not a layer record returns null; the finally block
                        // still closes the layer zero record.
                        return null;
                    }
                }
                else
                {
                    // When either open gave null, whichever object did open is closed, and the
                    // empty LayerInfo is returned.
                    if (null != dbObj)
                    {
                        dbObj.Close();
                    }

                    if (null != dbZeroObj)
                    {
                        dbZeroObj.Close();
                    }
                }
            }
            catch (System.Exception e)
            {
                ;
            }
            finally
            {
                // Both layer records are closed here on every path where their casts succeeded.
                if (null != layerTableRecord)
                {
                    layerTableRecord.Close();
                }

                if (null != layerZeroTableRecord)
                {
                    layerZeroTableRecord.Close();
                }
            }

            return retVal;
        }


    }
}
