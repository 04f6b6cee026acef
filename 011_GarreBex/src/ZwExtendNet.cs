/*
 * Supplies the data and actions behind ribbon controls for the user coordinate system, named and
 * preset views, viewport layouts and a circle-side value. Preset lists are built from localized
 * strings and images in ZwWpfHelp.m_ResCenter, keyed by integer flags in static dictionaries.
 * Named UCS and view entries are read from the current drawing's symbol tables with every object
 * opened for read and closed in finally blocks. Changes are never written to the database
 * directly; they are sent as command strings through ZwNetBase.ExecuteCommand.
 * ZwViewNet.GetCurViewInfo searches lists that GetViewofModelSpace and GetViewofPaperSpace fill,
 * so those must run first for named views to be found.
 */
using System;
using System.Collections.Generic;
using System.Windows;
using System.Windows.Media;
using System.Drawing;

using EvnoTec.ZaldeLix.Runtime;
using EvnoTec.ZaldeLix.ApplicationServices;
using app = EvnoTec.ZaldeLix.ApplicationServices.Application;
using dbmgd = EvnoTec.ZaldeLix.DatabaseServices;
using ed = EvnoTec.ZaldeLix.EditorInput;

using ZwRibbonBase;

namespace GarreBex
{
    #region ucs相关
    /// <summary>
    /// Holds the preset UCS entries built at construction and merges them with UCS records from the
    /// drawing; GetCurUCS indexes defaultList by position, so it relies on each entry's position
    /// equalling its flag.
    /// </summary>
    public class ZwUCSNet
    {
        /// <summary>
        /// Static, so every ZwUCSNet instance shares it, and each new instance clears and refills
        /// it through LoadVcList.
        /// </summary>
        public static Dictionary<int, ViewCoord> VcList = new Dictionary<int, ViewCoord>();

        /// <summary>
        /// One entry per VcList entry, in the dictionary's enumeration order.
        /// </summary>
        public List<UCSInfo> defaultList = new List<UCSInfo>();
        public ZwUCSNet()
        {
            GetDefautUCS();
        }

        /// <summary>
        /// Returns every record in the current drawing's UCS table as a name plus the UCS_FROM_DB
        /// flag. It returns an empty list when no drawing is open, when the table cannot be opened,
        /// or when an exception escapes the loop.
        /// </summary>
        public List<UCSInfo> GetUcsofDb()
        {
            List<UCSInfo> lstTemp = new List<UCSInfo>();

            dbmgd.Database db = ZwDocNet.CurDwg();
            if (db == null)
                return lstTemp;

            dbmgd.UcsTable openUsc = null;

            try
            {
                dbmgd.DBObject obj = db.UcsTableId.Open(dbmgd.OpenMode.ForRead);
                if (null == obj)
                    return lstTemp;
                // If the cast fails, openUsc stays null and the finally block would not close the
                // object, so it is closed here.
                openUsc = obj as dbmgd.UcsTable;
                if (null == openUsc)
                {
                    obj.Close();
                    return lstTemp;
                }

                foreach (dbmgd.ObjectId id in openUsc)
                {
                    dbmgd.UcsTableRecord ucsData = null;
                    // The try is per record, so a record that throws is skipped and the loop goes
                    // on with the next one.
                    try
                    {
                        dbmgd.DBObject objData = id.Open(dbmgd.OpenMode.ForRead);
                        if (null == objData)
                            continue;
                        ucsData = objData as dbmgd.UcsTableRecord;
                        if (null == ucsData)
                        {
                            // The object is not a UCS record, so ucsData is null and the finally
                            // below would not close it; close it here.
                            objData.Close();
                            continue;
                        }

                        // Every drawing record gets the same flag whatever its name, which lets
                        // callers tell it apart from the preset entries.
                        int iType = (int)UCSControlFlags.UCS_FROM_DB;
                        UCSInfo info = new UCSInfo();
                        info.szUcsName = ucsData.Name;
                        info.ucsFlag = iType;

                        lstTemp.Add(info);

                    }
                    catch (System.Exception ex)
                    {
                    }
                    finally
                    {
                        // Closing in finally releases the record even when reading it threw.
                        if (null != ucsData)
                            ucsData.Close();
                    }
                }//foreach ...
            }
            catch (System.Exception ex)
            { }
            finally
            {
                // The table stays open through the whole loop and is closed only after it, whether
                // or not an exception occurred.
                if (null != openUsc)
                    openUsc.Close();
            }

            return lstTemp;
        }

