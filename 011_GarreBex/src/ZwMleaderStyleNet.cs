/*
 * Reads and changes multileader styles in the current drawing for a style picker. It lists every
 * style in the drawing's MLeader style dictionary as id-to-name pairs, reports the style name that
 * applies now, and assigns a chosen style by name. When objects are selected, the current style is
 * the one shared by all selected multileaders: IsAllMLeaderStyle first confirms that every
 * selected object is an MLeader, and then their style ids are compared. With nothing selected, it
 * is the database's current multileader style. Reads open objects with Open and close them in
 * finally blocks, while writes go through a transaction that is committed or aborted as a whole.
 */
using System;
using EvnoTec.ZaldeLix.DatabaseServices;
using EvnoTec.ZaldeLix.Geometry;
using EvnoTec.ZaldeLix.ApplicationServices;
using ZwRibbonBase;
using System.Collections;
using System.Collections.Generic;

namespace GarreBex
{
    public class ZwMleaderStyleNet
    {
        public string Name;
        public string ReName;
        public string CurName;
        private CWpfMessageCenter m_MsgCenter = ZwWpfHelp.m_MsgCenter;
        public ZwMleaderStyleNet()
        {
        }
        /// <summary>
        /// Returns a map from each style's ObjectId (held as the key) to its dictionary name. The
        /// map is empty when there is no drawing or the dictionary cannot be opened, and any
        /// exception during the walk is swallowed, so callers may get a partial list.
        /// </summary>
        public Dictionary<object, string> GetAllMleaderStyle()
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
                var obj = db.MLeaderStyleDictionaryId.Open(OpenMode.ForRead);
                if (null == obj)
                {
                    return sListTableStyle;
                }
                dbDic = obj as DBDictionary;
                if (null == dbDic)
                {
                    // The opened object is not a dictionary, so it is closed here; the finally
                    // block only closes dbDic.
                    obj.Close();
                    return sListTableStyle;
                }
                foreach (DBDictionaryEntry item in dbDic)
                {
                    // Each entry is read through its DictionaryEntry form to get the name key and
                    // the ObjectId value.
                    DictionaryEntry elem = (DictionaryEntry)item;
                    ObjectId tableStyleID = (ObjectId)elem.Value;
                    string strName = elem.Key.ToString();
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
        /// Returns true when there is no drawing or no implied selection, so an empty selection
        /// counts as all multileaders; callers that need a real selection check the count
        /// themselves.
        /// </summary>
        public bool IsAllMLeaderStyle()
        {
            bool bAllTableStyle = true;
            Database db = ZwDocNet.CurDwg();
            if (null == db)
            {
                return bAllTableStyle;
            }
            if (null == ZwDocNet.ImpliedSelection || ZwDocNet.ImpliedSelection.Count <= 0)
            {
                return bAllTableStyle;
            }
            // Objects that open as null or throw are skipped and do not turn the result false. The
            // first non-MLeader ends the loop with false, and the finally block still closes every
            // opened object, including on that break.
            foreach (var item in ZwDocNet.m_Selection.GetObjectIds())
            {
                DBObject obj = null;
                try
                {
                    obj = item.Open(OpenMode.ForRead);
                    if (null == obj)
                    {
                        continue;
                    }
                    if (!(obj is MLeader))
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
        /// <summary>
        /// Yields the style id shared by every selected MLeader, or ObjectId.Null when there is no
        /// selection, a non-MLeader is selected, or the styles differ.
        /// </summary>
        public ObjectId GetMLeaderStyleIdofSelobjs()
        {
            ObjectId tempStyleID = ObjectId.Null;
            Database db = ZwDocNet.CurDwg();
            if (null == db)
            {
                return tempStyleID;
            }
            if (null == ZwDocNet.ImpliedSelection || ZwDocNet.ImpliedSelection.Count <= 0)
            {
                return tempStyleID;
            }
            if (!IsAllMLeaderStyle())
            {
                return tempStyleID;
            }
            foreach (var item in ZwDocNet.m_Selection.GetObjectIds())
            {
                MLeader tb = null;
                try
                {
                    var obj = item.Open(OpenMode.ForRead);
                    if (null == obj)
                    {
                        continue;
                    }
                    tb = obj as MLeader;
                    if (null == tb)
                    {
                        // A non-MLeader is closed here because tb stays null, so the finally block
                        // would not close it.
                        obj.Close();
                        continue;
                    }

                    // Example: styles A, A, B give A after the first, A unchanged after the
                    // second, and Null with a break at the third, so a mixed selection reports no
                    // style.
                    if (tempStyleID == ObjectId.Null)
                    {
                        tempStyleID = tb.MLeaderStyle;
                    }
                    else if (tempStyleID != tb.MLeaderStyle)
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
        /// Takes a style list the caller already built, which avoids a second dictionary walk; the
        /// overload below builds the list itself.
        /// </summary>
        public String GetCurMLeaderStyleName(Dictionary<object, string> allStyles)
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
                    tsId = GetMLeaderStyleIdofSelobjs();
                }
                else
                {
                    tsId = db.MLeaderstyle;
                }
                if (tsId != ObjectId.Null)
                {
                    // Keys are compared after a cast to ObjectId; a key of another type throws,
                    // and the catch turns that into a null result. Null is also returned when
                    // there is no common style or no key matches.
                    foreach (var item in allStyles)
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
        /// Same lookup as the overload above, but it rebuilds the full style list through
        /// GetAllMleaderStyle on every call.
        /// </summary>
        public String GetCurMLeaderStyleName()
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
                    tsId = GetMLeaderStyleIdofSelobjs();
                }
                else
                {
                    tsId = db.MLeaderstyle;
                }
                if (tsId != ObjectId.Null)
                {
                    Dictionary<object, string> lstStyle = GetAllMleaderStyle();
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
        /// Applies the named style to every selected object in one transaction. It does nothing for
        /// an empty name, no drawing, an empty selection, or a selection that holds anything other
        /// than MLeaders.
        /// </summary>
        public void SetMLeaderStyleIdofSelectObject(string name)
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
            if (ZwDocNet.m_Selection.Count <= 0 || !IsAllMLeaderStyle())
            {
                return;
            }
            Document doc = Application.DocumentManager.MdiActiveDocument;
            Database avdDb = doc.Database;
            using (Transaction trans = avdDb.TransactionManager.StartTransaction())
            {
                try
                {
                    DBDictionary tsDic = trans.GetObject(avdDb.MLeaderStyleDictionaryId, OpenMode.ForRead) as DBDictionary;
                    // GetAt resolves the name to an id. If that id is null or invalid, nothing is
                    // written, yet the transaction is still committed with no changes.
                    ObjectId newTableId = tsDic.GetAt(name);
                    if (!newTableId.IsNull && newTableId.IsValid)
                    {
                        // This call receives the open transaction and runs before the loop
                        // re-reads m_Selection, so it happens before any object is opened for
                        // write.
                        ZwDocNet.RemoveObjectsOnLockedLayer(trans);
                        foreach (var item in ZwDocNet.m_Selection.GetObjectIds())
                        {
                            // The as-cast gives null for a non-MLeader, and the assignment would
                            // then throw into the catch. That aborts the transaction, so no object
                            // in the selection keeps the new style.
                            MLeader tbl = trans.GetObject(item, OpenMode.ForWrite) as MLeader;
                            tbl.MLeaderStyle = newTableId;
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
        /// Sets the named style on the selected multileaders when there is a selection, otherwise
        /// makes it the drawing's current multileader style; both paths run under a document lock.
        /// </summary>
        public void SetCurMLeaderStyleId(string name)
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
                        if (ZwDocNet.IsObjectSelected())//选择对象设置为当前图形数据库的格式
                        {
                            // This path starts its own transaction while the one opened here is
                            // still open, so the lock taken above also covers its writes.
                            SetMLeaderStyleIdofSelectObject(name);
                        }
                        else
                        {
                            DBDictionary tsDic = trans.GetObject(avdDb.MLeaderStyleDictionaryId, OpenMode.ForRead) as DBDictionary;
                            ObjectId newTableId = tsDic.GetAt(name);
                            if (!newTableId.IsNull && newTableId.IsValid)
                            {
                                // An unknown name, or one that resolves to a null or invalid id,
                                // leaves the current style as it was.
                                avdDb.MLeaderstyle = newTableId;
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
