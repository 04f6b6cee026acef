/*
 * Keeps the ribbon panels in step with the active drawing by turning host application, document
 * and database events into bit flags. The panels get matching messages through the shared message
 * center only when the application goes idle. The constructor hooks application-wide events.
 * Activating a document moves the per-document handlers onto it and queues ActiveAllCC so the next
 * idle pass re-initialises every panel. Handlers only set bits in m_updateFlags and
 * m_sysVarUpdate, and ZcadApp_Idle alone sends messages and clears handled bits, so repeated
 * changes between idle ticks collapse into one refresh per flag. Static fields hold the pick-first
 * selection and command state used by the static helpers.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using EvnoTec.ZaldeLix.Runtime;
using EvnoTec.ZaldeLix.ApplicationServices;
using EvnoTec.ZaldeLix.EditorInput;
using EvnoTec.ZaldeLix.DatabaseServices;
using EvnoTec.ZaldeLix.Geometry;
using ZwRibbonBase;

namespace GarreBex
{
    /// <summary>
    /// Instance state follows one document at a time through m_curDoc, while the selection,
    /// command, Lisp and control-enabled fields are static and so shared by every instance and by
    /// the static helper methods.
    /// </summary>
    public class ZwDocNet
    {
        #region Update Flags
        /// <summary>
        /// Each member is a single bit, so any mix of pending refreshes can be OR-ed into
        /// m_updateFlags between idle ticks; the underlying type is uint because ActiveAllCC uses
        /// the top bit 0x80000000, above the positive int range, and bit 0x40000000 has no member.
        /// </summary>
        [Flags]
        enum UpdateFlags : uint
        {
            None = 0,

            /// <summary>
            /// In ZcadApp_Idle every bit from here to LineWeight_LWDisplayChanged is tested on its
            /// own, triggers one message and is then cleared, while ActiveAllCC replaces them all
            /// with a full re-initialisation.
            /// </summary>
            LayerInfo_UpdateContent = 0x0001,
            Color_Update = 0x0002,
            LineWeight_Update = 0x0004,
            LineType_Refresh = 0x0008,
            TextStyle_Refresh = 0x0010,
            DimStyle_Refresh = 0x0020,

            //以下新标志定义
            ObjectInPickfirstModified = 0x0040,//选择集中的对象被修改

            //以下标志自动清除
            TextStyle_Update = 0x0080,
            DimStyle_Update = 0x100,
            LayerInfo_UpdateCurSel = 0x200,
            LineType_Update = 0x400,
            LayerModelSwitch = 0x800,
            Color_ModelSwitch = 0x1000,
            FontSize_Refresh = 0x2000,
            LineWeight_UpdateDefault = 0x4000,
            UpdateSysVarChangedButton = 0x8000,
            VisualStyle_Update = 0x10000,
            ImpliedSelChanged = 0x20000,
            TableStyleInfo_Refresh = 0x40000,
            MLeaderStyleInfo_Refresh = 0x80000,
            UCSInfo_Initialize =  0x100000,// 初始化UCS信息
            UCSInfo_Update = 0x200000,// 更新(激活)UCS信息
            ViewInfo_Initialize = 0x400000,//初始化图形信息
            ViewInfo_Refresh = 0x800000,//刷新图形信息面板
            ViewportInfo_Refresh = 0x1000000,//刷新视口的设置情况
            CircSides_SetCircSides = 0x2000000,//设置CircSides的值和实际显示
            TableStyleInfo_Initialize = 0x4000000,//初始化表格样式信息
            MLeaderStyleInfo_Initialize = 0x8000000,//初始化多重引线样式信息
            LineWeight_LWUnitsChanged = 0x10000000,//线宽单位发生改变
            LineWeight_LWDisplayChanged = 0x20000000,//线宽显示状态发生变化

            /// <summary>
            /// When this bit is set, ZcadApp_Idle sends the complete set of initialisation messages
            /// and resets m_updateFlags to None in one step, discarding any other pending bits
            /// because the full refresh already covers them.
            /// </summary>
            ActiveAllCC = 0x80000000 //当从一个图形窗口切换到另外一个图形窗口时, 全部激活
        }
        #endregion
        #region SysVarUpdate Flags
        /// <summary>
        /// Bits for refreshes that read a system variable or touch reference-edit state at idle
        /// time; unlike UpdateFlags these survive the ActiveAllCC pass and are handled separately
        /// at the end of ZcadApp_Idle.
        /// </summary>
        [Flags]
        enum SysVarUpdateFlags : int
        {
            None = 0,
            FieldDispUpdate = 0x0001,
            UCSIconUpdate = 0x0002,
            AttModeUpdate = 0x0004,           
            AppPlusHide = 0x0008, //检查标准工具栏和左侧面板是否显示
            RibbonTabHide = 0x0010,//检查选项卡是否显示
            XrefEdit = 0x0020,//外部参照编辑的额外功能
            XrefEditOn = 0x0040//在“参照编辑”打开后执行的响应
        }; 
        #endregion
        /// <summary>
        /// Current pick-first selection of the active document, replaced (and the old set disposed)
        /// on every document activation and implied-selection change; read by
        /// RemoveObjectsOnLockedLayer through ImpliedSelection.
        /// </summary>
        public static SelectionSet m_Selection = null;
        /// <summary>
        /// True only when m_Selection is non-null and holds at least one object;
        /// zwDB_ObjectModified uses it to decide whether a modified entity can affect
        /// selection-driven controls.
        /// </summary>
        static bool m_bIsObjectSelected = false;
        /// <summary>
        /// Set when a command starts and cleared when it ends or is cancelled; combined with
        /// m_bInLisp by IsInCommand.
        /// </summary>
        static bool m_bInCommand = false;
        static bool m_bInLisp = false;
        /// <summary>
        /// Tracks whether the custom controls were last reported enabled, so ZcadApp_Idle can tell
        /// the tick on which a running command has just finished.
        /// </summary>
        static bool m_bIsCustomControlEnabled = true;

        /// <summary>
        /// Document whose events are currently hooked; null before the first activation and after
        /// that document is destroyed, which lets the next activation hook a new one.
        /// </summary>
        public Document m_curDoc = null;
        /// <summary>
        /// Field initialiser copies the message-center reference that ZwWpfHelp holds when this
        /// object is constructed.
        /// </summary>
        private CWpfMessageCenter m_MsgCenter = ZwWpfHelp.m_MsgCenter;
        /// <summary>
        /// False until an idle pass has handled ActiveAllCC; while false, ZcadApp_Idle sends none
        /// of the individual refresh messages, so panels are never updated piecemeal before their
        /// full initialisation.
        /// </summary>
        bool m_bHasBeenInitialized = false;
        UpdateFlags m_updateFlags = UpdateFlags.None;
        SysVarUpdateFlags m_sysVarUpdate = SysVarUpdateFlags.None;

        /// <summary>
        /// Read-only access to the static selection; the value can be null or empty, and callers
        /// check both before using it.
        /// </summary>
        public static SelectionSet ImpliedSelection
        {
            get { return m_Selection; }
        }
        #region 初始化&事件注册
        public ZwDocNet()
        {
            regCtxReactor();
        }
        /// <summary>
        /// Hooks the application-level events; the two system-variable bits queued at the end make
        /// the first eligible idle pass read the toolbar and tab visibility variables even if they
        /// never change.
        /// </summary>
        public void regCtxReactor()
        {
            try
            {
                // Delegates built from the same instance method compare equal, which is why
                // unRegCtxReactor can remove these handlers by creating new delegate objects.
                Application.SystemVariableChanged += new SystemVariableChangedEventHandler(ZcadApp_SystemVariableChanged);
                Application.DocumentManager.DocumentActivated += new DocumentCollectionEventHandler(DocumentManager_DocumentActivated);
                Application.DocumentManager.DocumentToBeDestroyed += new DocumentCollectionEventHandler(DocumentManager_DocumentToBeDestroyed);
                
                // The idle handler is where all queued flags are turned into messages, so without
                // it the other handlers would only accumulate bits.
                Application.Idle += new EventHandler(ZcadApp_Idle);

                //为了应用行转为立即更新, 这里强制刷新一次
                m_sysVarUpdate |= SysVarUpdateFlags.AppPlusHide;
                m_sysVarUpdate |= SysVarUpdateFlags.RibbonTabHide;
            }
            catch (System.Exception)
            {
            }
        }
        /// <summary>
        /// Mirror of regCtxReactor; any exception during removal is swallowed, so callers get no
        /// signal that unhooking failed.
        /// </summary>
        public void unRegCtxReactor()
        {
            try
            {
                Application.SystemVariableChanged -= new SystemVariableChangedEventHandler(ZcadApp_SystemVariableChanged);
                Application.DocumentManager.DocumentActivated -= new DocumentCollectionEventHandler(DocumentManager_DocumentActivated);
                Application.DocumentManager.DocumentToBeDestroyed -= new DocumentCollectionEventHandler(DocumentManager_DocumentToBeDestroyed);                
                Application.Idle -= new EventHandler(ZcadApp_Idle); 
            }
            catch (System.Exception)
            {
            }
        }
        /// <summary>
        /// Hooks one document's command, Lisp and pick-first events plus its database's
        /// ObjectModified event; returns false on a null document or when no database can be found,
        /// in which case the document events stay hooked.
        /// </summary>
        public bool regDocReactor(Document curDoc)
        {
            if (null == curDoc) return false;
            curDoc.ImpliedSelectionChanged += new EventHandler(MdiActiveDocument_ImpliedSelectionChanged); 
            curDoc.CommandEnded += new CommandEventHandler(MdiActiveDocument_CommandEnded);
            curDoc.CommandCancelled += new CommandEventHandler(MdiActiveDocument_CommandCancelled);
            curDoc.CommandWillStart += new CommandEventHandler(MdiActiveDocument_CommandWillStart);
            curDoc.LispWillStart += new LispWillStartEventHandler(MdiActiveDocument_LispWillStart);
            curDoc.LispCancelled += new EventHandler(MdiActiveDocument_LispCancelled);
            curDoc.LispEnded +=new EventHandler(MdiActiveDocument_LispEnded);

            // Falls back to the working database when the document has none to offer, so the null
            // check below only fails when neither exists.
            Database database = curDoc.TryGetDatabase();
            if (null == database)
            {
                database = HostApplicationServices.WorkingDatabase;
            }
            if (null == database) return false;
            curDoc.Database.ObjectModified += new ObjectEventHandler(zwDB_ObjectModified);            

            return true;
        }
        /// <summary>
        /// Unhooks the same handlers regDocReactor added; returns true only when every removal,
        /// including the database handler, completed without an exception.
        /// </summary>
        public bool unRegDocReactor(Document curDoc)
        {
            if(null == curDoc) return false;
            bool bRet = false; ;
            try
            {
                curDoc.ImpliedSelectionChanged -= new EventHandler(MdiActiveDocument_ImpliedSelectionChanged);
                curDoc.CommandEnded -= new CommandEventHandler(MdiActiveDocument_CommandEnded);
                curDoc.CommandCancelled -= new CommandEventHandler(MdiActiveDocument_CommandCancelled);
                curDoc.CommandWillStart -= new CommandEventHandler(MdiActiveDocument_CommandWillStart);
                curDoc.LispWillStart -= new LispWillStartEventHandler(MdiActiveDocument_LispWillStart);
                curDoc.LispCancelled -= new EventHandler(MdiActiveDocument_LispCancelled);
                curDoc.LispEnded -= new EventHandler(MdiActiveDocument_LispEnded);


                Database database = curDoc.TryGetDatabase();
                if (null == database)
                {
                    database = HostApplicationServices.WorkingDatabase;
                }
                if (null == database) return false;

                // Removal uses the database found above, which is the working database when the
                // document's own one is unavailable.
                database.ObjectModified -= new ObjectEventHandler(zwDB_ObjectModified);
                bRet = true;

            }
            catch (System.Exception)
            {
            }
            return bRet;
        }
        
        /// <summary>
        /// Drops the hooks when the tracked document closes. A document not in the collection is
        /// ignored; another document is ignored too while more than one is open. Example: with two
        /// drawings open and the untracked one closing, nothing happens; with one drawing open, the
        /// closing document is unhooked and m_curDoc reset even if it was not the tracked one.
        /// </summary>
        void DocumentManager_DocumentToBeDestroyed(object sender, DocumentCollectionEventArgs e)
        {
            if (false == IsDocValid(e.Document))
                return;
            if ((e.Document != m_curDoc) && (Application.DocumentManager.Count > 1))
                return;
            unRegDocReactor(e.Document);
            m_curDoc = null;
            // Cleared so no partial panel updates are sent until the next activation queues
            // ActiveAllCC and an idle pass handles it.
            m_bHasBeenInitialized = false;
        }
        
        /// <summary>
        /// Runs on every application idle tick and is the only place messages derived from the
        /// flags are sent. A command in progress disables the custom controls and stops here. The
        /// first tick after a command re-enables them and also stops, so queued flags wait one more
        /// tick. After that, undo/redo and plot buttons are refreshed every tick, then pending
        /// flags are dispatched in a fixed order.
        /// </summary>
        void ZcadApp_Idle(object sender, EventArgs e)
        {
            // No working database means no open drawing, so there is nothing to refresh.
            if (CurDwg() == null) return;
            if (!IsRunRibbon()) return;
            // While the host reports a command running, the disable message is resent on each idle
            // tick and the flags are left untouched for later.
            if (GetCommandStatus())
            {
                ZwWpfHelp.m_MsgCenter.SendMessage(null,null,MsgType.eUpdateCCState,false,null);
                if (m_bIsCustomControlEnabled)
                {
                    m_bIsCustomControlEnabled = false;
                }
                return;
            }
            // Sent on every idle tick when no command runs, before the early return below, so
            // controls are re-enabled as soon as a command finishes.
            ZwWpfHelp.m_MsgCenter.SendMessage(null, null, MsgType.eUpdateCCState, true, null);
            // The transition from disabled to enabled ends this tick early; undo/redo, plot and
            // flag handling resume on the next idle tick.
            if (!m_bIsCustomControlEnabled)
            {
                m_bIsCustomControlEnabled = true;
                return;
            }   
            // These three calls run on every qualifying idle tick, independent of any queued
            // flags.
            ZwRedoUndoNet.RedoUndo_Idle();
            m_MsgCenter.SendMessage(null, null, MsgType.eUpdateUndoRedoButton, null, null);// 更新Undo/Redo的状态
            m_MsgCenter.SendMessage(null, null, MsgType.eUpdatePlotButton, null, null);// 更新Plot的状态

            // With both flag sets empty there is nothing queued, which is the common case on most
            // idle ticks.
            if (((uint)UpdateFlags.None == (uint)m_updateFlags) && (0 == (int)m_sysVarUpdate))
            {
                return;
            }
            // Set by SetNeedActivateAllCC on document activation. Every panel is re-initialised in
            // one pass and all UpdateFlags bits are dropped. m_sysVarUpdate keeps its bits, so
            // XrefEdit and the visibility checks run on a later tick. Example: activation queues
            // ActiveAllCC plus XrefEdit; this tick sends the eleven init messages, the next tick
            // handles XrefEdit.
            if (0 != ((UpdateFlags)m_updateFlags & UpdateFlags.ActiveAllCC))    // 激活图形的时候会有此标志
            {
                m_MsgCenter.SendMessage(null, null, MsgType.UpdateLayerListContent, null, null);
                m_MsgCenter.SendMessage(null, null, MsgType.UpdateVpLayerListContent, null, null);
                m_MsgCenter.SendMessage(null, null, MsgType.InitTableStyleInfo, null, null);
                m_MsgCenter.SendMessage(null, null, MsgType.InitMLeaderStyleInfo, null,null);
                m_MsgCenter.SendMessage(null, null, MsgType.UpdateBtnVisualState, null, null);
                m_MsgCenter.SendMessage(null, null, MsgType.InitUCSInfo, null, null);
                m_MsgCenter.SendMessage(null, null, MsgType.InitViewInfo, null, null);
                m_MsgCenter.SendMessage(null, null, MsgType.RefreshViewportInfo, null, null);
                m_MsgCenter.SendMessage(null, null, MsgType.SetCircleSlides, null, null);
                m_MsgCenter.SendMessage(null, null, MsgType.SetCurSysVarButtonState, null, null);
                m_MsgCenter.SendMessage(null, null, MsgType.SetChangedSysVarState, null, null);
                m_updateFlags = UpdateFlags.None;
                m_bHasBeenInitialized = true;
                return;
            }
            // 在切换图形窗口导致图形的激活状态发生变化是不会有其他的任何标志发生变化, 确保要更新一些东东
            if (false == m_bHasBeenInitialized)
                return;
            // Bits are handled in the order written here, each sending one message and clearing
            // only its own bit. Example: a CLAYER change sets Color_Update, LineWeight_Update,
            // LayerInfo_UpdateCurSel and LineType_Update (0x606). The next tick sends
            // UpdateColorComboBx, UpdateLWWithCurLW, UpdateLayerListCurSel and UpdataLinetypeList
            // in that order, leaving m_updateFlags at zero.
            if (0 != ((UpdateFlags)m_updateFlags & UpdateFlags.ImpliedSelChanged))
            {
                // A selection change refreshes layer, table-style and multileader-style selections
                // together because all three panels show properties of the picked objects.
                m_MsgCenter.SendMessage(null, null, MsgType.UpdateLayerListSelection, null, null);
                m_MsgCenter.SendMessage(null, null, MsgType.TableStyleRefresh, null, null);
                m_MsgCenter.SendMessage(null, null, MsgType.MLeaderStyleRefresh, null, null);
                m_updateFlags &= ~UpdateFlags.ImpliedSelChanged;
            }
            if (0 != ((UpdateFlags)m_updateFlags & UpdateFlags.LayerInfo_UpdateContent))
            {
                m_MsgCenter.SendMessage(null, null, MsgType.UpdateLayercontent, null, null);
                m_updateFlags &= ~UpdateFlags.LayerInfo_UpdateContent;
            }
            if (0 != ((UpdateFlags)m_updateFlags & UpdateFlags.Color_Update))
            {
                m_MsgCenter.SendMessage(null, null, MsgType.UpdateColorComboBx, null, null);
                m_updateFlags &= ~UpdateFlags.Color_Update;
            }
            if (0 != ((UpdateFlags)m_updateFlags & UpdateFlags.LineWeight_Update))
            {
                m_MsgCenter.SendMessage(null, null, MsgType.UpdateLWWithCurLW, null, null);
                m_updateFlags &= ~UpdateFlags.LineWeight_Update;
            }
            if (0 != ((UpdateFlags)m_updateFlags & UpdateFlags.LineType_Refresh))
            {
                m_MsgCenter.SendMessage(null, null, MsgType.ReflashLinetypeList, null, null);
                m_updateFlags &= ~UpdateFlags.LineType_Refresh;
            }
            if (0 != ((UpdateFlags)m_updateFlags & UpdateFlags.TextStyle_Refresh))
            {
                m_MsgCenter.SendMessage(null, null, MsgType.TextStyleRefresh, null, null);
                m_updateFlags &= ~UpdateFlags.TextStyle_Refresh;
            }
            if (0 != ((UpdateFlags)m_updateFlags & UpdateFlags.DimStyle_Refresh))
            {
                m_MsgCenter.SendMessage(null, null, MsgType.DimStyleListRefresh, null, null);
                m_updateFlags &= ~UpdateFlags.DimStyle_Refresh;
            }
            if (0 != ((UpdateFlags)m_updateFlags & UpdateFlags.ObjectInPickfirstModified))
            {
                m_MsgCenter.SendMessage(null, null, MsgType.ObjectInPickfirstModified, null, null);
                m_updateFlags &= ~UpdateFlags.ObjectInPickfirstModified;
            }
            if (0 != ((UpdateFlags)m_updateFlags & UpdateFlags.TextStyle_Update))
            {
                m_MsgCenter.SendMessage(null, null, MsgType.UpdateTextStyle, null, null);
                m_updateFlags &= ~UpdateFlags.TextStyle_Update;
            }
            if (0 != ((UpdateFlags)m_updateFlags & UpdateFlags.DimStyle_Update))
            {
                m_MsgCenter.SendMessage(null, null, MsgType.UpdateDimStyle, null, null);
                m_updateFlags &= ~UpdateFlags.DimStyle_Update;
            }     
            if (0 != ((UpdateFlags)m_updateFlags & UpdateFlags.VisualStyle_Update))
            {
                ZwWpfHelp.m_MsgCenter.SendMessage(null, null, MsgType.UpdateVisualState, null, null);
                m_updateFlags &= ~UpdateFlags.VisualStyle_Update;
            }            
            if (0 != ((UpdateFlags)m_updateFlags & UpdateFlags.UCSInfo_Initialize))
            {
                ZwWpfHelp.m_MsgCenter.SendMessage(null, null, MsgType.InitUCSInfo, null, null);
                m_updateFlags &= ~UpdateFlags.UCSInfo_Initialize;
            }
            if (0 != ((UpdateFlags)m_updateFlags & UpdateFlags.UCSInfo_Update))
            {
                ZwWpfHelp.m_MsgCenter.SendMessage(null, null, MsgType.UpdateUCSInfoResult, null, null);
                m_updateFlags &= ~UpdateFlags.UCSInfo_Update;
            }
            if (0 != ((UpdateFlags)m_updateFlags & UpdateFlags.ViewInfo_Initialize))
            {
                ZwWpfHelp.m_MsgCenter.SendMessage(null, null, MsgType.InitViewInfo, null, null);
                m_updateFlags &= ~UpdateFlags.ViewInfo_Initialize;
            }
            if (0 != ((UpdateFlags)m_updateFlags & UpdateFlags.ViewInfo_Refresh))
            {
                ZwWpfHelp.m_MsgCenter.SendMessage(null, null, MsgType.RefreshViewInfo, null, null);
                m_updateFlags &= ~UpdateFlags.ViewInfo_Refresh;
            }
            if (0 != ((UpdateFlags)m_updateFlags & UpdateFlags.CircSides_SetCircSides))
            {
                ZwWpfHelp.m_MsgCenter.SendMessage(null, null, MsgType.SetCircleSlides, null, null);
                m_updateFlags &= ~UpdateFlags.CircSides_SetCircSides;
            }
            // Handled later than the content and colour refreshes above, so a current-layer change
            // first updates colour and line weight and then the layer list's current entry.
            if (0 != ((UpdateFlags)m_updateFlags & UpdateFlags.LayerInfo_UpdateCurSel))
            {
                ZwWpfHelp.m_MsgCenter.SendMessage(null, null, MsgType.UpdateLayerListCurSel, null, null);
                m_updateFlags &= ~UpdateFlags.LayerInfo_UpdateCurSel;
            }
            if (0 != ((UpdateFlags)m_updateFlags & UpdateFlags.LineType_Update))
            {
                ZwWpfHelp.m_MsgCenter.SendMessage(null, null, MsgType.UpdataLinetypeList, null, null);
                m_updateFlags &= ~UpdateFlags.LineType_Update;
            }
            // Set on TILEMODE changes; only the viewport layer list is rebuilt here, the
            // current-layer selection having its own bit above.
            if (0 != ((UpdateFlags)m_updateFlags & UpdateFlags.LayerModelSwitch))
            {
                ZwWpfHelp.m_MsgCenter.SendMessage(null, null, MsgType.UpdateVpLayerListContent, null, null);
                m_updateFlags &= ~UpdateFlags.LayerModelSwitch;
            }
            if (0 != ((UpdateFlags)m_updateFlags & UpdateFlags.Color_ModelSwitch))
            {
                ZwWpfHelp.m_MsgCenter.SendMessage(null, null, MsgType.Color_RefreshForModelSwitch, null, null);
                m_updateFlags &= ~UpdateFlags.Color_ModelSwitch;
            }
            if (0 != ((UpdateFlags)m_updateFlags & UpdateFlags.LineWeight_UpdateDefault))
            {
                ZwWpfHelp.m_MsgCenter.SendMessage(null, null, MsgType.UpDateLWDefaultState, null, null);
                m_updateFlags &= ~UpdateFlags.LineWeight_UpdateDefault;
            }
            // TableStyleRefresh can be sent twice in one tick when ImpliedSelChanged was also set,
            // since each bit is handled separately.
            if (0 != ((UpdateFlags)m_updateFlags & UpdateFlags.TableStyleInfo_Refresh))
            {
                ZwWpfHelp.m_MsgCenter.SendMessage(null, null, MsgType.TableStyleRefresh, null, null);
                m_updateFlags &= ~UpdateFlags.TableStyleInfo_Refresh;
            }
            if (0 != ((UpdateFlags)m_updateFlags & UpdateFlags.ViewportInfo_Refresh))
            {
                ZwWpfHelp.m_MsgCenter.SendMessage(null, null, MsgType.RefreshViewportInfo, null, null); // 刷新视口显示情况
                m_updateFlags &= ~UpdateFlags.ViewportInfo_Refresh;
            }
            if (0 != ((UpdateFlags)m_updateFlags & UpdateFlags.TableStyleInfo_Initialize))
            {
                ZwWpfHelp.m_MsgCenter.SendMessage(null, null, MsgType.InitTableStyleInfo, null, null);
                m_updateFlags &= ~UpdateFlags.TableStyleInfo_Initialize;
            }
            if (0 != ((UpdateFlags)m_updateFlags & UpdateFlags.MLeaderStyleInfo_Initialize))
            {
                ZwWpfHelp.m_MsgCenter.SendMessage(null, null, MsgType.InitMLeaderStyleInfo, null, null);
                m_updateFlags &= ~UpdateFlags.MLeaderStyleInfo_Initialize;
            }
            if (0 != ((UpdateFlags)m_updateFlags & UpdateFlags.FontSize_Refresh))
            {
                ZwWpfHelp.m_MsgCenter.SendMessage(null, null, MsgType.UpdateFontSize, null, null);
                m_updateFlags &= ~UpdateFlags.FontSize_Refresh;
            }
            if (0 != ((UpdateFlags)m_updateFlags & UpdateFlags.MLeaderStyleInfo_Refresh))
            {
                ZwWpfHelp.m_MsgCenter.SendMessage(null, null, MsgType.MLeaderStyleRefresh, null, null);
                m_updateFlags &= ~UpdateFlags.MLeaderStyleInfo_Refresh;
            }
            // 当设置线宽单位改变的时候
            if (0 != ((UpdateFlags)m_updateFlags & UpdateFlags.LineWeight_LWUnitsChanged))
            {
                // The unit bit and the display bit are independent, so a tick can send both
                // line-weight messages.
                ZwWpfHelp.m_MsgCenter.SendMessage(null, null, MsgType.UpDateLWUnits, null, null);
                m_updateFlags &= ~UpdateFlags.LineWeight_LWUnitsChanged;
            }
            if (0 != ((UpdateFlags)m_updateFlags & UpdateFlags.LineWeight_LWDisplayChanged))
            {
                ZwWpfHelp.m_MsgCenter.SendMessage(null, null, MsgType.UpdataLWDisplayState, null, null);
                m_updateFlags &= ~UpdateFlags.LineWeight_LWDisplayChanged;
            }
            //更新系统变量的按钮选中状态
            if (0 != (m_sysVarUpdate & SysVarUpdateFlags.FieldDispUpdate))
            {
                // Each system-variable bit reads the variable's current value at idle time and
                // sends it with a button identifier, so several changes before one tick only
                // report the final value.
                object curFlag = Application.GetSystemVariable("FIELDEVAL");
                ZwWpfHelp.m_MsgCenter.SendMessage(null, null, MsgType.SetChangedSysVarState, curFlag, (object)"ID_FieldUpdate");
                m_sysVarUpdate &= ~SysVarUpdateFlags.FieldDispUpdate;
            }
            if (0 != (m_sysVarUpdate & SysVarUpdateFlags.AttModeUpdate))
            {
                object curFlag = Application.GetSystemVariable("ATTMODE");
                ZwWpfHelp.m_MsgCenter.SendMessage(null, null, MsgType.SetChangedSysVarState, curFlag, (object)"ID_Attdisp");
                m_sysVarUpdate &= ~SysVarUpdateFlags.AttModeUpdate;
            }
            if (0 != (m_sysVarUpdate & SysVarUpdateFlags.UCSIconUpdate))
            {
                object curFlag = Application.GetSystemVariable("UCSICON");
                ZwWpfHelp.m_MsgCenter.SendMessage(null, null, MsgType.SetChangedSysVarState, curFlag, (object)"ID_UCSIcon");
                m_sysVarUpdate &= ~SysVarUpdateFlags.UCSIconUpdate;
            }
            if (0 != (m_sysVarUpdate & SysVarUpdateFlags.AppPlusHide))//检查标准工具栏和左侧面板是否显示
            {
                // Read here because regCtxReactor queues this bit once at start-up and the
                // variable handler queues it on every change.
                object curFlag = Application.GetSystemVariable("ZWAPPPLUSHIDE");
                // The boxed value is unboxed as short, so the variable must hold a short; any
                // value other than 1 sends 0.
                if ((short)curFlag == 1)//如果设置为1, 则表示工具栏和左侧面板需要隐藏
                    ZwWpfHelp.m_MsgCenter.SendMessage(null, null, MsgType.SetToolbarAndLeftPanelVisible, 1, null);
                else//如果设置为0, 表示工具栏和左侧面板需要显示
                    ZwWpfHelp.m_MsgCenter.SendMessage(null, null, MsgType.SetToolbarAndLeftPanelVisible, 0, null);
                m_sysVarUpdate &= ~SysVarUpdateFlags.AppPlusHide;
            }
            if (0 != (m_sysVarUpdate & SysVarUpdateFlags.RibbonTabHide))//检查选项卡是否显示
            {
                object curFlag = Application.GetSystemVariable("ZWRIBBONTABHIDE");
                if ((short)curFlag == 1)//如果设置为1, 则表示选项卡需要隐藏
                    ZwWpfHelp.m_MsgCenter.SendMessage(null, null, MsgType.SetAllTheTabItemVisible, 1, null);
                else//如果设置为0, 表示选项卡需要显示
                    ZwWpfHelp.m_MsgCenter.SendMessage(null, null, MsgType.SetAllTheTabItemVisible, 0, null);
                m_sysVarUpdate &= ~SysVarUpdateFlags.RibbonTabHide;
            }
            // Set after most commands that end while a reference-edit selection is stored, and by
            // every document activation. The stored selection is restored as the pick-first set
            // only when the active drawing's file name matches the stored one; either way the bit
            // is cleared.
            if (0 != (m_sysVarUpdate & SysVarUpdateFlags.XrefEdit))
            {
                Document doc = Application.DocumentManager.MdiActiveDocument;
                if (ZwNetBase.m_XrefFilename == doc.Database.Filename)
                {
                    if (null != ZwNetBase.m_XrefSel)
                    {
                        Editor ed = doc.Editor;
                        ed.SetImpliedSelection(ZwNetBase.m_XrefSel);
                        // Once handed to the editor the stored selection is disposed and cleared,
                        // so it can be restored at most once.
                        ZwNetBase.m_XrefSel.Dispose();
                        ZwNetBase.m_XrefSel = null;
                    }
                }
                m_sysVarUpdate &= ~SysVarUpdateFlags.XrefEdit;
            }
            // Set when REFEDIT itself ends; any stored selection is discarded rather than
            // restored, and the panel is asked to show the reference frame.
            if (0 != (m_sysVarUpdate & SysVarUpdateFlags.XrefEditOn))
            {
                if (null != ZwNetBase.m_XrefSel)
                {
                    ZwNetBase.m_XrefSel.Dispose();
                    ZwNetBase.m_XrefSel = null;
                }
                //创建参照对象 在实体上高亮显示参照图元
                ZwWpfHelp.m_MsgCenter.SendMessage(null, null, MsgType.RefFrame, null, null);
                m_sysVarUpdate &= ~SysVarUpdateFlags.XrefEditOn;
            }
        }        
        /// <summary>
        /// Maps each changed system variable to one or more pending flags and returns after the
        /// first match, so each event sets a fixed group of bits. All name comparisons are
        /// case-insensitive, either directly or by upper-casing names that are plain ASCII.
        /// DOCUMENTSTATUS is ignored outright, and unknown names set nothing.
        /// </summary>
        void ZcadApp_SystemVariableChanged(object sender, SystemVariableChangedEventArgs e)
        {
            // Events that report no actual change, or arrive with no drawing open, queue nothing.
            if (!e.Changed) return;
            if (CurDwg() == null) return;
            if (0 == String.Compare(e.Name, "DOCUMENTSTATUS", true))
                return;
            // A new current layer affects the layer list's current entry and the colour, linetype
            // and line-weight combos, all of which can show ByLayer values.
            if (0 == String.Compare(e.Name, "CLAYER", true))
            {
                m_updateFlags |= UpdateFlags.LayerInfo_UpdateCurSel;
                m_updateFlags |= UpdateFlags.Color_Update;
                m_updateFlags |= UpdateFlags.LineType_Update;
                m_updateFlags |= UpdateFlags.LineWeight_Update;
                return;
            }
            // Switching between model and paper space touches layer, colour, visual style, UCS,
            // view and viewport panels at once.
            if (0 == String.Compare(e.Name, "TILEMODE", true))
            {
                m_updateFlags |= UpdateFlags.LayerModelSwitch;
                m_updateFlags |= UpdateFlags.LayerInfo_UpdateCurSel;
                m_updateFlags |= UpdateFlags.Color_ModelSwitch;
                
                m_updateFlags |= UpdateFlags.VisualStyle_Update;
                m_updateFlags |= UpdateFlags.UCSInfo_Update;
                m_updateFlags |= UpdateFlags.ViewInfo_Refresh;
                m_updateFlags |= UpdateFlags.ViewportInfo_Refresh;
                return;
            }
            // A different current viewport can change per-viewport layer state, visual style, UCS,
            // view and circle resolution, so all five bits are queued.
            if (0 == String.Compare(e.Name, "CVPORT", true))
            {
                m_updateFlags |= UpdateFlags.LayerInfo_UpdateContent;
                m_updateFlags |= UpdateFlags.VisualStyle_Update;
                m_updateFlags |= UpdateFlags.UCSInfo_Update;
                m_updateFlags |= UpdateFlags.ViewInfo_Refresh;
                m_updateFlags |= UpdateFlags.CircSides_SetCircSides;
                return;
            }
            if (0 == String.Compare(e.Name, "CECOLOR", true))
            {
                m_updateFlags |= UpdateFlags.Color_Update;
                return;
            }
            if (0 == String.Compare(e.Name, "CELTYPE", true))
            {
                m_updateFlags |= UpdateFlags.LineType_Update;
                return;
            }
            if (0 == String.Compare(e.Name, "TEXTSIZE", true))
            {
                m_updateFlags |= UpdateFlags.FontSize_Refresh;
                return;
            }
            if (0 == String.Compare(e.Name, "TEXTSTYLE", true))
            {
                m_updateFlags |= UpdateFlags.TextStyle_Update;
                return;
            }
            if (0 == String.Compare(e.Name, "DIMSTYLE", true))
            {
                m_updateFlags |= UpdateFlags.DimStyle_Update;
                return;
            }
            if (0 == String.Compare(e.Name, "CELWEIGHT", true))
            {
                m_updateFlags |= UpdateFlags.LineWeight_Update;
                return;
            }
            if (0 == String.Compare(e.Name, "LWDEFAULT", true))
            {
                m_updateFlags |= UpdateFlags.LineWeight_UpdateDefault;
                return;
            }
            // Upper-casing then comparing case-sensitively gives the same result as the
            // ignore-case comparisons above for these ASCII names.
            if (0 == String.Compare(e.Name.ToUpper(), "CTABLESTYLE"))
            {
                m_updateFlags |= UpdateFlags.TableStyleInfo_Refresh;
                return;
            }
            if (0 == String.Compare(e.Name.ToUpper(), "CMLEADERSTYLE"))
            {
                m_updateFlags |= UpdateFlags.MLeaderStyleInfo_Refresh;
                return;
            }
            if (0 == String.Compare(e.Name.ToUpper(), "UCSNAME"))
            {
                m_updateFlags |= UpdateFlags.UCSInfo_Update;
                return;
            }
            // 当设置线宽单位改变
            if (0 == String.Compare(e.Name, "LWUNITS", true))
            {
                m_updateFlags |= UpdateFlags.LineWeight_LWUnitsChanged;
                return;
            }
            // 如果修改了细分数
            if (0 == String.Compare(e.Name.ToUpper(), "FACETRES",true))
            {
                m_updateFlags |= UpdateFlags.CircSides_SetCircSides;
                return;
            }
            // The three bits in this group go to m_sysVarUpdate, so their messages carry the
            // variable's value read at idle time.
            if (0 == String.Compare(e.Name.ToUpper(), "FIELDEVAL"))
            {
                m_sysVarUpdate |= SysVarUpdateFlags.FieldDispUpdate;
                return;
            }
            if (0 == String.Compare(e.Name.ToUpper(), "ATTMODE"))
            {
                m_sysVarUpdate |= SysVarUpdateFlags.AttModeUpdate;
                return;
            }
            if (0 == String.Compare(e.Name.ToUpper(), "UCSICON"))
            {
                m_sysVarUpdate |= SysVarUpdateFlags.UCSIconUpdate;
                return;
            }
            if (0 == String.Compare(e.Name, "LWDISPLAY", true))
            {
                m_updateFlags |= UpdateFlags.LineWeight_LWDisplayChanged;
                return;
            }
            if (0 == String.Compare(e.Name, "ZWAPPPLUSHIDE", true))
            {
                m_sysVarUpdate |= SysVarUpdateFlags.AppPlusHide;
                return;
            }
            // Last test, so it has no return; falling off the end is equivalent.
            if (0 == String.Compare(e.Name, "ZWRIBBONTABHIDE", true))
            {
                m_sysVarUpdate |= SysVarUpdateFlags.RibbonTabHide;
            }
        }
        /// <summary>
        /// A document counts as valid only while it is still in the application's document
        /// collection; null is invalid. Reference equality is used, so a closed document that is no
        /// longer enumerated fails.
        /// </summary>
        bool IsDocValid(Document doc)
        {
            if (null == doc)
                return false;
            foreach (Document mdiDoc in EvnoTec.ZaldeLix.ApplicationServices.Application.DocumentManager)
            {
                if (doc == mdiDoc)
                    return true;
            }
            return false;
        }
        /// <summary>
        /// Moves the per-document hooks to the newly active document and queues a full panel
        /// re-initialisation. Events for a document that is not the MDI active one, or that is
        /// already tracked, are ignored. This keeps at most one document hooked by this instance.
        /// </summary>
        void DocumentManager_DocumentActivated(object sender, DocumentCollectionEventArgs e)
        {
            if (CurDwg() == null) return;
            Document curDoc = e.Document;
            if (null == curDoc)
                return;
            Document activeDoc = Application.DocumentManager.MdiActiveDocument;
            if (null == activeDoc) return;
            if (activeDoc != curDoc)
                return;
            if (curDoc == m_curDoc)
                return;
            // With only one document open, the panels are sent the DocumentToBeDestroyed message
            // before the new document is wired up.
            if (1 == Application.DocumentManager.Count)
            {
                ZwWpfHelp.m_MsgCenter.SendMessage(null, null, MsgType.DocumentToBeDestroyed, null, null);
            }
            // The previous document is unhooked only if it is still in the collection; a destroyed
            // one was already unhooked by DocumentManager_DocumentToBeDestroyed.
            if (IsDocValid(m_curDoc))
                unRegDocReactor(m_curDoc);
            m_curDoc = curDoc;
            regDocReactor(m_curDoc);
            // The old selection set is disposed before being replaced so each activation holds at
            // most one live set.
            if (null != m_Selection)
            {
                m_Selection.Dispose();
                m_Selection = null;
            }
            // Captures whatever pick-first selection the activated document already has, so
            // IsObjectSelected is correct before any selection-change event fires.
            m_Selection = m_curDoc.Editor.SelectImplied().Value;
            if ((null == m_Selection) || (0 >= m_Selection.Count))
            {
                m_bIsObjectSelected = false;
            }
            else
            {
                m_bIsObjectSelected = true;
            }
            // Defers all panel refreshes to the next idle tick that is not blocked by a running
            // command.
            SetNeedActivateAllCC();
        }

        /// <summary>
        /// Both the end and the cancel of a Lisp expression clear the flag, so IsInCommand stops
        /// reporting Lisp activity either way.
        /// </summary>
        void MdiActiveDocument_LispEnded(object sender, EventArgs e)
        {
            m_bInLisp = false;
        }
        void MdiActiveDocument_LispCancelled(object sender, EventArgs e)
        {
            m_bInLisp = false;
        }        
        void MdiActiveDocument_LispWillStart(object sender, LispWillStartEventArgs e)
        {
            m_bInLisp = true;
        }
        /// <summary>
        /// Command state here is tracked from events; ZcadApp_Idle uses the host's own command
        /// status instead.
        /// </summary>
        void MdiActiveDocument_CommandWillStart(object sender, CommandEventArgs e)
        {
            m_bInCommand = true;
        }
        void MdiActiveDocument_CommandCancelled(object sender, CommandEventArgs e)
        {
            m_bInCommand = false;
        }
        /// <summary>
        /// Marks the command finished and queues the refreshes its name implies; every comparison
        /// is case-insensitive and several can match.
        /// </summary>
        void MdiActiveDocument_CommandEnded(object sender, CommandEventArgs e)
        {
            m_bInCommand = false;
            if (0 == String.Compare(e.GlobalCommandName, "SHADEMODE", true))
            {
                m_updateFlags |= UpdateFlags.VisualStyle_Update;
            }
            if (0 == String.Compare(e.GlobalCommandName, "VIEWRES", true))
            {
                m_updateFlags |= UpdateFlags.CircSides_SetCircSides;
            }          
            // Undo and redo can restore UCS, visual-style and circle-resolution settings without
            // firing the matching system-variable events, so those three panels are refreshed
            // explicitly.
            if (0 == String.Compare(e.GlobalCommandName, "U", true) ||
                 0 == String.Compare(e.GlobalCommandName, "REDO", true) ||
                  0 == String.Compare(e.GlobalCommandName, "MREDO", true) ||
                   0 == String.Compare(e.GlobalCommandName, "UNDO", true))
            {
                m_updateFlags |= UpdateFlags.UCSInfo_Update;
                m_updateFlags |= UpdateFlags.VisualStyle_Update;
                m_updateFlags |= UpdateFlags.CircSides_SetCircSides;
            }
            // 修改LineWeight_LWDisplayChanged的标志位
            if (0 == String.Compare(e.GlobalCommandName.ToUpper(), "SETVAR", true))
            {
                // Any SETVAR run queues the line-weight display refresh, whichever variable it
                // changed.
                m_updateFlags |= UpdateFlags.LineWeight_LWDisplayChanged;
            }
            //参照编辑的部分, 因为在命令开始的时候获得不了选择集, 所以安装在命令结束的时候处理
            //但是为了处理方便, 还是要求在命令开始的时候激活, 即将更新的响应放到命令结束处
            //参照编辑开始的时候, 在document 的选择集中设置了选择集相关的数据 
            //将这个标志放在输入窗口刷新的时候处理的目的是为了减少切换工作空间的不必要操作
            if (null != ZwNetBase.m_XrefSel)
            {
                // REFEDIT ending takes the XrefEditOn path and returns, so XrefEdit is not also
                // set for it; any other command ending while a stored selection exists queues
                // XrefEdit.
                if (0 == String.Compare(e.GlobalCommandName.ToUpper(), "REFEDIT", true))
                {
                    m_sysVarUpdate |= SysVarUpdateFlags.XrefEditOn;
                    return;
                }
                m_sysVarUpdate |= SysVarUpdateFlags.XrefEdit;
            }
        }
        void TestNet()
        {
        }
        /// <summary>
        /// Replaces the stored pick-first selection when the active document's selection changes
        /// and queues ImpliedSelChanged; events from a non-active document are ignored.
        /// </summary>
        void MdiActiveDocument_ImpliedSelectionChanged(object sender, EventArgs e)
        {
            if (CurDwg() == null) return;
            Document sendDoc = sender as Document;
            Document actDoc = Application.DocumentManager.MdiActiveDocument;
            if ((null == actDoc) || (sendDoc != actDoc))
                return;
            Editor ed = sendDoc.Editor;
            if (null == ed) return;

            if (null != m_Selection)
            {
                m_Selection.Dispose();
                m_Selection = null;
            }
            // SelectImplied may yield no value; a null or empty set both leave m_bIsObjectSelected
            // false.
            m_Selection = ed.SelectImplied().Value;
            if ((null == m_Selection) || (0 >= m_Selection.Count))
            {
                m_bIsObjectSelected = false;
            }
            else
            {
                m_bIsObjectSelected = true;
            }
            m_updateFlags |= UpdateFlags.ImpliedSelChanged;
        }
        
        void zwDB_ObjectErased(object sender, ObjectErasedEventArgs e)
        {
        }
        void zwDB_ObjectAppended(object sender, ObjectEventArgs e)
        {
        }
        /// <summary>
        /// Translates an object change in the current working database into panel flags by object
        /// kind. Entities matter for viewports and, when anything is selected, for selection-driven
        /// panels. Symbol table records matter for the current layer, text, dimension, UCS and view
        /// tables. The table-style and multileader-style dictionaries matter as whole dictionaries.
        /// </summary>
        void zwDB_ObjectModified(object sender, ObjectEventArgs e)
        {
            Database curDb = CurDwg();
            // Changes in other databases, or objects not flagged as modified, queue nothing.
            if ((null == curDb) || ((sender as Database) != curDb) || (!e.DBObject.IsModified))
                return;
            if (e.DBObject is Entity)
            {
                if (e.DBObject is Viewport)
                {
                    m_updateFlags |= UpdateFlags.LayerInfo_UpdateContent;
                }
                // Based on the static selection flag only, so any modified entity queues these
                // bits whenever a selection exists, not only entities in that selection.
                if (IsObjectSelected())
                {
                    m_updateFlags |= UpdateFlags.ObjectInPickfirstModified;
                    // Text-bearing entities refresh the text-style control; dimensions also
                    // refresh the dimension-style control.
                    if ((e.DBObject is DBText) || (e.DBObject is MText) ||
                        (e.DBObject is Dimension) || (e.DBObject is Table) ||
                        (e.DBObject is MLeader))
                    {
                        m_updateFlags |= UpdateFlags.TextStyle_Update;
                        if (e.DBObject is Dimension)
                        {
                            m_updateFlags |= UpdateFlags.DimStyle_Update;
                        }
                    }
                }
                return;
            }
            else if (e.DBObject is SymbolTableRecord)
            {
                // Block table records fall into this empty branch, so block edits do not trigger
                // the layer, linetype, text or dimension refreshes below.
                if (e.DBObject is BlockTableRecord)
                {
                }
                else if ((e.DBObject is LayerTableRecord) && (curDb.Clayer == e.DBObject.ObjectId))
                {
                    // Only the current layer's record matters here, because the colour, linetype
                    // and line-weight combos show its ByLayer values.
                    m_updateFlags |= UpdateFlags.LayerInfo_UpdateContent |
                        UpdateFlags.Color_Update |
                        UpdateFlags.LineType_Update |
                        UpdateFlags.LineWeight_Update;                    
                }
                else if ((e.DBObject is LinetypeTableRecord) && (curDb.LinetypeTableId == e.DBObject.ObjectId))
                {
                    m_updateFlags |= UpdateFlags.LineType_Refresh;
                }
                else if (e.DBObject is TextStyleTableRecord)
                {
                    m_updateFlags |= UpdateFlags.TextStyle_Refresh;
                }
                else if (e.DBObject is DimStyleTableRecord)
                {
                    m_updateFlags |= UpdateFlags.DimStyle_Refresh;
                }
                // 当修改了UCS信息的时候
                if ((e.DBObject is UcsTableRecord) )
                {
                    // The UCS and view checks are separate if statements, evaluated after the
                    // else-if chain above for every symbol table record.
                    m_updateFlags |= UpdateFlags.UCSInfo_Initialize;
                }
                // 当修改了视图信息的时候
                if ((e.DBObject is ViewTableRecord))
                {
                    m_updateFlags |= UpdateFlags.ViewInfo_Initialize;
                }
                return;
            }
            else if (e.DBObject is DBDictionary)
            {
                // Style dictionaries are matched by id against the database's table-style and
                // multileader-style dictionaries; other dictionaries queue nothing.
                ObjectId dictId = (e.DBObject as DBDictionary).ObjectId;
                if (dictId == curDb.TableStyleDictionaryId)
                {
                    m_updateFlags |= UpdateFlags.TableStyleInfo_Initialize;
                }
                if (dictId == curDb.MLeaderStyleDictionaryId)
                {
                    m_updateFlags |= UpdateFlags.MLeaderStyleInfo_Initialize;
                }
            }
        }
        #endregion
        #region 获得当前的文档/数据库相关的信息
        /// <summary>
        /// Returns false when no drawing is open or reading the active document's tile mode throws.
        /// </summary>
        static public bool GetTileMode()
        {
            bool m_bRet = false;
            if (CurDwg() == null) return m_bRet;
            try
            {
                m_bRet = Application.DocumentManager.MdiActiveDocument.Database.TileMode;
            }
            catch (System.Exception)
            {
            }
            return m_bRet;
        }
        static public bool IsObjectSelected()
        {
            return m_bIsObjectSelected;
        }
        /// <summary>
        /// Reports whether the layer is frozen in the editor's current viewport. It returns false
        /// when there is no drawing, no active document, no current viewport, or when the opened
        /// object is not a Viewport. Any exception also yields false, and the finally block closes
        /// the viewport whenever it was obtained.
        /// </summary>
        static public bool IsVpFrozen(LayerTableRecord rec)
        {
            bool m_Ret = false;
            if (CurDwg() == null) return m_Ret;
            if ((null != Application.DocumentManager)
                && (null != Application.DocumentManager.MdiActiveDocument))
            {
                Viewport vPort = null;
                try
                {
                    Editor ed = Application.DocumentManager.MdiActiveDocument.Editor;
                    if (ed.CurrentViewportObjectId.IsNull)
                        return m_Ret;
                    // Opened for read without a transaction, so the object must be closed
                    // explicitly, which the finally block does for the Viewport case.
                    DBObject vhh = ed.CurrentViewportObjectId.Open(OpenMode.ForRead);
                    if (null == vhh)
                        return m_Ret;
                    vPort = vhh as Viewport;
                    if (null == vPort)
                    {
                        vhh.Close();
                        return m_Ret;
                    }
                    m_Ret = vPort.IsLayerFrozenInViewport(rec.Id);
                }
                catch (System.Exception)
                {
                }
                finally
                {
                    if (null != vPort)
                        vPort.Close();
                }
            }
            return m_Ret;
        }
        /// <summary>
        /// Thin wrapper; the returned object is boxed and must be cast to the variable's actual
        /// type.
        /// </summary>
        static public object GetSysVar(string vname)
        {
            return (Application.GetSystemVariable(vname));
        }
        static public bool IsDocActivated()
        {
            return ((null != Application.DocumentManager) && (null != Application.DocumentManager.MdiActiveDocument));
        }
        #endregion

        #region 设置重新加载的标志位
        /// <summary>
        /// Queues a full re-initialisation for the next eligible idle tick, and also XrefEdit so a
        /// stored reference-edit selection can be restored in the newly active drawing. Clearing
        /// m_bHasBeenInitialized stops piecemeal updates until the ActiveAllCC pass has run.
        /// </summary>
        public void SetNeedActivateAllCC()
        {
            m_bHasBeenInitialized = false;
            m_updateFlags |= UpdateFlags.ActiveAllCC;
            m_sysVarUpdate |= SysVarUpdateFlags.XrefEdit;
        }
        #endregion

        /// <summary>
        /// 立即刷新重画
        /// </summary>
        public void UpdateScreen()
        {
            if (IsDocActivated())
                Application.DocumentManager.MdiActiveDocument.Editor.UpdateScreen();
        }
        #region 一些工程相关的辅助方法
        /// <summary>
        /// Most handlers use a null result here as the test for whether any drawing is open.
        /// </summary>
        static public Database CurDwg()
        {
            Database db = null;
            db = HostApplicationServices.WorkingDatabase;
            return db;
        }
        /// <summary>
        /// True while either a command or a Lisp expression is running according to the
        /// event-driven flags.
        /// </summary>
        static public bool IsInCommand()
        {
            return (m_bInCommand || m_bInLisp);
        }
        public static bool GetCommandStatus()
        {
            return (Utilities.GetCommandStatus());
        }
        public static bool IsRunRibbon()
        {
            return Utilities.IsRibbonApp();
        }
        /// <summary>
        /// Activates the open document whose name matches the given path after trimming both,
        /// ignoring case, taking the first match. Example: " C:\a.dwg" matches an open "c:\A.dwg".
        /// It returns true when a match exists, whether or not it was already active. Returns false
        /// when none matches, or when any exception occurs, including a null path.
        /// </summary>
        public static bool MakeDocumentActived(string fullFileName)
        {
            bool bRet = false;
            Document pMatchedDoc = null;
            try
            {
                foreach (Document curDwg in Application.DocumentManager)
                {
                    if (0 == String.Compare(fullFileName.Trim(),
                        curDwg.Name.Trim(), true))
                    {
                        pMatchedDoc = curDwg;
                        break;
                    }
                }
                if (null != pMatchedDoc)
                {
                    // Assigning only when different avoids re-activating a document that is
                    // already active.
                    if (Application.DocumentManager.MdiActiveDocument != pMatchedDoc)
                    {
                        Application.DocumentManager.MdiActiveDocument = pMatchedDoc;
                    }
                    bRet = true;
                }
            }
            catch (System.Exception)//在Ribbon下被调用会出异常
            {
                bRet = false;
            }
            return bRet;
        }
        /// <summary>
        /// Drops selected objects on locked layers from the pick-first set. Each selected id is
        /// opened for write in the caller's transaction; only those that open as entities are kept.
        /// Locked-layer failures are counted and shown in a warning. Example: five selected, two on
        /// locked layers; the selection becomes the three others, and 2 is formatted into the
        /// message.
        /// </summary>
        public static void RemoveObjectsOnLockedLayer(Transaction tr)
        {
            // Nothing to filter when the static flag says the pick-first set is empty.
            if (!IsObjectSelected())
                return;
            Document curDoc = Application.DocumentManager.MdiActiveDocument;
            if (null == curDoc)
                return;
            if ((null == ImpliedSelection) || (0 >= ImpliedSelection.Count))
                return;
            ObjectId[] ids = ImpliedSelection.GetObjectIds();
            List<ObjectId> idsNew = new List<ObjectId>();
            int countError = 0;
            foreach (ObjectId objId in ids)
            {
                try
                {
                    // Opening for write is what raises the locked-layer error, so the write open
                    // doubles as the test; objects that are not entities give null and are not
                    // kept.
                    Entity ent = tr.GetObject(objId, OpenMode.ForWrite) as Entity;
                    if (null != ent)
                    {
                        idsNew.Add(objId);
                    }
                }
                catch (EvnoTec.ZaldeLix.Runtime.Exception ex)
                {
                    // Only locked-layer errors are counted; an id that fails for any other error
                    // is simply left out of the new list.
                    if (ex.ErrorStatus == ErrorStatus.OnLockedLayer)
                    {
                        countError++;
                    }
                }
            }
            // The selection is replaced only when at least one locked-layer object was found, so
            // with no such objects it stays as it was.
            if (countError > 0)
            {
                Editor ed = curDoc.Editor;
                ed.SetImpliedSelection(idsNew.ToArray());
                String str1 = ZwWpfHelp.m_ResCenter.GetResource("ID_RB3821",
                   EnumResourceType.ResourceString).ToString();
                String str2 = ZwWpfHelp.m_ResCenter.GetResource("ID_RB3826",
                    EnumResourceType.ResourceString).ToString();
                // The second resource string is used as a composite format string with the count
                // as argument 0, appended to the first string; the third becomes the message box
                // caption.
                String str = str1 + String.Format(str2, countError);
                String str3 = ZwWpfHelp.m_ResCenter.GetResource("ID_RB3827",
                   EnumResourceType.ResourceString).ToString();
                System.Windows.Forms.MessageBox.Show(str, str3, System.Windows.Forms.MessageBoxButtons.OK,
                    System.Windows.Forms.MessageBoxIcon.Warning );
            }
        }
        #endregion
    }
}
