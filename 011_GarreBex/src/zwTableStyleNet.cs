/*
 * Lists, reports and assigns table styles in the current drawing for a style picker.
 * GetAllTableStyle walks the drawing's table style dictionary into an id-to-name map. The current
 * name is taken from the style shared by all selected tables, or from the database's current table
 * style when nothing is selected, and is matched against such a map. Assigning a style by name
 * either changes every selected table inside one transaction or sets the drawing's current table
 * style, under a document lock. Reads use Open and Close, closing in finally blocks.
 */
using EvnoTec.ZaldeLix.DatabaseServices;
using ZwRibbonBase;
using System.Collections;
using EvnoTec.ZaldeLix.GraphicsInterface;
using EvnoTec.ZaldeLix.Geometry;
using EvnoTec.ZaldeLix.ApplicationServices;
using System;
using System.Collections.Generic;

namespace GarreBex
{
    public class zwTableStyleNet
    {
        public String Name;
        public String reName;
        public String CurName;
        private CWpfMessageCenter m_MsgCenter = ZwWpfHelp.m_MsgCenter;
        public zwTableStyleNet()
        {
        }
        /// <summary>
        /// Keys are the style ObjectIds stored as objects, and values are their names. No drawing
        /// or an unopenable dictionary gives an empty map, and an exception mid-walk is swallowed,
        /// leaving whatever entries were already added.
        /// </summary>
        public Dictionary<object, string> GetAllTableStyle()
        {
            Dictionary<object, string> sListTableStyle = new Dictionary<object, string>();
            Database db = ZwDocNet.CurDwg();
            if (null == db)
            {
                return sListTableStyle;
            }

            DBDictionary dbDic = null;
            try
            {
                DBObject obj = db.TableStyleDictionaryId.Open(OpenMode.ForRead);
                if (null == obj)
                {
                    return sListTableStyle;
                }
                dbDic = obj as DBDictionary;
                if (null == dbDic)
                {
                    // Not a dictionary, so it is closed here; the finally block closes only dbDic.
                    obj.Close();
                    return sListTableStyle;
                }
                foreach (DBDictionaryEntry item in dbDic)
                {
                    DictionaryEntry elem = (DictionaryEntry)item;
                    String strName = elem.Key.ToString();
                    ObjectId tableStyleID = (ObjectId)elem.Value;
                    sListTableStyle.Add(tableStyleID, strName);
                }
            }
            catch (System.Exception)
            {
            }
            finally
            {
                if (null != dbDic)
                {
                    dbDic.Close();
                }
            }

            return sListTableStyle;
        }
        /// <summary>
        /// Checks m_Selection; with no drawing or an empty or null selection it returns true.
        /// </summary>
        public bool IsAllTableStyle()
        {
            bool bAllTableStyle = true;
            Database db = ZwDocNet.CurDwg();
            if (null == db)
            {
                return bAllTableStyle;
            }
            if ( null == ZwDocNet.m_Selection || ZwDocNet.m_Selection.Count <= 0)
            {
                return bAllTableStyle;
            }

            foreach (var item in ZwDocNet.m_Selection.GetObjectIds())
            {
                DBObject obj = null;
                try
                {
                    // Objects that open as null or throw are passed over without affecting the
                    // result. The first object that is not a Table breaks out with false, and the
                    // finally block still closes it.
                    obj = item.Open(OpenMode.ForRead);
                    if (null == obj)
                    {
                        continue;
                    }
                    if (!(obj is Table))
                    {
                        bAllTableStyle = false;
                        break;
                    }
                }
                catch (System.Exception)
                {
                }
                finally 
                {
                    if (null != obj)
                    {
                        obj.Close();
                    }
                }

            }
      
            return bAllTableStyle;
        }

        public ObjectId GetTableStyleIdofSelectObject()
        {
            ObjectId tempStyleID = ObjectId.Null;
            Database db = ZwDocNet.CurDwg();
            if (null == db)
            {
                return tempStyleID;
            }
            // This method reads ImpliedSelection for its guard and its loop, whereas the
            // IsAllTableStyle check below inspects m_Selection.
            if (null == ZwDocNet.ImpliedSelection
                || ZwDocNet.ImpliedSelection.Count <= 0)
            {
                return tempStyleID;
            }
            if (!IsAllTableStyle())
            {
                return tempStyleID;
            }
            foreach (var item in ZwDocNet.ImpliedSelection.GetObjectIds())
            {
                Table tb = null;
                try
                {
                    DBObject obj = item.Open(OpenMode.ForRead);
                    if (null == obj)
                    {
                        continue;
                    }
                    tb = obj as Table;
                    if (null == tb)
                    {
                        // tb is null here, so the object must be closed directly before moving on.
                        obj.Close();
                        continue;
                    }
                    // The first table fixes the candidate style, and any later table with a
                    // different style resets it to Null and stops the loop. For example, styles S,
                    // S, S give S, while S, T gives Null.
                    if (tempStyleID == ObjectId.Null)
                    {
                        tempStyleID = tb.TableStyle;
                    }
                    else if (tempStyleID != tb.TableStyle)
                    {
                        tempStyleID = ObjectId.Null;
                        break;
                    }
                }
                catch (System.Exception)
                {
                }
                finally
                {
                    if (null != tb)
                    {
                        tb.Close();
                    }
                }
            }
            return tempStyleID;
        }

