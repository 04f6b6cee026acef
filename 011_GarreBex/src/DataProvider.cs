/*
 * Keeps trigger sets and WPF elements in private lists. Firing a trigger refreshes every element
 * registered with it. The provider only collects the trigger sets it is given.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using ZwRibbonBase;

namespace GarreBex
{
    public class ZwDataProvider : IDataProvider
    {
        /// <summary>
        /// 增加触发集
        /// </summary>
        /// <param name="pSet"></param>
        public void AddTriggerSet(ITriggerSet pSet)
        {
            // Null sets are dropped silently, so the list holds only non-null entries.
            if (pSet == null)
            {
                return;
            }

            m_lstTriggerSet.Add(pSet);

        }

        private List<ITriggerSet> m_lstTriggerSet = new List<ITriggerSet>();
    }
    public class ZwTriggerSet : ITriggerSet
    {
    }
    public  class ZwDataTriggerSet : ZwTriggerSet, IDataTriggerSet
    {
    }

    public class ZwTrigger : ITrigger, ITriggerEdit
    {
        public virtual void Trigger()
        {
            // Calls RefreshData on each element in insertion order. AddElement does not check for
            // duplicates, so an element added twice is refreshed twice.
            foreach (var ielement in m_lstElement)
            {
                ielement.RefreshData();
            }
        }

        public virtual void AddElement(IWPFElement pElement)
        {
            if (pElement == null)
            {
                return;
            }

            m_lstElement.Add(pElement);
        }

        public virtual void RemoveElement(IWPFElement pElement)
        {
            if (pElement != null)
            {
                // List.Remove takes out only the first matching occurrence, so an element added
                // twice is still registered once afterwards.
                if (m_lstElement.Contains(pElement))
                {
                    m_lstElement.Remove(pElement);
                }
            }
        }

        public virtual void Clear()
        {
            m_lstElement.Clear();
        }
        private List<IWPFElement> m_lstElement = new List<IWPFElement>(); 
    }

    public class ZwDataTrigger:ZwTrigger, IDataTrigger
    {
    }

}