        /// <summary>
        /// 获取所有存在ucs视图
        /// </summary>
        public List<UCSInfo> GetAllUCS()
        {
            // Presets come first and drawing UCS records follow.
            List<UCSInfo> lstTemp = new List<UCSInfo>();

            //默认ucs
            foreach (UCSInfo key in defaultList)
            {
                // Keeps flags 0 to 6, the world and six orthographic presets; entries 7, 8 and 9
                // are left out. With the ten default entries this adds seven.
                if (key.ucsFlag > -1 && key.ucsFlag <= 6) //世界...右视图
                    lstTemp.Add(key);
            }

            //dwg中的ucs
            List<UCSInfo> lstDwg = GetUcsofDb();
            lstTemp.AddRange(lstDwg);

            return lstTemp;
        }

        /// <summary>
        /// Rebuilds the shared VcList and copies each entry's localized name and type into
        /// defaultList, clearing it first so repeated calls don't duplicate entries.
        /// </summary>
        public void GetDefautUCS()
        {
            defaultList.Clear();

            LoadVcList();
            foreach (KeyValuePair<int, ViewCoord> key in VcList)
            {
                UCSInfo info = new UCSInfo();
                info.szUcsName = key.Value.sName;
                info.ucsFlag = key.Value.iType;
                defaultList.Add(info);
            }
        }

        /// <summary>
        /// Picks the entry for the active UCS in three steps: an unnamed non-world UCS maps to the
        /// UCS_UNNAMED slot, an empty UCSNAME maps to slot 0, and a name is matched against the
        /// orthographic presets or else returned as a drawing UCS.
        /// </summary>
        public UCSInfo GetCurUCS()
        {
            UCSInfo retUCS = new UCSInfo();

            bool bCustom = true;

            // Must come before the empty-name test below, because an unnamed UCS also has an empty
            // UCSNAME.
            if (UnNamedUCSInfo())
                retUCS = defaultList[(int)UCSControlFlags.UCS_UNNAMED];
            else
            {
                string curUCS = app.GetSystemVariable("UCSNAME").ToString();
                // An empty name that passed the unnamed check means WORLDUCS was on, so slot 0,
                // the world entry, is used.
                if (curUCS == "")
                    retUCS = defaultList[0];
                else
                {

                    foreach (UCSInfo ucsinfo in defaultList)
                    {
                        int iFlag = ucsinfo.ucsFlag;
                        // Flag 0 is skipped because the world case was handled above; only flags 1
                        // to UCS_RIGHT are compared by name.
                        if (iFlag > 0 && iFlag <= (int)UCSControlFlags.UCS_RIGHT)
                        {
                            string iName = ucsinfo.szUcsName;
                            // The ignoreCase argument is true, so "FRONT" matches "Front".
                            if (String.Compare(iName, curUCS, true) == 0)
                            {
                                retUCS = ucsinfo;
                                bCustom = false;
                                break;
                            }
                        }
                    }

                    // No preset matched: retUCS is still the fresh object from the start, so
                    // filling it in leaves no defaultList entry changed. Example: UCSNAME "Plan1"
                    // gives name "Plan1" with UCS_FROM_DB.
                    if (bCustom)  //自定义
                    {
                        retUCS.szUcsName = curUCS;
                        retUCS.ucsFlag = (int)UCSControlFlags.UCS_FROM_DB;
                    }
                }
            }

            return retUCS;
        }

