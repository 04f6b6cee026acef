/*
 * Keeps one shared helper in a static field, replaced through setMinMaxHelper; the virtual
 * maximize and minimize hooks do nothing unless a subclass overrides them.
 */
using System;

namespace EvnoTec.Controls.ZwRibbon
{
    public class ZwMinMaxHelper
    {
        public static ZwMinMaxHelper m_minMaxHelper;

        #region Constructor

        public ZwMinMaxHelper()
        {
        }

        #endregion

        #region Event Handlers

        #region Public Methods
        public virtual void MaximizeRibbonExecuted(int nVal)
        {
            //default code 
        }
        public virtual void MinimizeRibbonExecuted(int nVal)
        {
            //default code             
        }

        /// <summary>
        /// Overwrites the shared instance, then forces a garbage collection.
        /// </summary>
        public static void setMinMaxHelper(ZwMinMaxHelper helper)
        {
            m_minMaxHelper = helper;

            GC.Collect();
        }

        #endregion Public Methods


        #endregion Event Handlers
    }
}
