/*
 * Reads and applies dimension styles in the active drawing, working either on the implied
 * (pickfirst) selection or on the database's current style. GetAllDimStylesFromDb walks the style
 * table and turns each record into a DimStyleInfo through GetDimStyleInfoFromId.
 * GetDisplayDimStyle picks the one style to show, from the selected objects or from the database
 * default, and sets ObjectIsNotDimSelected on the way. SetDimStyle is the write path: under a
 * document lock and one transaction it either moves each selected dimension, leader or feature
 * control frame to the chosen style or makes that style current. The read paths open objects with
 * Open and must close them, while the write path lets the transaction own them; exceptions are
 * swallowed, so callers see empty, null or ObjectId.Null results instead.
 */
using System;
using System.Collections.Generic;

using EvnoTec.ZaldeLix.DatabaseServices;
using EvnoTec.ZaldeLix.EditorInput;
using EvnoTec.ZaldeLix.Geometry;
using EvnoTec.ZaldeLix.ApplicationServices;

using ZwRibbonBase;

namespace GarreBex
{
    public class ZwDimStyleNet
    {
        public DimStyleInfo DisplayTextStyle { get; set; }
        public bool NeedSetValue { get; set; }
        /// <summary>
        /// Set to true by GetDimStyleIdOfSelectedObjects when a selected entity has no dimension
        /// style, and reset to false at the start of each GetDisplayDimStyle call, so it describes
        /// only the latest lookup.
        /// </summary>
        public bool ObjectIsNotDimSelected { get; set; }

        public ZwDimStyleNet()
        {
            NeedSetValue = true;
        }

        /// <summary>
        /// Returns one entry per style record that GetDimStyleInfoFromId can read. The list is
        /// empty when there is no drawing or the table cannot be opened; if an exception occurs
        /// mid-loop, the entries gathered so far are returned.
        /// </summary>
        public List<DimStyleInfo> GetAllDimStylesFromDb()
        {
            Database mainDb = ZwDocNet.CurDwg();

            if (mainDb == null)
            {
                return new List<DimStyleInfo>();
            }

            List<DimStyleInfo> alldsInfo = new List<DimStyleInfo>();

            DimStyleTable dsTable = null;

            try
            {
                // Opened with Open rather than through a transaction, so it must be closed by
                // hand. The finally block closes only a successfully cast table, which is why the
                // non-table branch closes dso itself.
                DBObject dso = mainDb.DimStyleTableId.Open(OpenMode.ForRead);
                if (null == dso)
                {
                    return alldsInfo;
                }
                dsTable = dso as DimStyleTable;
                if (null == dsTable)
                {
                    dso.Close();
                    return alldsInfo;
                }

                // Ids that fail to open or are not style records come back as null and are
                // skipped.
                foreach (ObjectId dsId in dsTable)
                {
                    DimStyleInfo dsInfo = GetDimStyleInfoFromId(dsId);
                    
                    if (dsInfo != null)
                    {
                        alldsInfo.Add(dsInfo);
                    }
                }
            }
            catch
                (Exception)
            {
            }
            finally
            {
                if (null != dsTable)
                {
                    dsTable.Close();
                }
            }

            return alldsInfo;
        }

        /// <summary>
        /// Builds a DimStyleInfo holding only the record's name and id. Returns null for a null or
        /// invalid id, for an object that is not a DimStyleTableRecord, or when opening throws.
        /// </summary>
        private DimStyleInfo GetDimStyleInfoFromId(ObjectId dimstyleRecId)
        {
            DimStyleInfo dsInfo = null;

            if (dimstyleRecId.IsNull || !dimstyleRecId.IsValid)
            {
                return dsInfo;
            }

            DimStyleTableRecord dsRec = null;
            try
            {
                DBObject dso = dimstyleRecId.Open(OpenMode.ForRead);
                if (null == dso)
                {
                    return dsInfo;
                }
                dsRec = dso as DimStyleTableRecord;
                if (null == dsRec)
                {
                    dso.Close();
                    return dsInfo;
                }

                dsInfo = new DimStyleInfo();
                dsInfo.sName = dsRec.Name;
                dsInfo.ObjectId = dimstyleRecId;
            }
            catch
                (Exception)
            {
            }
            finally
            {
                if (null != dsRec)
                {
                    dsRec.Close();
                }
            }

            return dsInfo;
        }

