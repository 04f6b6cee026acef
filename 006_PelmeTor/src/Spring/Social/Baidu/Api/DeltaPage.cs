/*
 * Mutable holder for one page of results: a cursor string, a collection of JSON entries and two
 * flags. Each is exposed through a get/set property with no checks.
 */
using System.Collections.Generic;
using Spring.Json;

namespace Spring.Social.Baidu.Api
{
	public class DeltaPage
	{
        private string m_cursor;
        /// <summary>
        /// The parameterless constructor assigns nothing, so this stays null until set, and readers
        /// of Entries see null. The cursor is likewise null until set.
        /// </summary>
        private ICollection<JsonValue> m_entries;
        private bool m_bHasMore;
        private bool m_bReset;

		public DeltaPage()
		{
		}

		public string Cursor
		{
			get {
                return m_cursor; 
            }
			set {  
                m_cursor = value;
            }
		}

		public ICollection<JsonValue> Entries
		{
			get {
                return m_entries; 
            }
			set {
                m_entries = value; 
            }
		}

        public bool HasMore
        {
            get
            {
                return m_bHasMore;
            }
            set
            {
                m_bHasMore = value;
            }
        }

        public bool Reset
        {
            get
            {
                return m_bReset;
            }
            set
            {
                m_bReset = value;
            }
        }
	}
}