        /// <summary>
        /// Rebuilds the full style map with GetAllTableStyle on each call; the overload below
        /// reuses a map the caller passes in.
        /// </summary>
        public String GetCurTableStyleName()
        {
            Database db = ZwDocNet.CurDwg();
            if (null == db)
            {
                return null;
            }
            ObjectId tsId = ObjectId.Null;
            string strCurName = null;
            try
            {
                if (ZwDocNet.IsObjectSelected())
                {
                    tsId = GetTableStyleIdofSelectObject();
                }
                else
                {
                    tsId = db.Tablestyle;
                }

                // Null means the selection had no single common table style, so no name is
                // reported.
                if (tsId != ObjectId.Null)
                {
                    Dictionary<object, string> lstStyle = GetAllTableStyle();
                    foreach (var item in lstStyle)
                    {
                        if ((ObjectId)item.Key == tsId)
                        {
                            strCurName = item.Value;
                            break;
                        }
                    }
                }
                else
                {
                    strCurName = null;
                }
            }
            catch (System.Exception)
            {
            }
            return strCurName;
        }

        /// <summary>
        /// 获取当前表格格式名
        /// </summary>
        public String GetCurTableStyleName(Dictionary<object, string> tableStyle)
        {
            // Returns null when there is no drawing, no common style, no matching key in
            // tableStyle, or an exception occurs.
            Database db = ZwDocNet.CurDwg();
            if (null == db)
            {
                return null;
            }
            ObjectId tsId = ObjectId.Null;
            string strCurName = null;
            try
            {
                if (ZwDocNet.IsObjectSelected())
                {
                    tsId = GetTableStyleIdofSelectObject();
                }
                else
                {
                    tsId = db.Tablestyle;
                }

                if (tsId != ObjectId.Null)
                {
                    foreach (var item in tableStyle)
                    {
                        // Casting each key to ObjectId throws for a key of another type, and the
                        // catch turns that into a null result.
                        if ((ObjectId)item.Key == tsId)
                        {
                            strCurName = item.Value;
                            break;
                        }
                    }                      
                }
                else
                {
                    strCurName = null;
                }
            }
            catch (System.Exception)
            {
            }
            return strCurName;
        }
        /// <summary>
        /// 设置所选中表格的格式
        /// </summary>
        /// <param name="name"></param>
        public void SetTableStyleIdofSelectObject(string name)
        {
            // Does nothing for an empty name, no drawing, an empty m_Selection, or a selection
            // containing anything but tables.
            if (string.IsNullOrEmpty(name))
            {
                return;
            }
            Database db = ZwDocNet.CurDwg();
            if (null == db)
            {
                return;
            }
            if (ZwDocNet.m_Selection.Count <= 0 || !IsAllTableStyle())
            {
                return;
            }
            Document doc = Application.DocumentManager.MdiActiveDocument;
            Database avdDb = doc.Database;
            using (Transaction trans = avdDb.TransactionManager.StartTransaction())
            {
                try
                {
                    DBDictionary tsDic = trans.GetObject(avdDb.TableStyleDictionaryId, OpenMode.ForRead) as DBDictionary;
                    // The name is resolved through the table style dictionary. A null or invalid
                    // id skips the writes, and the empty transaction is still committed.
                    ObjectId newTableId = tsDic.GetAt(name);
                    if (!newTableId.IsNull && newTableId.IsValid)
                    {
                        // Called with the open transaction before the loop below re-reads
                        // m_Selection, so it runs before any object is opened for write.
                        ZwDocNet.RemoveObjectsOnLockedLayer(trans);
                        foreach (var item in ZwDocNet.m_Selection.GetObjectIds())
                        {
                            // A non-Table gives null from the as-cast, and the next assignment
                            // would throw into the catch. That aborts the whole transaction, so no
                            // table keeps a partial change.
                            Table tbl = trans.GetObject(item, OpenMode.ForWrite) as Table;
                            tbl.TableStyle = newTableId;
                        }
                    }
                    trans.Commit();
                }
                catch (System.Exception)
                {
                    trans.Abort();
                }
            }
        }
        /// <summary>
        /// Either restyles the selected tables or sets the drawing's current table style, in both
        /// cases while the document is locked.
        /// </summary>
        public void SetCurTableStyleId(string name)
        {
            if (string.IsNullOrEmpty(name))
            {
                return;
            }
            Database db = ZwDocNet.CurDwg();
            if (null == db)
            {
                return;
            }
            Document doc = Application.DocumentManager.MdiActiveDocument;
            Database avdDb = doc.Database;

            using (Transaction trans = avdDb.TransactionManager.StartTransaction())
            {
                try
                {
                    using (DocumentLock loc = doc.LockDocument())
                    {
                        if (ZwDocNet.IsObjectSelected())  //选择对象设置为当前图形数据库的格式
                        {
                            // This call runs its own transaction while the one started above is
                            // still open, so the lock taken here covers it too.
                            SetTableStyleIdofSelectObject(name);
                        }
                        else
                        {
                            DBDictionary tsDic = trans.GetObject(avdDb.TableStyleDictionaryId, OpenMode.ForRead) as DBDictionary;
                            ObjectId newTableId = tsDic.GetAt(name);
                            if (!newTableId.IsNull && newTableId.IsValid)
                            {
                                // The current table style stays unchanged when the name does not
                                // resolve to a valid id.
                                avdDb.Tablestyle = newTableId;
                            }
                        }
                        trans.Commit();
                    }
                }
                catch (System.Exception)
                {
                    trans.Abort();
                }
            }
        }
    }
}