        /// <summary>
        /// Flags 0 to 9 go to the switch, and only the seven preset cases send a command; other
        /// flags in that range do nothing and name is ignored. A flag outside the range restores
        /// the UCS called name. ^C^C cancels any running command first.
        /// </summary>
        public void SetCurUCS(int flag, string name)
        {
            if (flag > -1 && flag <= 9)
            {
                UCSControlFlags cFlag = (UCSControlFlags)flag;
                switch (cFlag)
                {
                    case UCSControlFlags.UCS_WORLD_TOP:
                        ZwNetBase.ExecuteCommand("^C^C_UCS _World");
                        break;
                    case UCSControlFlags.UCS_TOP:
                        ZwNetBase.ExecuteCommand("^C^C_UCS _Top");
                        break;
                    case UCSControlFlags.UCS_DOWN:
                        ZwNetBase.ExecuteCommand("^C^C_UCS _Bottom");
                        break;
                    case UCSControlFlags.UCS_FRONT:
                        ZwNetBase.ExecuteCommand("^C^C_UCS _Front");
                        break;
                    case UCSControlFlags.UCS_BACK:
                        ZwNetBase.ExecuteCommand("^C^C_UCS _Back");
                        break;
                    case UCSControlFlags.UCS_LEFT:
                        ZwNetBase.ExecuteCommand("^C^C_UCS _Left");
                        break;
                    case UCSControlFlags.UCS_RIGHT:
                        ZwNetBase.ExecuteCommand("^C^C_UCS _Right");
                        break;
                    default:
                        break;
                }
            }//if (flag > -1 && ...
            else
            {
                // A null name sends nothing. Example: flag 10 with name "Plan1" sends "^C^C_UCS _N
                // _R Plan1".
                if (name != null)
                {
                    string cmd = "^C^C_UCS _N _R " + name;
                    ZwNetBase.ExecuteCommand(cmd);
                }
            }
        }

        /// <summary>
        /// True when Utilities.NumberofSavedUCS reports at least one saved UCS, otherwise false.
        /// </summary>
        public bool PreviousUcsInfo()
        {
            bool ret;
            if (Utilities.NumberofSavedUCS() > 0)
                ret = true;
            else
                ret = false;

            return ret;
        }

        /// <summary>
        /// True only when UCSNAME is empty and WORLDUCS is off, meaning the active UCS differs from
        /// world but has no saved name.
        /// </summary>
        public bool UnNamedUCSInfo()
        {
            bool ret = false;
            string curUCS = app.GetSystemVariable("UCSNAME").ToString();
            // Convert.ToBoolean turns a nonzero numeric value into true.
            bool ucsWorld = Convert.ToBoolean(app.GetSystemVariable("WORLDUCS"));
            if (curUCS == "" && !ucsWorld)
                ret = true;
            else
                ret = false;

            return ret;
        }

        /// <summary>
        /// The string resource is turned into text with ToString; the image comes back null if the
        /// resource is not an ImageSource.
        /// </summary>
        private ViewCoord GetViewCoord(string name, string sImage, int flag)
        {
            ViewCoord info = new ViewCoord();
            info.iType = flag;
            info.sName = ZwWpfHelp.m_ResCenter.GetResource(name, EnumResourceType.Str).ToString();
            info.iImage = (ZwWpfHelp.m_ResCenter.GetResource(sImage, EnumResourceType.Image) as ImageSource);

            return info;
        }

        /// <summary>
        /// Each key equals the flag stored in its entry, which GetCurUCS and GetAllUCS depend on;
        /// keys 7 and 8 use the same resources.
        /// </summary>
        private void LoadVcList()
        {
            VcList.Clear();

            VcList.Add(0, GetViewCoord("ID_RB1873", "ZWRC_UCSW", 0));
            VcList.Add(1, GetViewCoord("ID_RB1913", "ZWRC_VIETOP", 1));
            VcList.Add(2, GetViewCoord("ID_RB1903", "ZWRC_VIEBOT", 2));
            VcList.Add(3, GetViewCoord("ID_RB1904", "ZWRC_VIEFRO", 3));
            VcList.Add(4, GetViewCoord("ID_RB1902", "ZWRC_VIEBAC", 4));
            VcList.Add(5, GetViewCoord("ID_RB1905", "ZWRC_VIELEF", 5));
            VcList.Add(6, GetViewCoord("ID_RB1908", "ZWRC_VIERIG", 6));
            VcList.Add(7, GetViewCoord("ID_RB1840", "ZWRC_UCS", 7));
            VcList.Add(8, GetViewCoord("ID_RB1840", "ZWRC_UCS", 8));
            VcList.Add(9, GetViewCoord("ID_RB1865", "ZWRC_UCSPRE", 9));
        }

    }//class...
    #endregion

    #region view相关
    /// <summary>
    /// Provides preset and named views for a view picker, works out which entry matches the active
    /// view, and switches views by command.
    /// </summary>
    public class ZwViewNet
    {
        /// <summary>
        /// Static and shared across instances; each new ZwViewNet clears and refills it.
        /// </summary>
        public static Dictionary<int, ViewCoord> ViewList = new Dictionary<int, ViewCoord>();

