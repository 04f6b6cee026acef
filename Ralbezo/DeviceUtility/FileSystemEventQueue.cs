/*
 * Collects device change events as type-and-path pairs in a list guarded by its own lock. A
 * consumer takes the Events snapshot, hands those events on, then calls Clear with the snapshot's
 * length. Any event recorded in between stays queued for the next round.
 */
using System.Collections.Generic;
using RalbezoCore;

namespace Ralbezo.DeviceUtility
{
    /// <summary>Thread-safe queue of the change events a device collects until its next Pulse hands them on.</summary>
    public class FileSystemEventQueue
    {
        private readonly List<FileSystemEventArg> m_events = new List<FileSystemEventArg>();

        /// <summary>A snapshot of the queued events, oldest first.</summary>
        public IEnumerable<FileSystemEventArg> Events
        {
            get
            {
                lock (m_events)
                {
                    // The copy is made inside the lock, so callers enumerate it without holding
                    // the lock and without seeing later additions.
                    return m_events.ToArray();
                }
            }
        }

        public void RecordEventFileCreate(IFile file)
        {
            // Only the relative path is kept, not the file object.
            Record(FileSystemEventType.FileCreate, file.RelativePathWithName);
        }

        public void RecordEventFileModify(IFile file)
        {
            Record(FileSystemEventType.FileModify, file.RelativePathWithName);
        }

        public void RecordEventFileDelete(IFile file)
        {
            Record(FileSystemEventType.FileDelete, file.RelativePathWithName);
        }

        public void RecordEventDirCreate(string path)
        {
            Record(FileSystemEventType.DirCreate, path);
        }

        public void RecordEventDirDelete(string path)
        {
            Record(FileSystemEventType.DirDelete, path);
        }

        /// <summary>Drops the first count events (those handed on).</summary>
        public void Clear(int count)
        {
            lock (m_events)
            {
                // Min clamps the count: Clear(10) on a list of 3 empties it without throwing. A
                // negative count still makes RemoveRange throw.
                m_events.RemoveRange(0, System.Math.Min(count, m_events.Count));
            }
        }

        private void Record(FileSystemEventType type, string path)
        {
            lock (m_events)
            {
                m_events.Add(new FileSystemEventArg(type, path));
            }
        }
    }
}