        /// <summary>
        /// Returns ObjectId.Null for a null entity, when there is no drawing, or for any type other
        /// than Dimension, Leader or FeatureControlFrame. The entity's own style id goes through
        /// GetDimensionStyleParentId, the counterpart of the GetDimensionStyleChildId call in
        /// SetDimStyleOfEntity, so the result is the style as chosen, not the per-class child.
        /// </summary>
        private ObjectId GetDimStyleIdOfEntity(Entity ent)
        {
            if (null == ent)
            {
                return ObjectId.Null;
            }

            Database mainDb = ZwDocNet.CurDwg();
            if (null == mainDb)
            {
                return ObjectId.Null;
            }

            ObjectId dimstyleId = ObjectId.Null;

            if ((ent is Dimension) || (ent is Leader) ||
            (ent is FeatureControlFrame))
            {
                ObjectId parentDimId = ObjectId.Null;
                if (ent is Dimension)
                {
                    Dimension dim = ent as Dimension;
                    if (null != dim)
                    {
                        parentDimId = dim.DimensionStyle;
                    }
                }
                else if (ent is Leader)
                {
                    Leader ldr = ent as Leader;
                    if (null != ldr)
                    {
                        parentDimId = ldr.DimensionStyle;
                    }
                }
                else if (ent is FeatureControlFrame)
                {
                    FeatureControlFrame afc = ent as FeatureControlFrame;
                    if (null != afc)
                    {
                        parentDimId = afc.DimensionStyle;
                    }
                }

                dimstyleId = mainDb.GetDimensionStyleParentId(parentDimId);
            }

            return dimstyleId;
        }