        /// <summary>
        /// Used only in arithmetic: None is 0 and Init is 1, so None - 1 and Init - 2 both equal
        /// -1.
        /// </summary>
        enum ViewFlags { None, Init, Refresh };
        private ViewFlags flag = ViewFlags.None;

        public List<ZwViewListInfo> ViewListDef = new List<ZwViewListInfo>();
        public List<ZwViewListInfo> ViewListofMS = new List<ZwViewListInfo>();
        public List<ZwViewListInfo> ViewListofPS = new List<ZwViewListInfo>();
        public ZwViewListInfo Viewinfo = new ZwViewListInfo();
        public bool NeedSetCurSel = true;

        public ZwViewNet()
        {
            GetDedualtView();
        }

        private ViewCoord GetViewCoord(string name, string sImage, int flag)
        {
            ViewCoord info = new ViewCoord();
            info.iType = flag;
            info.sName = ZwWpfHelp.m_ResCenter.GetResource(name, EnumResourceType.Str).ToString();
            info.iImage = (ZwWpfHelp.m_ResCenter.GetResource(sImage, EnumResourceType.Image) as ImageSource);

            return info;
        }

        /// <summary>
        /// Keys 0 to 9 are preset views; keys 10 and 11 carry the same flags later given to
        /// model-space and paper-space named views.
        /// </summary>
        private void LoadViewList()
        {
            ViewList.Clear();

            ViewList.Add(0, GetViewCoord("ID_RB1913", "ZWRC_VIETOP", 0));
            ViewList.Add(1, GetViewCoord("ID_RB1903", "ZWRC_VIEBOT", 1));
            ViewList.Add(2, GetViewCoord("ID_RB1905", "ZWRC_VIELEF", 2));
            ViewList.Add(3, GetViewCoord("ID_RB1908", "ZWRC_VIERIG", 3));
            ViewList.Add(4, GetViewCoord("ID_RB1904", "ZWRC_VIEFRO", 4));
            ViewList.Add(5, GetViewCoord("ID_RB1902", "ZWRC_VIEBAC", 5));
            ViewList.Add(6, GetViewCoord("ID_RB1911", "ZWRC_VIESWI", 6));
            ViewList.Add(7, GetViewCoord("ID_RB1909", "ZWRC_VIESEI", 7));
            ViewList.Add(8, GetViewCoord("ID_RB1906", "ZWRC_VIENEI", 8));
            ViewList.Add(9, GetViewCoord("ID_RB1907", "ZWRC_VIENWI", 9));
            ViewList.Add(10, GetViewCoord("ID_RB1907", "ZWRC_UCSVIE", 10));
            ViewList.Add(11, GetViewCoord("ID_RB1907", "ZWRC_LAYNEW", 11));
        }

        /// <summary>
        /// Fills ViewListDef from ViewList and returns the field itself, so callers hold the same
        /// list that later calls clear and refill.
        /// </summary>
        public List<ZwViewListInfo> GetDedualtView()
        {
            ViewListDef.Clear();

            LoadViewList();
            foreach (KeyValuePair<int, ViewCoord> key in ViewList)
            {
                ZwViewListInfo info = new ZwViewListInfo();
                info.ViewName = key.Value.sName;
                info.Flag = key.Value.iType;
                // Init - 2 is -1, so this keeps flags 0 to 9 and drops 10 and 11; ViewListDef then
                // has ten entries whose positions match their flags.
                if (info.Flag > ((int)ViewFlags.Init - 2) && info.Flag < 10)
                    ViewListDef.Add(info);
            }

            return ViewListDef;
        }

