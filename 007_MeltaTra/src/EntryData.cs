using System;
using System.Collections.Generic;
using System.Threading;
using System.Threading.Tasks;
using Spring.Social.Skydrive.Api;

namespace MeltaTra
{
    /// <summary>
    /// One remote node of the device: its Live object, the items found below it (by name)
    /// and the task that scans them, with the canceller of that scan.
    /// </summary>
    public class EntryData
    {
        public Entry m_entry;
        public Task<List<Task>> m_getSubitemTask;
        public Dictionary<string, EntryData> subEntry = new Dictionary<string, EntryData>(StringComparer.OrdinalIgnoreCase);
        public CancellationTokenSource scanCts = new CancellationTokenSource();

        public EntryData(Entry entry)
        {
            m_entry = entry;
        }
    }
}