        /// <summary>
        /// Returns the style shared by every selected entity, or Null when nothing is selected, the
        /// styles differ, or any entity is not a dimension type. For example, styles A, A, A give
        /// A, while A, B, A give Null: the B mismatch clears the result and turns off further
        /// comparison.
        /// </summary>
        public ObjectId GetDimStyleIdOfSelectedObjects()
        {
            ObjectId dsId = ObjectId.Null;

            if (ZwDocNet.CurDwg() == null)
            {
                return dsId;
            }

            if (ZwDocNet.ImpliedSelection == null || ZwDocNet.ImpliedSelection.Count <= 0)
            {
                return dsId;
            }

            ObjectId[] allIds = ZwDocNet.ImpliedSelection.GetObjectIds();

            bool bFirstTime = true;

            foreach (ObjectId eId in allIds)
            {
                ObjectId dimStyleId = ObjectId.Null;
                Entity ent = null;

                try
                {
                    // Opened directly, so a non-entity object is closed here, because the finally
                    // block closes only ent.
                    DBObject dbo = eId.Open(OpenMode.ForRead);
                    if (null == dbo)
                    {
                        continue;
                    }
                    ent = dbo as Entity;
                    if (null == ent)
                    {
                        dbo.Close();
                        continue;
                    }

                    dimStyleId = GetDimStyleIdOfEntity(ent);
                    // One non-dimension object ends the loop. It sets the flag and forces Null,
                    // whatever matches came before.
                    if (dimStyleId == ObjectId.Null)
                    {
                        ObjectIsNotDimSelected = true;
                        dsId = ObjectId.Null;
                        break;
                    }

                    // After the first mismatch, bFirstTime becomes false and later entities are no
                    // longer compared, so the Null result stays. A later non-dimension entity
                    // still breaks the loop and sets the flag.
                    if (true == bFirstTime)
                    {
                        if (dsId == ObjectId.Null)
                        {
                            dsId = dimStyleId;
                        }

                        if (dsId != dimStyleId)
                        {
                            dsId = ObjectId.Null;
                            bFirstTime = false;
                        }
                    }
                }
                catch
                    (Exception)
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

            return dsId;
        }

        /// <summary>
        /// Chooses the style to show: the common style of the selected objects if anything is
        /// selected, otherwise the database's current Dimstyle. Returns an empty DimStyleInfo when
        /// there is no drawing or the id is Null, and null when the record cannot be read.
        /// </summary>
        public DimStyleInfo GetDisplayDimStyle()
        {
            DimStyleInfo dsInfo = new DimStyleInfo();
            if (ZwDocNet.CurDwg() == null)
            {
                return dsInfo;
            }

            ObjectId dsId = ObjectId.Null;
            ObjectIsNotDimSelected = false;
            if (ZwDocNet.IsObjectSelected())
            {
                dsId = GetDimStyleIdOfSelectedObjects();
            }
            else
            {
                dsId = Application.DocumentManager.MdiActiveDocument.Database.Dimstyle;
            }

            if (dsId != ObjectId.Null)
            {
                dsInfo = GetDimStyleInfoFromId(dsId);
            }

            return dsInfo;
        }

        /// <summary>
        /// Moves one dimension, leader or feature control frame to dsTR, which must be non-null;
        /// other entity types are left alone. GetDimensionStyleChildId, given the entity's RX
        /// class, picks the style id to assign, and a Null answer leaves the entity unchanged.
        /// DimstyleData then copies that record's values onto the entity, and only Dimension
        /// entities also get Utilities.UpdateDimension. The entity must already be open for write.
        /// </summary>
        private void SetDimStyleOfEntity(Transaction tr, Entity ent, 
            DimStyleTableRecord dsTR)
        {
            if (null == ent)
            {
                return;
            }

            Database mainDb = ZwDocNet.CurDwg();
            if (null == mainDb)
            {
                return;
            }

            if ((ent is Dimension) || (ent is Leader) ||
                (ent is FeatureControlFrame))
            {
                ObjectId newStyle = ObjectId.Null;
                if (ent is Dimension)
                {
                    Dimension dim = ent as Dimension;
                    if (null != dim)
                    {
                        newStyle = mainDb.GetDimensionStyleChildId(
                            dim.GetRXClass(), dsTR.ObjectId);
                    }
                    if (newStyle != ObjectId.Null)
                    {
                        dim.DimensionStyle = newStyle;
                        DimStyleTableRecord dtr = tr.GetObject(newStyle,
                            OpenMode.ForRead) as DimStyleTableRecord;
                        dim.DimstyleData = dtr;
                        Utilities.UpdateDimension(dim.ObjectId);
                    }
                }
                else if (ent is Leader)
                {
                    Leader ldr = ent as Leader;
                    if (null != ldr)
                    {
                        newStyle = mainDb.GetDimensionStyleChildId(
                            ldr.GetRXClass(), dsTR.ObjectId);
                    }
                    if (newStyle != ObjectId.Null)
                    {
                        ldr.DimensionStyle = newStyle;
                        DimStyleTableRecord dtr = tr.GetObject(newStyle,
                            OpenMode.ForRead) as DimStyleTableRecord;
                        ldr.DimstyleData = dtr;
                    }
                }
                else if (ent is FeatureControlFrame)
                {
                    FeatureControlFrame fcf = ent as FeatureControlFrame;
                    if (null != fcf)
                    {
                        newStyle = mainDb.GetDimensionStyleChildId(
                            fcf.GetRXClass(), dsTR.ObjectId);
                    }
                    if (newStyle != ObjectId.Null)
                    {
                        fcf.DimensionStyle = newStyle;
                        DimStyleTableRecord dtr = tr.GetObject(newStyle,
                            OpenMode.ForRead) as DimStyleTableRecord;
                        fcf.DimstyleData = dtr;
                    }
                }
            }
        }

        /// <summary>
        /// RemoveObjectsOnLockedLayer runs before the selection ids are read. Each id is opened for
        /// write through tr. Exceptions are swallowed here, so SetDimStyle still commits whatever
        /// entities were changed before the failure.
        /// </summary>
        private void SetDimStyleOfSelectedObjects(Transaction tr,
            DimStyleTableRecord dsRec)
        {
            try
            {
                ZwDocNet.RemoveObjectsOnLockedLayer(tr);

                ObjectId[] allIds = ZwDocNet.ImpliedSelection.GetObjectIds();
                foreach (ObjectId id in allIds)
                {
                    Entity ent = tr.GetObject(id, OpenMode.ForWrite) as Entity;

                    if (null == ent)
                    {
                        continue;
                    }

                    SetDimStyleOfEntity(tr, ent, dsRec);
                }
            }
            catch (Exception)
            {
            }
        }

        /// <summary>
        /// ds must be a boxed ObjectId. The cast happens outside any try block, so any other value
        /// throws to the caller.
        /// </summary>
        public void SetDimStyle(object ds)
        {
            if (ZwDocNet.CurDwg() == null)
            {
                return;
            }

            ObjectId dimstyleId = (ObjectId)ds;
            if (dimstyleId == ObjectId.Null || !dimstyleId.IsValid)
            {
                return;
            }

            // Returns early only for a non-null, empty selection; a null selection falls through.
            if (ZwDocNet.ImpliedSelection != null && ZwDocNet.ImpliedSelection.Count <= 0)
            {
                return;
            }

            Document doc = Application.DocumentManager.MdiActiveDocument;
            EvnoTec.ZaldeLix.DatabaseServices.TransactionManager tm = doc.TransactionManager;
            // The lock covers the whole transaction, and both using blocks release it after
            // commit, abort or early return.
            using (doc.LockDocument())
            {
                using (Transaction tr = tm.StartTransaction())
                {
                    try
                    {
                        DimStyleTableRecord dsRec = tr.GetObject(dimstyleId,
                            OpenMode.ForRead) as DimStyleTableRecord;
                        if (null == dsRec)
                        {
                            // Returning here disposes the transaction without Commit, so nothing
                            // is changed.
                            return;
                        }

                        if (ZwDocNet.IsObjectSelected())
                        {
                            SetDimStyleOfSelectedObjects(tr, dsRec);
                        }
                        else
                        {
                            // Both Dimstyle and DimstyleData are assigned, so the current style id
                            // and its copied values change together. The assignment is skipped
                            // when the style is already current.
                            if (doc.Database.Dimstyle != dimstyleId)
                            {
                                doc.Database.Dimstyle = dimstyleId;
                                doc.Database.DimstyleData = dsRec;
                            }
                        }

                        tr.Commit();
                    }
                    catch (Exception)
                    {
                        // An exception that reaches here discards every change in the transaction.
                        // Failures inside SetDimStyleOfSelectedObjects are caught there instead
                        // and never reach this abort.
                        tr.Abort();
                    }
                }
            }
        }
    }
}