        /// <summary>
        /// Reads the drawing's view table and keeps only model-space views, each tagged with flag
        /// 10. The field is cleared first and returned, so it shows the latest read and is what
        /// GetCurViewInfo searches.
        /// </summary>
        public List<ZwViewListInfo> GetViewofModelSpace()
        {
            ViewListofMS.Clear();
            dbmgd.Database db = ZwDocNet.CurDwg();
            if (db == null)
                return ViewListofMS;

            dbmgd.ViewTable openViewTb = null;

            try
            {
                dbmgd.DBObject obj = db.ViewTableId.Open(dbmgd.OpenMode.ForRead);
                if (null == obj)
                    return ViewListofMS;
                openViewTb = obj as dbmgd.ViewTable;
                // The failed cast leaves openViewTb null, so the finally would not close the
                // object; close it here.
                if (null == openViewTb)
                {
                    obj.Close();
                    return ViewListofMS;
                }

                foreach (dbmgd.ObjectId id in openViewTb)
                {
                    dbmgd.ViewTableRecord ptemp = null;
                    try
                    {
                        dbmgd.DBObject objData = id.Open(dbmgd.OpenMode.ForRead);
                        if (null == objData)
                            continue;
                        ptemp = objData as dbmgd.ViewTableRecord;
                        if (null == ptemp)
                        {
                            objData.Close();
                            continue;
                        }

                        ZwViewListInfo info = new ZwViewListInfo();
                        // An info is created for every record, but only model-space views are
                        // added.
                        if (!ptemp.IsPaperspaceView)
                        {
                            info.ViewName = ptemp.Name;
                            info.Flag = 10;
                            ViewListofMS.Add(info);
                        }
                    }
                    catch (System.Exception ex)
                    {
                    }
                    finally
                    {
                        // Runs for records of both spaces, since ptemp is set before the space
                        // test.
                        if (null != ptemp)
                            ptemp.Close();
                    }
                }//foreach ...
            }
            catch (System.Exception ex)
            { }
            finally
            {
                if (null != openViewTb)
                    openViewTb.Close();
            }

            return ViewListofMS;
        }

        /// <summary>
        /// Same steps as GetViewofModelSpace but keeps only paper-space views, tagged with flag 11,
        /// in ViewListofPS.
        /// </summary>
        public List<ZwViewListInfo> GetViewofPaperSpace()
        {
            ViewListofPS.Clear();
            dbmgd.Database db = ZwDocNet.CurDwg();
            if (db == null)
                return ViewListofPS;

            dbmgd.ViewTable openViewTb = null;

            try
            {
                dbmgd.DBObject obj = db.ViewTableId.Open(dbmgd.OpenMode.ForRead);
                if (null == obj)
                    return ViewListofPS;
                openViewTb = obj as dbmgd.ViewTable;
                if (null == openViewTb)
                {
                    obj.Close();
                    return ViewListofPS;
                }

                foreach (dbmgd.ObjectId id in openViewTb)
                {
                    dbmgd.ViewTableRecord ptemp = null;
                    try
                    {
                        dbmgd.DBObject objData = id.Open(dbmgd.OpenMode.ForRead);
                        if (null == objData)
                            continue;
                        ptemp = objData as dbmgd.ViewTableRecord;
                        if (null == ptemp)
                        {
                            objData.Close();
                            continue;
                        }

                        ZwViewListInfo info = new ZwViewListInfo();
                        // Reverse of the model-space filter, so the two lists never share a
                        // record.
                        if (ptemp.IsPaperspaceView)
                        {
                            info.ViewName = ptemp.Name;
                            info.Flag = 11;
                            ViewListofPS.Add(info);
                        }
                    }
                    catch (System.Exception ex)
                    {
                    }
                    finally
                    {
                        if (null != ptemp)
                            ptemp.Close();
                    }
                }//foreach ...
            }
            catch (System.Exception ex)
            { }
            finally
            {
                if (null != openViewTb)
                    openViewTb.Close();
            }

            return ViewListofPS;
        }

        /// <summary>
        /// TILEMODE 1 means the model tab, so any other value counts as paper space; with no
        /// drawing the answer is false. The unboxing cast needs the variable to come back as a
        /// boxed short.
        /// </summary>
        public bool IsPaperSpaceofView()
        {
            if (ZwDocNet.CurDwg() == null)
                return false;

            object tileVal = app.GetSystemVariable("TILEMODE");
            bool bRet = ((short)tileVal) == 1 ? false : true;
            return bRet;
        }

