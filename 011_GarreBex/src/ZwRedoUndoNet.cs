/*
 * Tracks whether undo and redo are available and tells the message center when availability stops
 * matching the enabled state it last recorded. The flags are static, so every instance shares
 * them. Constructing any instance marks the class initialized, and until then the idle check
 * returns at once.
 */
using System.Collections.Generic;

using EvnoTec.ZaldeLix.Geometry;
using EvnoTec.ZaldeLix.DatabaseServices;
using EvnoTec.ZaldeLix.ApplicationServices;
using EvnoTec.ZaldeLix.EditorInput;
using ZwRibbonBase;

namespace GarreBex
{
    public class ZwRedoUndoNet
    {
        /// <summary>
        /// Upper bound on the number of command names requested for either history list.
        /// </summary>
        public const int nMaxItems = 200;
        static bool m_bIsRedoEnabled;
        static bool m_bIsUndoEnabled;
        static bool m_bInitialized = false;
        public ZwRedoUndoNet()
        {
            m_bInitialized = true;
        }
        public void SetUndoEnabled(bool enabled)
        {
            m_bIsUndoEnabled = enabled;
        }
        public void SetRedoEnabled(bool enabled)
        {
            m_bIsRedoEnabled = enabled;
        }
        /// <summary>
        /// Meant to be called repeatedly. The recorded flags change only through SetUndoEnabled and
        /// SetRedoEnabled, so a mismatch message is sent again on each call until a setter records
        /// the new state.
        /// </summary>
        public static void RedoUndo_Idle()
        {
            if (!m_bInitialized)
            {
                return;
            }

            Database db = ZwDocNet.CurDwg();
            if (null == db)
            {
                return;
            }

            bool bIsRedoAvailable = IsRedoAvailable();
            if (m_bIsRedoEnabled != bIsRedoAvailable)
            {
                ZwWpfHelp.m_MsgCenter.SendMessage(null, null, (MsgType)Code.N_COMMAND_ISREDOAVAILABLE, bIsRedoAvailable, null);
            }

            bool bIsUndoAvailable = IsUndoAvailable();
            if (m_bIsUndoEnabled != bIsUndoAvailable)
            {
                ZwWpfHelp.m_MsgCenter.SendMessage(null, null, (MsgType)Code.N_COMMAND_ISUNDOAVAILABLE, bIsUndoAvailable, null);
            }
        }
        public static bool IsUndoAvailable()
        {
            bool isUndoAvailable = Utilities.IsUndoAvailable();
            return isUndoAvailable;
        }
        public static bool IsRedoAvailable()
        {
            // Redo availability is taken from the multi-redo check.
            bool isUndoAvailable = Utilities.IsMultiRedoAvailable();
            return isUndoAvailable;
        }
        public List<string> GetUndoHistory()
        {
            var history = Utilities.GetUndoCommandNames(nMaxItems);
            return history;
        }
        public List<string> GetRedoHistory()
        {
            var history = Utilities.GetRedoCommandNames(nMaxItems);
            return history;
        }
    }
}
