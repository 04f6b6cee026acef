/*
 * Backs a text-style picker. It fills a list of style entries, each holding an id, a name and a
 * preview bitmap handle, from the active drawing's style table. It works out which style to show,
 * taken from the implied selection or from the drawing's current style. It applies a chosen style
 * either to the selected entities that carry text or as the drawing's current style. Bitmap
 * handles in the list belong to this object and are freed by ReleaseInfoList, which
 * GetAllTextStylesFromDb calls before it refills the list. GetDisplayTextStyle searches that list
 * whenever it is non-empty, so the list should be filled first for the returned entry to carry its
 * preview.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using EvnoTec.ZaldeLix.Runtime;
using EvnoTec.ZaldeLix.DatabaseServices;
using ZwRibbonBase;
using EvnoTec.ZaldeLix.ApplicationServices;

namespace GarreBex
{
    /// <summary>
    /// 字体的选择框
    /// </summary>
    public class ZwTextStyleNet
    {
        /// <summary>
        /// 显示的字体
        /// </summary>
        public FontMetaInfo DisplayTextStyle { get; set; }

        /// <summary>
        /// 是否需要改变选择字体
        /// </summary>
        public bool NeedSetValue { get; set; }

        /// <summary>
        /// 是否要求改变的实体无法进行进行字体改变
        /// </summary>
        public bool ObjectWithNoTextSelected { get; set; }

        /// <summary>
        /// Cache built by GetAllTextStylesFromDb; each entry's bmpHandle stays allocated until
        /// ReleaseBitmap or ReleaseInfoList frees it.
        /// </summary>
        private List<FontMetaInfo> m_textstyleList = new List<FontMetaInfo>();

        /// <summary>
        /// 选择集中的实体支持字体的改变时的字体选择集
        /// </summary>
        public List<FontMetaInfo> TextStyleList
        {
            get { return m_textstyleList; }
            set { m_textstyleList = value; }
        }

        /// <summary>
        /// 构造
        /// </summary>
        public ZwTextStyleNet() 
        {
            NeedSetValue = true;
            // Cleared again by GetDisplayTextStyle and set only while the selection is scanned.
            ObjectWithNoTextSelected = false;
        }

        /// <summary>
        /// 释放字体选择集的资源
        /// </summary>
        public void ReleaseInfoList()
        {
            if (m_textstyleList.Count > 0)
            {
                foreach (FontMetaInfo info in m_textstyleList)
                {
                    // Frees every preview before the entries are dropped, so no handle is lost
                    // with its entry.
                    ReleaseBitmap(info);
                }

                m_textstyleList.Clear();
            }
        }

        /// <summary>
        /// 释放字体的图片
        /// </summary>
        /// <param name="info">字体图片信息</param>
        public void ReleaseBitmap(FontMetaInfo info)
        {
            // A null entry or a handle that is already zero returns at once, so releasing the same
            // entry twice is harmless.
            if (info == null || info.bmpHandle == System.IntPtr.Zero)
            {
                return;
            }

            EvnoTec.ZaldeLix.ApplicationServices.Utilities.ReleaseBitmap(info.bmpHandle);
            // Zeroing the handle marks it as freed, so a later call does not free the same handle
            // again.
            info.bmpHandle = System.IntPtr.Zero;
        }
        /// <summary>
        /// 获取当前文档中所有的字体
        /// </summary>
        /// <returns>文档所有字体的集合</returns>
        public List<FontMetaInfo> GetAllTextStylesFromDb()
        {
            // Old previews are freed and the list emptied first, so the result holds only styles
            // of the current drawing; with no drawing the empty list is returned.
            ReleaseInfoList();
            Database db = ZwDocNet.CurDwg();

            if (null == db)
            {
                return m_textstyleList;
            }

            TextStyleTable tsTable = null;
            try
            {
                // The table is opened directly rather than through a transaction, so it must be
                // closed; the finally block does this once the cast has succeeded.
                DBObject obj = db.TextStyleTableId.Open(OpenMode.ForRead);
                if (null == obj)
                {
                    return m_textstyleList;
                }

                tsTable = obj as TextStyleTable;
                if (null == tsTable)
                {
                    // When the cast fails tsTable stays null and the finally block skips it, so
                    // the object is closed here.
                    obj.Close();
                    return m_textstyleList;
                }

                // Records that give a null entry are skipped. If an exception stops the loop, the
                // list keeps the entries added so far and is still returned.
                foreach (ObjectId tsId in tsTable)
                {
                    FontMetaInfo info = GetTextStyleInfoFromId(tsId);
                    if (info != null)
                    {
                        m_textstyleList.Add(info);
                    }
                }
            }
            catch (System.Exception)
            {
            }
            finally
            {
                if (null != tsTable)
                {
                    tsTable.Close();
                }
            }

            return m_textstyleList;
        }
        /// <summary>
        /// 获取字体信息
        /// </summary>
        /// <param name="textstyleRecId">字体记录的id</param>
        /// <returns>字体</returns>
        public FontMetaInfo GetTextStyleInfoFromId(ObjectId textstyleRecId)
        {
            FontMetaInfo fontmateinfo = null;
            // Null or invalid ids give null without any database access.
            if (textstyleRecId.IsNull || !textstyleRecId.IsValid)
            {
                return fontmateinfo;
            }

            TextStyleTableRecord ts = null;
            try
            {
                DBObject obj = textstyleRecId.Open(OpenMode.ForRead);
                if (null == obj)
                {
                    return fontmateinfo;
                }

                ts = obj as TextStyleTableRecord;
                if (null == ts)
                {
                    // The record is closed here because ts is null and the finally block will not
                    // close it.
                    obj.Close();
                    return fontmateinfo;
                }

                // From here on a non-null entry is returned even if a later step throws; that
                // entry may lack a preview.
                fontmateinfo = new FontMetaInfo();

                fontmateinfo.ObjectId = textstyleRecId;
                fontmateinfo.sName = ts.Name;

                // A blank or whitespace-only name returns the entry with its id and name set but
                // with no preview drawn.
                if (ts.Name == null || String.Compare(ts.Name.Trim(), "", true) == 0)
                {
                    return fontmateinfo;
                }

                //得到字体记录的预览图片
                fontmateinfo.bmpHandle = GetBitmapForTextStyle(ts.Name);
            }
            catch (System.Exception)
            {
            }
            finally
            {
                // Closes the record on every exit after the cast, including the blank-name return.
                if (null != ts)
                {
                    ts.Close();
                }
            }

            return fontmateinfo;
        }
        //得到字体记录的预览图片
        private IntPtr GetBitmapForTextStyle(string textstylename)
        {
            // A blank name gives a zero handle, which ReleaseBitmap treats as already freed.
            if (String.IsNullOrEmpty(textstylename.Trim()))
            {
                return System.IntPtr.Zero;
            }

            // Renders the sample "AaBbCc" in the named style; the returned handle has to be freed
            // through ReleaseBitmap.
            return EvnoTec.ZaldeLix.ApplicationServices.Utilities.DrawTextStyleBitmap(textstylename, "AaBbCc");
        }
        /// <summary>
        /// 获取可以设置字体的实体的字体id
        /// </summary>
        /// <param name="ent">实体</param>
        /// <returns>字体id</returns>
        ObjectId GetTextStyleIdOfEntity(Entity ent)
        {
            if (null == ent)
            {
                return ObjectId.Null;
            }

            // Any entity type not listed below keeps ObjectId.Null, which the caller treats as an
            // entity without text.
            ObjectId sId = ObjectId.Null;

            //文字，多行文字，引线，标注，多重引线
            if (ent is DBText || ent is MText || ent is Leader || ent is Dimension || ent is MLeader)
            {
                // Each type supplies its style from a different property: plain and multiline text
                // use TextStyle, leaders and dimensions use their dimension text style, and a
                // multileader uses the style of its MText.
                if (ent is DBText)
                {
                    sId = (ent as DBText).TextStyle;
                }
                else if (ent is MText)
                {
                    sId = (ent as MText).TextStyle;
                }
                else if (ent is Leader)
                {
                    sId = (ent as Leader).Dimtxsty;
                }
                else if (ent is Dimension)
                {
                    sId = (ent as Dimension).Dimtxsty;
                }
                else if (ent is MLeader)
                {
                    MText mtext = (ent as MLeader).MLeaderText;
                    // A multileader with no MText gives ObjectId.Null and so counts as an entity
                    // without text.
                    if (mtext != null)
                    {
                        sId = mtext.TextStyle;
                    }
                }
            }

            return sId;
        }
        /// <summary>
        /// 得到选择集中的可以改变字体的实体的字体
        /// </summary>
        /// <returns>字体的id</returns>
        public ObjectId GetTextStyleIdOfSelectedObjects()
        {
            // A result of ObjectId.Null means there is no drawing, no selection, an entity without
            // text, or mixed styles.
            ObjectId sId = ObjectId.Null;
            if (null == ZwDocNet.CurDwg())
            {
                return sId;
            }

            if (ZwDocNet.ImpliedSelection == null || ZwDocNet.ImpliedSelection.Count <= 0)
            {
                return sId;
            }

            ObjectId[] sIds = ZwDocNet.ImpliedSelection.GetObjectIds();

            // Stays true while every text entity scanned so far shares one style.
            bool ret = true;

            foreach (ObjectId id in sIds)
            {
                ObjectId tempId = ObjectId.Null;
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

                    tempId = GetTextStyleIdOfEntity(ent);
                    // The first entity without a text style ends the scan and forces a Null
                    // result: a selection of text plus a line gives Null and sets
                    // ObjectWithNoTextSelected.
                    if (tempId == ObjectId.Null)
                    {
                        //无字体的实体
                        ObjectWithNoTextSelected = true;
                        sId = ObjectId.Null;
                        break;
                    }

                    // Once styles are found to differ, later entities are still opened, but only
                    // to check whether they carry text.
                    if (ret)
                    {
                        // The first text entity sets the candidate style. With styles A, A, B the
                        // candidate stays A until B, which sets it to Null and ret to false.
                        if (sId == ObjectId.Null)
                        {
                            sId = tempId;
                        }

                        if (sId != tempId)
                        {
                            //有不同字体的实体
                            sId = ObjectId.Null;
                            ret = false;
                        }
                    }
                }
                catch (System.Exception)
                {
                    // An entity that throws is skipped, and the scan goes on with the rest.
                    continue;
                }
                finally
                {
                    // Closes each entity opened for read; an object that was not an entity has
                    // already been closed above.
                    if (null != ent)
                    {
                        ent.Close();
                    }
                }
            }

            return sId;
        }
        /// <summary>
        /// 改变选择集中的支持字体改变的实体的字体
        /// </summary>
        /// <param name="sId">字体的id</param>
        public void SetTextStyleIdOfSelectedObjects(object sId)
        {
            if (null == ZwDocNet.CurDwg())
            {
                return;
            }

            // The argument must be a boxed ObjectId; unboxing anything else throws.
            ObjectId styId = (ObjectId)sId;
            if (styId == ObjectId.Null || !styId.IsValid)
            {
                return;
            }

            if (ZwDocNet.ImpliedSelection.Count <= 0)
            {
                return;
            }

            Document doc = Application.DocumentManager.MdiActiveDocument;
            TransactionManager tm = doc.TransactionManager;

            // The document is locked and every change is made in one transaction, so the edits are
            // committed together or not at all.
            using (doc.LockDocument())
            {
                using (Transaction tr = tm.StartTransaction())
                {
                    try
                    {
                        // The style record is read so that its height, width, oblique angle and
                        // mirror flags can be copied onto plain text.
                        TextStyleTableRecord tsr = tr.GetObject(styId, OpenMode.ForRead) as TextStyleTableRecord;
                        if (null == tsr)
                        {
                            // An id that is not a text style record returns without committing
                            // anything.
                            return;
                        }

                        // Called before the ids are taken from the selection, so the loop below
                        // works on the selection as it stands after this call.
                        ZwDocNet.RemoveObjectsOnLockedLayer(tr);
                        ObjectId[] sIds = ZwDocNet.ImpliedSelection.GetObjectIds();
                        //开始进行字体的更新
                        foreach (ObjectId id in sIds)
                        {
                            // Every selected object is opened for write; objects that are not
                            // entities are skipped.
                            Entity ent = tr.GetObject(id, OpenMode.ForWrite) as Entity;
                            if (null == ent)
                            {
                                continue;
                            }

                            if (ent is DBText)//对文字进行字体的属性的更新
                            {
                                DBText text = ent as DBText;
                                text.TextStyle = styId;
                                // A style height of 0 leaves the entity's own height unchanged; a
                                // style height of 2.5 sets the height to 2.5.
                                if (tsr.TextSize != 0)
                                {
                                    text.Height = tsr.TextSize;
                                }
                                text.WidthFactor = tsr.XScale;
                                text.Oblique = tsr.ObliquingAngle;
                                // Flag bit value 2 turns on mirroring in X and bit value 4 turns
                                // on mirroring in Y: FlagBits 6 sets both, and 0 clears both.
                                text.IsMirroredInX = (tsr.FlagBits & 2) == 0 ? false : true;
                                text.IsMirroredInY = (tsr.FlagBits & 4) == 0 ? false : true;
                            }
                            else if (ent is MText)//对多行文字进行字体的属性的更新
                            {
                                MText text = ent as MText;
                                text.TextStyle = styId;
                                if (tsr.TextSize != 0)
                                {
                                    // Multiline text gets only the style and, when it is non-zero,
                                    // the style height.
                                    text.TextHeight = tsr.TextSize;
                                }
                            }
                            else if (ent is Leader)
                            {
                                (ent as Leader).Dimtxsty = styId;
                            }
                            else if (ent is Dimension)
                            {
                                (ent as Dimension).Dimtxsty = styId;
                            }
                            else if (ent is MLeader)
                            {
                                (ent as MLeader).TextStyleId = styId;
                                // For a multileader both its own style id and the style of its
                                // MText are set.
                                MText mtext = (ent as MLeader).MLeaderText;
                                if (mtext != null)
                                {
                                    mtext.TextStyle = styId;
                                }
                            }
                        }

                        // Committed only after every entity has been updated.
                        tr.Commit();
                    }
                    catch (System.Exception)
                    {
                        // Any exception aborts the transaction, so none of the entity changes are
                        // kept.
                        tr.Abort();
                    }
                }
            }

        }
        /// <summary>
        /// 获取要显示的字体
        /// </summary>
        /// <returns></returns>
        public FontMetaInfo GetDisplayTextStyle()
        {
            // An empty entry is returned when no single style is found, or when the style is not
            // in the cached list.
            FontMetaInfo t_info = new FontMetaInfo();
            ObjectId sId = ObjectId.Null;

            // Reset before each lookup, so the flag reflects only the current selection.
            ObjectWithNoTextSelected = false;

            // With a selection the common style of the selected entities is shown; without one the
            // drawing's current style is shown.
            if (ZwDocNet.IsObjectSelected())
            {
                sId = GetTextStyleIdOfSelectedObjects();
            }
            else
            {
                sId = GetDefaultTextStyleId();
            }

            if (sId != ObjectId.Null)
            {
                // A non-empty cache is searched by id, and its entry is returned together with its
                // preview.
                if (m_textstyleList != null && m_textstyleList.Count > 0)
                {
                    foreach (FontMetaInfo info in m_textstyleList)
                    {
                        if ((ObjectId)info.ObjectId == sId)
                        {
                            t_info = info;
                            break;
                        }
                    }
                }
                else
                {
                    // With no cache a new entry is built. It is not added to the list, so
                    // ReleaseInfoList does not free its preview.
                    t_info = GetTextStyleInfoFromId(sId);
                }
            }

            return t_info;
        }
        /// <summary>
        /// 设置活动文档中的当前文字样式
        /// </summary>
        /// <param name="ts">文字样式（TextStyle）</param>
        public void SetDefaultTextStyleId(object ts)
        {
            if (null == ZwDocNet.CurDwg())
            {
                return;
            }

            // The argument must be a boxed ObjectId; unboxing anything else throws.
            ObjectId sId = (ObjectId)ts;
            if (sId.IsNull || !sId.IsValid)
            {
                return;
            }

            Document doc = Application.DocumentManager.MdiActiveDocument;
            using (doc.LockDocument())
            {
                // The document is locked for the change, and the current style is written only
                // when it differs from the requested one.
                if (doc.Database.Textstyle != sId)
                {
                    doc.Database.Textstyle = sId;
                }
            }
        }
        /// <summary>
        /// 获取活动文档中的当前文字样式
        /// </summary>
        /// <returns>文字样式id</returns>
        public ObjectId GetDefaultTextStyleId()
        {
            if (null == ZwDocNet.CurDwg())
            {
                return ObjectId.Null;
            }

            Document doc = Application.DocumentManager.MdiActiveDocument;
            // Returns ObjectId.Null when there is no drawing; otherwise returns the active
            // document's current text style.
            return doc.Database.Textstyle;
        }
    }
}