        /// <summary>
        /// None - 1 is -1, so flags 0 to 9 select a preset view through the switch; any other flag
        /// restores the named view. Example: flag 10 with name "Plan" sends "^C^C_-VIEW _Restore
        /// Plan".
        /// </summary>
        public void SetCurView(int flag, string name)
        {
            if (flag > (int)ViewFlags.None - 1 && flag <= 9)
            {
                ViewControlFilters iFlag = (ViewControlFilters)flag;
                switch (iFlag)
                {
                    case ViewControlFilters.VIEW_TOP:
                        ZwNetBase.ExecuteCommand("^C^C_-VIEW _Top");
                        break;
                    case ViewControlFilters.VIEW_DOWN:
                        ZwNetBase.ExecuteCommand("^C^C_-VIEW _Bottom");
                        break;
                    case ViewControlFilters.VIEW_LEFT:
                        ZwNetBase.ExecuteCommand("^C^C_-VIEW _Left");
                        break;
                    case ViewControlFilters.VIEW_RIGHT:
                        ZwNetBase.ExecuteCommand("^C^C_-VIEW _Right");
                        break;
                    case ViewControlFilters.VIEW_FRONT:
                        ZwNetBase.ExecuteCommand("^C^C_-VIEW _Front");
                        break;
                    case ViewControlFilters.VIEW_BACK:
                        ZwNetBase.ExecuteCommand("^C^C_-VIEW _Back");
                        break;
                    case ViewControlFilters.VIEW_SW_ISO:
                        ZwNetBase.ExecuteCommand("^C^C_-VIEW _Swiso");
                        break;
                    case ViewControlFilters.VIEW_SE_ISO:
                        ZwNetBase.ExecuteCommand("^C^C_-VIEW _Seiso");
                        break;
                    case ViewControlFilters.VIEW_NE_ISO:
                        ZwNetBase.ExecuteCommand("^C^C_-VIEW _Neiso");
                        break;
                    case ViewControlFilters.VIEW_NW_ISO:
                        ZwNetBase.ExecuteCommand("^C^C_-VIEW _Nwiso");
                        break;
                    default:
                        break;
                }
            }//if (flag > ((int)ViewFlags.None - 1) && ...
            else
            {
                // name is not checked; a null name joins as an empty string, leaving only
                // "_Restore " at the end.
                string cmd = "^C^C_-VIEW _Restore " + name;
                ZwNetBase.ExecuteCommand(cmd);
            }


        }
        /// <summary>
        /// 获取当前视图类型
        /// </summary>
        public ZwViewListInfo GetCurViewInfo()
        {
            // Returned unchanged when there is no drawing or nothing matches, so callers get an
            // empty info rather than null.
            ZwViewListInfo info = new ZwViewListInfo();

            if (ZwDocNet.CurDwg() == null)
                return info;

            Document doc = app.DocumentManager.MdiActiveDocument;
            dbmgd.Database db = doc.Database;
            ed.Editor editor = doc.Editor;
            dbmgd.ViewTableRecord curview = editor.GetCurrentView();
            // An unnamed view can only be matched by its orthographic direction.
            if (curview.Name == "")   //guess the view type
            {
                int viewType = 0;
                dbmgd.OrthographicView orv = curview.ViewOrthographic;
                viewType = (int)orv;
                // None is 0, so only raw values 1 to 6 are remapped; each becomes a
                // ViewControlFilters value plus one, so that zero can mean no match.
                if (viewType > ((int)ViewFlags.None) && viewType <= 6)
                {
                    dbmgd.OrthographicView ov = orv;
                    switch (ov)
                    {
                        case dbmgd.OrthographicView.TopView:
                            viewType = (int)ViewControlFilters.VIEW_TOP + 1;
                            break;
                        case dbmgd.OrthographicView.BottomView:
                            viewType = (int)ViewControlFilters.VIEW_DOWN + 1;
                            break;
                        case dbmgd.OrthographicView.LeftView:
                            viewType = (int)ViewControlFilters.VIEW_LEFT + 1;
                            break;
                        case dbmgd.OrthographicView.RightView:
                            viewType = (int)ViewControlFilters.VIEW_RIGHT + 1;
                            break;
                        case dbmgd.OrthographicView.FrontView:
                            viewType = (int)ViewControlFilters.VIEW_FRONT + 1;
                            break;
                        case dbmgd.OrthographicView.BackView:
                            viewType = (int)ViewControlFilters.VIEW_BACK + 1;
                            break;
                    }//switch
                }//if (viewType > ((int)ViewFlags.None) && ...

                // Subtracting one gives the ViewListDef position, which equals the flag. Zero
                // leaves info empty.
                if (viewType > 0)
                    info = ViewListDef[viewType - 1];
            }
            else if (curview.IsPaperspaceView)
            {
                // Searches ViewListofPS as last filled by GetViewofPaperSpace; if it was never
                // called the list is empty and no match is found. Names compare ignoring case.
                foreach (ZwViewListInfo iInfo in ViewListofPS)
                {
                    if (String.Compare(curview.Name, iInfo.ViewName, true) == 0)
                    {
                        info = iInfo;
                        break;
                    }
                }//foreach
            }
            else
            {
                // Same search over ViewListofMS, which GetViewofModelSpace must have filled.
                foreach (ZwViewListInfo iInfo in ViewListofMS)
                {
                    if (String.Compare(curview.Name, iInfo.ViewName, true) == 0)
                    {
                        info = iInfo;
                        break;
                    }
                }//foreach
            }

            return info;
        }
    }//class...
    #endregion

    #region 视口

    /// <summary>
    /// Builds the list of viewport layouts offered by the ribbon, each with a localized name, a
    /// command string and an icon.
    /// </summary>
    public class ZwViewportNet
    {
        public ZwViewportNet()
        {

        }

        public List<ViewportListInfo> GetAllVpInfo()
        {
            // Every entry's command begins with the same "^C^C_-VPORTS _SI" sequence that forms
            // the first entry on its own, so every layout is applied from that state.
            return new List<ViewportListInfo>()
            {
                //加载一个视口名称：对应的图片
                LoadViewport("ID_RB2120","^C^C_-VPORTS _SI","ZWRC_VPONE"),
                LoadViewport("ID_RB2121","^C^C_-VPORTS _SI ^C^C_-VPORTS _2 _V","ZWRC_VPDOUBLEV"),
                LoadViewport("ID_RB2122","^C^C_-VPORTS _SI ^C^C_-VPORTS _2 _H","ZWRC_VPDOUBLEH"),
                LoadViewport("ID_RB2123","^C^C_-VPORTS _SI ^C^C_-VPORTS _3 _R","ZWRC_VPTHREER"),
                LoadViewport("ID_RB2124","^C^C_-VPORTS _SI ^C^C_-VPORTS _3 _L","ZWRC_VPTHREEL"),
                LoadViewport("ID_RB2125","^C^C_-VPORTS _SI ^C^C_-VPORTS _3 _A","ZWRC_VPTHREET"),
                LoadViewport("ID_RB2126","^C^C_-VPORTS _SI ^C^C_-VPORTS _3 _B","ZWRC_VPTHREEB"),
                LoadViewport("ID_RB2127","^C^C_-VPORTS _SI ^C^C_-VPORTS _3 _V","ZWRC_VPTHREEV"),
                LoadViewport("ID_RB2128","^C^C_-VPORTS _SI ^C^C_-VPORTS _3 _H","ZWRC_VPTHREEH"),
                LoadViewport("ID_RB2129","^C^C_-VPORTS _SI ^C^C_-VPORTS _4","ZWRC_VPFOUREQ"),
            };
        }

        /// <summary>
        /// 加载一个视口信息---名称和图片
        /// </summary>
        private ViewportListInfo LoadViewport(string sName, string sCmd, string sImage)
        {
            // The icon is requested at 16 by 16; the as cast leaves iImage null when the resource
            // is not an ImageSource.
            ViewportListInfo info = new ViewportListInfo()
            {
                sName = ZwWpfHelp.m_ResCenter.GetResource(sName, EnumResourceType.Str).ToString(),
                sCmd = sCmd,
                iImage = (ZwWpfHelp.m_ResCenter.GetResource(sImage, EnumResourceType.Icon, new System.Drawing.Size(16, 16)) as ImageSource)
            };

            return info;
        }

        /// <summary>
        /// 视口按钮是否可用
        /// </summary>
        public bool EnableofVpBox()
        {
            // With no drawing the viewport box is disabled.
            if (ZwDocNet.CurDwg() == null)
                return false;

            Document doc = app.DocumentManager.MdiActiveDocument;
            dbmgd.Database db = doc.Database;
            // Enabled only while TileMode is true, which is the reverse of what
            // ZwViewNet.IsPaperSpaceofView reports.
            bool bRet = db.TileMode;
            return bRet;
        }
    }//class...

    #endregion

    #region 圆的线性

    /// <summary>
    /// Wraps the circle-side value that the ribbon reads.
    /// </summary>
    public class ZwCirclSideNet
    {
        private bool bUpdate { get; set; }
        public bool bResetValue { get; set; }
        public ZwCirclSideNet()
        {
        }

        /// <summary>
        /// Returns whatever Utilities.CircleSide reports, unchanged and without caching, so every
        /// call asks again.
        /// </summary>
        public int GetCurCircleSide()
        {
            int retVal = Utilities.CircleSide();

            return retVal;
        }
    }//class...

    #endregion

}
