/*
 * Mirrors a remote Skydrive folder into a local FileTree and turns the differences into
 * file-system events. Each directory node's DirectoryObject and each SkydriveFile's FileEntryData
 * hold an EntryData: the remote entry, a name-keyed subEntry dictionary, and an m_getSubitemTask
 * that lists its children. Connect logs in, builds the tree, resolves or creates the root folder
 * path, waits for a recursive listing and then runs a first synchronization. Later syncs from
 * Pulse list the remote tree afresh, and CheckDelta compares that listing with the local nodes,
 * queueing events that Pulse hands to FileEventHandler. Every remote call first waits on
 * busyExceptionHandle.
 */
using Spring.Social.Skydrive.Api;
using RalbezoCore;
using RalbezoCore.File;
using System;
using System.Collections.Generic;
using System.ComponentModel.Design;
using System.Diagnostics;
using System.IO;
using System.Threading;
using System.Threading.Tasks;
using Ralbezo.DeviceUtility;

namespace MeltaTra
{
     /// <summary>
     /// Uses three kinds of lock: Monitor on a DirectoryNode while its entry is resolved lazily,
     /// Monitor on a parent EntryData while a name is removed from its subEntry, and lock on a
     /// subEntry dictionary while names are added from a listing.
     /// </summary>
     public class SkydriveDrive : CommonDevice
    {

        #region private attributes

        /// <summary>
        /// Seconds before the next sync when the root folder size has not changed since the last
        /// check.
        /// </summary>
        private static readonly int iSlowTime = 45;
        /// <summary>
        /// Seconds before the next sync when the root size changed. TriggerFileTreeSynchronization
        /// also uses it as the minimum gap between two runs.
        /// </summary>
        private static readonly int iNormTime = 30;
        /// <summary>
        /// Period handed to the timer in InitializeTimer and StopTimer. It has no effect while the
        /// due time is -1.
        /// </summary>
        private TimeSpan m_syncInterval = TimeSpan.FromSeconds(5);
        /// <summary>
        /// Static, so all instances share it. TriggerFileTreeSynchronization sets it to iSlowTime
        /// or iNormTime from the root size comparison.
        /// </summary>
        private static TimeSpan sNextTriger = TimeSpan.FromSeconds(iNormTime);

        /// <summary>
        /// Built by Connect from Path. It stays null until a connection succeeds, and several
        /// methods return early when it is null.
        /// </summary>
        private FileTree _tree;

        /// <summary>
        /// Null until Connect runs. Disconnect sets it back to null, and IsConnected needs it
        /// non-null and authorized.
        /// </summary>
        public SkydriveClient.SkydriveProxy m_proxy;
        private FileSystemEvent m_eventReporter = null;

        private string _appTokenPath = null;
        private string _userTokenPath = null;

        private Timer m_syncTimer;
        private CancellationTokenSource m_canceller;

        /// <summary>
        /// Set by InitDirEntry. CreateFile waits on it so that the root entry exists before it
        /// resolves a new file's entry.
        /// </summary>
        private Task<EntryData> m_createRootEntryTask;
        private static readonly int maxDegreeOfParallelism = 32;
        /// <summary>
        /// Each scan task returns the list of child scan tasks it started. This scheduler caps the
        /// number of listing tasks that run at once at maxDegreeOfParallelism.
        /// </summary>
        private TaskFactory<List<Task>> m_scanTaskFactory = new TaskFactory<List<Task>>(new LimitedConcurrencyLevelTaskScheduler(maxDegreeOfParallelism));

        /// <summary>
        /// WaitResource is called before each remote call. HandleSkydriveApiException resets its
        /// wait time on server-side errors and asks it whether other exceptions mean "busy".
        /// </summary>
        public LiveConnectExceptionHandle busyExceptionHandle = new LiveConnectExceptionHandle();

        /// <summary>
        /// Root folder size from the last check. It is compared in TriggerFileTreeSynchronization
        /// to pick the next interval.
        /// </summary>
        private int m_rootSize;
        /// <summary>
        /// Starts at MinValue, so the first TriggerFileTreeSynchronization always passes the
        /// 30-second gap check.
        /// </summary>
        private DateTime m_LastTrigTime = DateTime.MinValue;

        /// <summary>
        /// TraceException uses iExceptionCount and lastException to count repeats of the same
        /// exception text.
        /// </summary>
        private int iExceptionCount = 0;
        private System.Exception lastException = null;

        #endregion

        #region contractor

        /// <summary>
        /// The cancellation source is created once here. The timer is created disabled and does
        /// nothing until Change gives it a due time.
        /// </summary>
        internal SkydriveDrive(string id, string name, string path, string desc,
            string[] exts, bool bIgnore, bool bTopDirOnly, bool bCanWrite, bool bSyncDelete,
            string appTokenFilePath, string userTokenFilePath) :
            base(id, name, path, desc, exts, bIgnore, bTopDirOnly, bCanWrite, bSyncDelete, appTokenFilePath, userTokenFilePath)
        {
            _appTokenPath = appTokenFilePath;
            _userTokenPath = userTokenFilePath;
            m_canceller = new CancellationTokenSource();
            InitializeTimer();
        }

        #endregion

        #region Overiding members

        protected override RalbezoCore.File.FileTree Tree
        {
            get { return _tree; }
        }

        public override char PathSeparator
        {
            get { return SkydriveClient.SkydriveProxy.PathSeperator; }
        }

        protected override bool SubCanWrite
        {
            get { return true; }
        }

        public override bool CanRead
        {
            get { return true; }
        }

        public override long Capability
        {
            get { return Int64.MaxValue; }
        }

        public override long AvailableSpace
        {
            get { return (Int64.MaxValue - 1); }
        }

        public override bool IsConnected
        {
            get { return m_proxy != null && m_proxy.IsAuthorized; }
        }

        public override bool CanRiseEnvent
        {
            get
            {
                return true;
            }
        }

        public override FileSystemEvent FileEventHandler
        {
            get
            {
                return this.m_eventReporter;
            }
            set
            {
                this.m_eventReporter = value;
            }
        }

        /// <summary>
        /// Returns the same object as m_canceller. Its token is passed to scan tasks and waits
        /// throughout the class.
        /// </summary>
        public CancellationTokenSource canceller
        {
            get { return CancellerObject as CancellationTokenSource; }
        }

        #region entry function

        /// <summary>
        /// Cancelling also runs the token registrations in GetSkydriveTree and ScanAllTreeNode,
        /// which cancel each entry's scanCts. The source is not replaced here afterwards, so tokens
        /// taken from it stay cancelled.
        /// </summary>
        public override void CancelAllFileSystemOperation()
        {
            StopTimer();
            m_canceller.Cancel();
        }

        public override object CancellerObject
        {
            get { return m_canceller; }
        }

        /// <summary>
        /// 30 000 ms. Pulse passes it as the per-directory wait in CheckDelta.
        /// </summary>
        public int TaskWaitMillieSecond { get { return (int)(TimeSpan.FromSeconds(30)).TotalMilliseconds; } }

        /// <summary>
        /// Returns the file's remote entry. It is cached on the SkydriveFile after the first
        /// lookup, which searches the parent directory's listing by name. The result is null when
        /// the parent listing has no such name.
        /// </summary>
        private EntryData GetFileEntry(FileNode sysNode)
        {
            DirectoryNode dirNode = null;

            try
            {
                if (sysNode == null)
                {
                    return null;
                }

                SkydriveFile sdFile = sysNode.FileObject as SkydriveFile;
                if (sdFile == null)
                {
                    return null;
                }

                if (sdFile.FileEntryData != null)
                {
                    return sdFile.FileEntryData;
                }

                EntryData parentEntry = null;
                bool bLocked = false;
                try
                {
                    // dirNode is assigned inside the Enter call, so the finally block releases
                    // only a lock that was actually taken. GetDirEntry then locks the same node
                    // again, which Monitor allows on the same thread.
                    Monitor.Enter((dirNode = sysNode.Parent), ref bLocked);

                    //trice to get new entry
                    parentEntry = GetDirEntry(sysNode.Parent);
                }
                finally
                {
                    if (bLocked) Monitor.Exit(dirNode);
                }

                if (parentEntry == null || parentEntry.m_getSubitemTask == null)
                {
                    throw new NullReferenceException("GetFileEntry:entry or task is null");
                }

                // Waits only for the parent's own listing task. That task fills subEntry with the
                // direct children; grandchildren are scanned by separate tasks.
                parentEntry.m_getSubitemTask.Wait();
                if (parentEntry.subEntry.ContainsKey(sysNode.Name))
                {
                    sdFile.FileEntryData = parentEntry.subEntry[sysNode.Name];
                }

                return sdFile.FileEntryData;
            }
            catch (Exception ex)
            {
                TraceException(ex);
                throw;
            }

        }

        /// <summary>
        /// Returns the directory's remote entry, cached in DirectoryObject after the first call.
        /// The root entry is built from its name path. Any other entry comes from the parent's
        /// listing, and a folder missing from that listing is created remotely, so a lookup can
        /// have a side effect on the server.
        /// </summary>
        private EntryData GetDirEntry(DirectoryNode node)
        {
            DirectoryNode dirNode = null;

            try
            {
                if (node == null)
                {
                    return null;
                }

                if (node.DirectoryObject != null)
                {
                    // The cached entry is returned without taking the lock. The lock only guards
                    // the first resolution.
                    return node.DirectoryObject as EntryData;
                }

                bool bLocked = false;
                try
                {
                    Monitor.Enter((dirNode = node), ref bLocked);

                    //for root, because this is first time get root directory, root infomation will create.
                    if (node.Parent == null)
                    {
                        // The root node's name is a separator-joined folder path under
                        // me/skydrive. For example, "Docs/Work" lists me/skydrive and opens or
                        // creates "Docs", then lists Docs and opens or creates "Work". Empty
                        // pieces from leading or doubled separators are skipped.
                        string[] rootNames = node.Name.Split(PathSeparator);
                        EntryData rootEntry = new EntryData(new Entry("id", "me/skydrive"));

                        foreach (string name in rootNames)
                        {
                            if (!String.IsNullOrEmpty(name))
                                rootEntry = OpenOrCreateEntry(true, rootEntry, name);
                        }

                        // Starts the recursive listing of the whole root subtree. InitDirEntry
                        // later waits for all of it through WaitGetTree.
                        rootEntry.m_getSubitemTask = m_scanTaskFactory.StartNew(
                        () =>
                        {
                            return GetSkydriveTree(rootEntry);
                        }, canceller.Token);

                        node.DirectoryObject = rootEntry;

                        return node.DirectoryObject as EntryData;
                    }

                    //get parent.
                    if (node.Parent.DirectoryObject == null)
                    {
                        // Resolves ancestors upward first. Each call locks its own node, so locks
                        // are taken child before parent.
                        GetDirEntry(node.Parent);
                    }

                    //node directory object == null, and result of parnode can't compre  while.
                    EntryData parentEntry = node.Parent.DirectoryObject as EntryData;
                    if (parentEntry == null || parentEntry.m_entry.id == null || parentEntry.m_getSubitemTask == null)
                    {
                        throw new NullReferenceException("GetDirEntry:entry or task is null");
                    }

                    //wait for complete.
                    parentEntry.m_getSubitemTask.Wait();
                    //have created
                    if (parentEntry.subEntry.ContainsKey(node.Name))
                    {
                        node.DirectoryObject = parentEntry.subEntry[node.Name];
                    }
                    else
                    {
                        // The new folder is not scanned. Instead it gets a task that returns null,
                        // so later code that waits on m_getSubitemTask finds a task.
                        node.DirectoryObject = CreateDirEntry(parentEntry, node.Name);
                        if (node.DirectoryObject != null)
                            (node.DirectoryObject as EntryData).m_getSubitemTask = m_scanTaskFactory.StartNew(
                                () =>
                                {
                                    return null;
                                });
                    }

                }
                finally
                {
                    if (bLocked) Monitor.Exit(dirNode);
                }

                return node.DirectoryObject as EntryData;
            }
            catch (Exception ex)
            {
                TraceException(ex);
                throw;
            }
        }

        /// <summary>
        /// Stops the timer, then resolves the root entry on a background task. The returned
        /// continuation completes only after the full recursive scan has finished. If the first
        /// task fails, reading ancent.Result rethrows its error as an AggregateException.
        /// </summary>
        private Task<EntryData> InitDirEntry()
        {
            StopTimer();
            DirectoryNode dirSDRootNode = _tree.FindDirectory(null);
            m_createRootEntryTask = Task<EntryData>.Factory.StartNew(() =>
                {
                    //entry include task
                    return GetDirEntry(dirSDRootNode);
                }, canceller.Token);

            Task<EntryData> contTask = m_createRootEntryTask.ContinueWith(
                (ancent) =>
                {
                    if (ancent.Result == null)
                    {
                        throw new ArgumentNullException("skydrive root entry shouldn't be null");
                    }

                    if (ancent.Result.m_getSubitemTask == null)
                    {
                        throw new ArgumentNullException("skydrive root entry'task shouldn't be null");
                    }

                    WaitGetTree(ancent.Result.m_getSubitemTask);
                    return ancent.Result;
                }
            , canceller.Token);
            return contTask;
        }

        /// <summary>
        /// Lists the parent's remote children and adds names that are not yet known to
        /// parEntry.subEntry; entries already cached are kept. It then returns compName's entry,
        /// creates it as a folder when ifCreate is true, or returns null.
        /// </summary>
        public EntryData OpenOrCreateEntry(bool ifCreate, EntryData parEntry, string compName)
        {
            try
            {
                busyExceptionHandle.WaitResource();
                // Blocks on the async call. A failure surfaces as an AggregateException and goes
                // through TraceException before being rethrown.
                Entry parentEntry = m_proxy.ApiClient.GetFilesAsync(parEntry.m_entry.id).Result;

                foreach (var item in parentEntry.data)
                {
                    lock (parEntry.subEntry)
                    {
                        if (!parEntry.subEntry.ContainsKey(item.Key))
                        {
                            parEntry.subEntry.Add(item.Key, new EntryData(item.Value));
                        }
                    }
                }

                if (parEntry.subEntry.ContainsKey(compName))
                {
                    return parEntry.subEntry[compName];
                }
                else if (ifCreate)
                {
                    return CreateDirEntry(parEntry, compName);
                }

                return null;

            }
            catch (Exception ex)
            {
                TraceException(ex);
                throw;
            }

        }

        /// <summary>
        /// Creates a remote folder and registers it under name in the parent's subEntry.
        /// Dictionary.Add throws if the name is already there, so callers reach this only after a
        /// lookup has missed.
        /// </summary>
        public EntryData CreateDirEntry(EntryData parEntry, string name)
        {
            try
            {
                Dictionary<string, object> inParamete = new Dictionary<string, object>();
                inParamete.Add("name", name);
                busyExceptionHandle.WaitResource();

                EntryData newSubEnt = new EntryData(m_proxy.ApiClient.CreateFolderAsync(parEntry.m_entry.id, name).Result);
                lock (parEntry.subEntry)
                {
                    parEntry.subEntry.Add(name, newSubEnt);
                }

                return newSubEnt;
            }
            catch (Exception ex)
            {
                TraceException(ex);
                throw;
            }

        }

        #endregion

        #region support function

        /// <summary>
        /// Removes a node from the local tree and queues its delete event. For the root it also
        /// recurses through the children, clears the tree and resets the root DirectoryObject so
        /// the next GetDirEntry rebuilds the root entry. It then drops the name from the parent's
        /// cached subEntry. No remote delete happens here.
        /// </summary>
        private void TreeDeleteNodeExt(FileSystemNode node)
        {
            //file system event report.
            string orgNodeName = GetNodePath(PathSeparator, node).Trim(PathSeparator);
            if (node.IsFile)
            {
                IFile file = TreeRemoveFile(orgNodeName);
                EventQueue.RecordEventFileDelete(file);
            }
            else
            {
                TreeRemovePath(orgNodeName);
                EventQueue.RecordEventDirDelete(orgNodeName);

                if (node.IsRoot)
                {
                    foreach (FileSystemNode orgSubNode in (node as DirectoryNode).GetSubNodes())
                    {
                        TreeDeleteNodeExt(orgSubNode);
                    }
                    _tree.Clear();
                    DirectoryNode root = _tree.FindDirectory(null);
                    if (root != null)
                    {
                        root.DirectoryObject = null;
                    }
                }
            }

            //skydrive delete 	
            if (node.Parent != null)
            {
                bool bLocked = false;
                try
                {
                    // The lock is taken on the parent EntryData object itself, as DeleteFile and
                    // DeleteDirectory also do when removing names.
                    Monitor.Enter(node.Parent.DirectoryObject, ref bLocked);
                    if ((node.Parent.DirectoryObject as EntryData).subEntry.ContainsKey(node.Name))
                    {
                        (node.Parent.DirectoryObject as EntryData).subEntry.Remove(node.Name);
                    }
                }
                finally
                {
                    if (bLocked)
                        Monitor.Exit(node.Parent.DirectoryObject);
                }
            }

        }

        /// <summary>
        /// Builds a path from the root down, excluding the root's own name. With separator '/',
        /// file c.txt in b under a gives "/" + "a/" + "b/" + "c.txt" = "/a/b/c.txt". Directories
        /// end with the separator, and the root or null gives "/".
        /// </summary>
        private string GetNodePath(char separator, FileSystemNode node)
        {
            if (node == null || node.Parent == null)
            {
                return separator.ToString();
            }
            else
            {
                return GetNodePath(separator, node.Parent) + node.Name + (node.IsFile ? string.Empty : separator.ToString());
            }
        }

        /// <summary>
        /// Returns the remote id for a tree path, or null when the path has no node or no entry.
        /// </summary>
        public String getSDId(String name)
        {
            EntryData entryData = getSD(name);
            if (entryData != null)
            {
                return entryData.m_entry.id;
            }

            return null;
        }
        public EntryData getSD(String name)
        {
            if (_tree == null)
            {
                return null;
            }

            FileSystemNode node = _tree.FindNode(name);
            if (node == null)
            {
                return null;
            }

            return getSD(node);
        }

        /// <summary>
        /// Dispatches to lazy entry resolution. It can block on listing tasks, and for directories
        /// it can create missing remote folders.
        /// </summary>
        public EntryData getSD(FileSystemNode node)
        {
            if (node == null)
            {
                return null;
            }

            if (node.IsFile)
            {
                return GetFileEntry(node as FileNode);
            }
            else
            {
                return GetDirEntry(node as DirectoryNode);
            }
        }

        /// <summary>
        /// For example, "/a/b/c.txt" trims to "a/b/c.txt" and returns "a/b". A single component
        /// such as "c.txt" returns "".
        /// </summary>
        protected override String GetDirectoryName(String path)
        {
            if (String.IsNullOrEmpty(path))
            {
                return String.Empty;
            }

            path = path.Trim(PathSeparator);
            int iPos = path.LastIndexOf(PathSeparator);
            if (iPos < 0)
            {
                return String.Empty;
            }
            else
            {
                return path.Substring(0, iPos);
            }
        }

        /// <summary>
        /// Matches the text after the last '.' against Extensions, ignoring case. For "photo.JPG"
        /// with Extensions {"jpg"}, the result is !IgnoreExtension. A name with no match returns
        /// IgnoreExtension, and a null Extensions list accepts everything.
        /// </summary>
        protected bool IsThisTheFileTypeICare(String uri)
        {
            if (String.IsNullOrEmpty(uri))
            {
                return false;
            }
            int iPos = uri.LastIndexOf('.');
            // Rejects a name with no dot, a leading dot such as ".profile", or a trailing dot such
            // as "file.".
            if (iPos <= 0 || iPos >= uri.Length - 1)
            {
                return false;
            }
            String extInUri = uri.Substring(iPos + 1);
            if (String.IsNullOrEmpty(extInUri))
            {
                return false;
            }
            if (base.Extensions != null)
            {
                foreach (String ext in base.Extensions)
                {
                    if (String.IsNullOrEmpty(ext))
                    {
                        continue;
                    }
                    if (ext.Equals(extInUri, StringComparison.CurrentCultureIgnoreCase))
                    {
                        return !base.IgnoreExtension;
                    }
                }
                return base.IgnoreExtension;
            }
            return true;
        }

        /// <summary>
        /// Releases the timer and the cancellation source, then drops references. After this,
        /// canceller returns null.
        /// </summary>
        protected override void Dispose(bool disposing)
        {
            if (disposing)
            {
                if (m_syncTimer != null)
                {
                    m_syncTimer.Dispose();
                }
                m_syncTimer = null;

                if (m_canceller != null)
                {
                    m_canceller.Dispose();
                }
                m_canceller = null;

                _tree = null;
                m_proxy = null;
                m_eventReporter = null;

                _appTokenPath = null;
                _userTokenPath = null;

                m_syncTimer = null;

                m_createRootEntryTask = null;
                m_scanTaskFactory = null;
            }

            base.Dispose(disposing);
        }

        /// <summary>
        /// Counts repeated exceptions by their ToString text. A first exception is only recorded,
        /// and the caller's own throw then rethrows it. Each identical repeat increments the count;
        /// past ten repeats an AggregateException wrapping it is raised. A different exception
        /// while the count is 1 raises the previous exception. Any other different one is wrapped
        /// and raised. A raised exception is swallowed if HandleSkydriveApiException accepts it,
        /// and rethrown otherwise.
        /// </summary>
        public void TraceException(Exception e)
        {
            // Resets the count, records the exception and raises it wrapped, so the catch below
            // decides whether it is handled.
            Action<Exception> continuousExceptionHandle = (exception) =>
                {
                    iExceptionCount = 0;
                    lastException = exception;

                    AggregateException ex = new AggregateException(String.Format("this exception have occur {0}", iExceptionCount), lastException);
                    throw ex;
                };

            try
            {
                if (lastException == null)
                {
                    lastException = e;

                }
                else if (lastException.ToString().Equals(e.ToString()))
                {
                    iExceptionCount++;

                    if (iExceptionCount > 10)
                    {
                        continuousExceptionHandle(e);
                    }
                }
                else if (iExceptionCount == 1)
                {

                    iExceptionCount = 0;

                    Exception ex = lastException;
                    lastException = e;
                    throw ex;
                }
                else
                {
                    continuousExceptionHandle(e);
                }
            }
            catch (Exception raisedException)
            {
                // When the handler returns false, throw rethrows the exception raised inside this
                // method, not the caller's argument.
                if (!HandleSkydriveApiException(raisedException))
                {
                    throw;
                }
            }
        }

        /// <summary>
        /// Returns true when the exception counts as handled. For an AggregateException every inner
        /// exception must be handled; otherwise Handle throws a new AggregateException holding the
        /// unhandled ones. Any SkydriveApiException counts as handled. Other types are handled only
        /// if busyExceptionHandle recognises them as a wait condition.
        /// </summary>
        private bool HandleSkydriveApiException(Exception exception)
        {
            if (exception is AggregateException)
            {

                AggregateException aggregatedException = exception as AggregateException;
                aggregatedException.Handle((subException) =>
                   {
                       return HandleSkydriveApiException(subException);
                   });

                return true;
            }
            else if (exception is SkydriveApiException)
            {
                SkydriveApiException skydriveApiException = exception as SkydriveApiException;

                if (skydriveApiException.Error == SkydriveApiError.ServerDown ||
                    skydriveApiException.Error == SkydriveApiError.ServerOverloadedOrRateLimitExceeded
                    || skydriveApiException.Error == SkydriveApiError.StorageQuotaExceeded
                    || skydriveApiException.Error == SkydriveApiError.Server)
                {
                    // Server-side errors reset the busy handler's wait time to 0.
                    busyExceptionHandle.SetWaitTime(0);
                }

                return true;
            }

            if (busyExceptionHandle.GetWaitResource(exception))
            {
                return true;
            }

            return false;
        }

        /// <summary>
        /// Rescans the remote tree into a fresh EntryData that has only the root id, so its
        /// subEntry holds exactly what the server lists now. It then compares that listing with the
        /// local tree. The cached entries attached to local nodes are not replaced by this scan.
        /// </summary>
        private void ScanAllTreeNode(int millisecondsTimeout)
        {
            if (_tree == null)
            {
                return;
            }

            EntryData rootEntData = _tree.FindDirectory(null).DirectoryObject as EntryData;
            if (rootEntData == null)
            {
                return;
            }

            EntryData rootEdEntry = new EntryData(new Entry("id", rootEntData.m_entry.id));
            rootEdEntry.m_getSubitemTask = m_scanTaskFactory.StartNew(
                () =>
                {
                    return GetSkydriveTree(rootEdEntry);
                }, rootEdEntry.scanCts.Token);

            // Links the device-wide canceller to this scan's own scanCts, so
            // CancelAllFileSystemOperation also stops it. The registration is disposed once
            // CheckDelta returns.
            CancellationTokenRegistration rootRegistration = canceller.Token.Register(() =>
                {
                    if (rootEdEntry != null)
                    {
                        rootEdEntry.scanCts.Cancel();
                    }
                });

            CheckDelta(DateTime.Now, millisecondsTimeout, _tree.FindDirectory(null), rootEdEntry);
            rootRegistration.Dispose();
            rootEdEntry = null;
        }

        /// <summary>
        /// Lists one folder, adds names not yet in subEntry, and starts a child scan for each
        /// folder or album. It returns the child tasks without waiting for them. WaitGetTree walks
        /// this list recursively to wait for a whole subtree.
        /// </summary>
        private List<Task> GetSkydriveTree(EntryData entryData)
        {
            CancellationTokenRegistration cancelRegistration = default(CancellationTokenRegistration);
            try
            {
                //cancel the sub task while canceller.
                cancelRegistration = canceller.Token.Register(
                    () =>
                    {
                        if (entryData != null)
                        {
                            entryData.scanCts.Cancel();
                        }
                    });

                List<Task> tasks = new List<Task>();
                busyExceptionHandle.WaitResource();
                Entry parentEntry = m_proxy.ApiClient.GetFilesAsync(entryData.m_entry.id).Result;

                foreach (var item in parentEntry.data)
                {
                    EntryData subEntryData = new EntryData(item.Value);
                    //if entry's name isn't exist, add it to this entry.
                    if (!entryData.subEntry.ContainsKey(subEntryData.m_entry.name))
                    {
                        entryData.subEntry.Add(subEntryData.m_entry.name, subEntryData);
                    }

                    if (IsSkydriveFolder(subEntryData))
                    {
                        //this is directory, start task, scan subditory information recursion
                        subEntryData.m_getSubitemTask = m_scanTaskFactory.StartNew(
                            () =>
                            {
                                return GetSkydriveTree(subEntryData);
                            }, subEntryData.scanCts.Token);

                        tasks.Add(subEntryData.m_getSubitemTask);
                    }
                }

                return tasks;
            }
            catch (Exception ex)
            {
                TraceException(ex);
                throw;
            }
            finally
            {
                cancelRegistration.Dispose();
            }
        }

        /// <summary>
        /// Waits for a directory's listing, then compares it with the local children in a fixed
        /// order: conflict, create, delete, modify. It then recurses into subdirectories that exist
        /// both locally and as remote folders. The timeout applies to each directory separately;
        /// startTime stays fixed for the whole pass.
        /// </summary>
        private void CheckDelta(DateTime startTime, int millisecondsTimeout, DirectoryNode dirLocalNode, EntryData entryData)
        {
            bool bFinish = false;

            try
            {
                if (entryData == null)
                {
                    throw new Exception(String.Format("The resource '{0}' doesn't exist.", entryData.m_entry.id));
                }

                if (entryData.m_getSubitemTask == null)
                {
                    entryData.m_getSubitemTask = m_scanTaskFactory.StartNew(
                        () =>
                        {
                            return GetSkydriveTree(entryData);
                        }, canceller.Token);
                }

                //wait timeout
                bFinish = entryData.m_getSubitemTask.Wait(millisecondsTimeout, canceller.Token);
                if (!bFinish)
                {
                    // On timeout this subtree's scan is cancelled and no events are produced for
                    // it in this pass.
                    entryData.scanCts.Cancel();
                    return;
                }

                // Runs first so that a file/folder type mismatch aborts this directory before any
                // event is queued.
                CheckDeltaConflict(dirLocalNode, entryData);

                CheckDeltaCreate(dirLocalNode, entryData);

                CheckDeltaDelete(startTime, dirLocalNode, entryData);

                CheckDeltaModify(dirLocalNode, entryData);

                foreach (FileSystemNode orginSubNode in dirLocalNode.GetSubNodes())
                {
                    if (entryData.subEntry.ContainsKey(orginSubNode.Name) &&
                        !orginSubNode.IsFile && IsSkydriveFolder(entryData.subEntry[orginSubNode.Name]))
                    {
                        CheckDelta(startTime, millisecondsTimeout, orginSubNode as DirectoryNode, entryData.subEntry[orginSubNode.Name]);
                    }
                }
            }
            catch (AggregateException ex)
            {
                // When the scan's own .Result failure is rethrown, the error arrives wrapped
                // twice: Wait's AggregateException holds the AggregateException from .Result,
                // whose inner exception carries the message. That message means the remote folder
                // is gone, so the local node is deleted instead of failing.
                string notFoundErrorMsg = string.Format("The resource '{0}' doesn't exist.", entryData.m_entry.id);

                foreach (Exception subException in ex.InnerExceptions)
                {

                    if (subException.InnerException != null &&
                        subException.InnerException.Message.Contains(notFoundErrorMsg))
                    {
                        TreeDeleteNodeExt(dirLocalNode);
                        return;
                    }
                }

                throw;
            }
            catch (Exception exception)
            {
                TraceException(exception);
                throw;
            }
        }

        /// <summary>
        /// Adds local nodes for remote children that have no local node. Wanted file types become
        /// SkydriveFile nodes; folders and albums become directory nodes that carry their remote
        /// entry, so the recursion in CheckDelta descends into them. Either kind of failure returns
        /// early, so the remaining entries of this directory wait for a later pass.
        /// </summary>
        private void CheckDeltaCreate(DirectoryNode dirLocalNode, EntryData entry)
        {
            foreach (KeyValuePair<string, EntryData> item in entry.subEntry)
            {
                if (dirLocalNode.GetSubNode(item.Key) == null)
                {
                    string dirName = GetNodePath(PathSeparator, dirLocalNode);
                    if (!IsSkydriveFolder(item.Value) && IsThisTheFileTypeICare(item.Value.m_entry.name))
                    {
                        SkydriveFile sdFile = new SkydriveFile(this, item.Value, dirName);
                        IFile file = TreeCreateFile(sdFile);

                        if (file == null)
                        {
                            return;
                        }

                        EventQueue.RecordEventFileCreate(file);
                    }
                    else if (IsSkydriveFolder(item.Value))
                    {
                        // For example, dirLocalNode path "/a/" plus folder "photos" gives
                        // "/a/photos".
                        dirName += item.Value.m_entry.name;
                        if (NodeType.Directory != TreeGetNodeType(dirName))
                        {
                            return;
                        }
                        DirectoryNode newNode = TreeCreateDirectory(dirName);
                        if (newNode == null)
                        {
                            return;
                        }
                        newNode.DirectoryObject = item.Value;

                        EventQueue.RecordEventDirCreate(dirName);
                    }
                }
            }
        }

        /// <summary>
        /// Deletes local children whose name is absent from the fresh listing. The child's own
        /// entry comes from getSD, which goes through the cached entries attached to the tree.
        /// Entries created after startTime are kept, because they may have appeared while the
        /// listing was being taken.
        /// </summary>
        private void CheckDeltaDelete(DateTime startTime, DirectoryNode dirLocalNode, EntryData entry)
        {
            foreach (FileSystemNode orginSubNode in dirLocalNode.GetSubNodes())
            {
                EntryData localSubEntry = getSD(orginSubNode);
                if (localSubEntry != null &&
                    !entry.subEntry.ContainsKey(orginSubNode.Name))
                {
                    //check for entry for created that happened while taking the listings.
                    if (!(localSubEntry.m_entry.created_time > startTime))
                    {
                        TreeDeleteNodeExt(orginSubNode);
                    }
                }
            }

        }

        /// <summary>
        /// Replaces local files whose remote updated_time is later than the local LastModify. The
        /// old file object is removed, a new SkydriveFile is built from the fresh entry, and a
        /// modify event is queued. A null updated_time leaves the file unchanged.
        /// </summary>
        private void CheckDeltaModify(DirectoryNode dirLocalNode, EntryData dirEntry)
        {

            foreach (FileSystemNode fileNode in dirLocalNode.GetSubNodes())
            {
                EntryData localEntry = getSD(fileNode);

                if (localEntry != null && fileNode.IsFile &&
                    dirEntry.subEntry.ContainsKey(fileNode.Name))
                {
                    EntryData remoteFileEntry = dirEntry.subEntry[fileNode.Name];
                    IFile oldFile = (fileNode as FileNode).FileObject;
                    if (remoteFileEntry.m_entry.updated_time != null)
                    {

                        if (oldFile != null && remoteFileEntry.m_entry.updated_time > oldFile.LastModify)
                        {
                            TreeRemoveFile(oldFile);

                            string dirName = GetNodePath(PathSeparator, dirLocalNode);
                            SkydriveFile sdFile = new SkydriveFile(this, remoteFileEntry, dirName);
                            IFile file = TreeCreateFile(sdFile);

                            if (file == null)
                            {
                                return;
                            }

                            EventQueue.RecordEventFileModify(file);
                        }
                    }
                }
            }

        }

        /// <summary>
        /// Throws when a name is a file on one side and a folder on the other. IsFile ==
        /// IsSkydriveFolder holds exactly in those two cases. CheckDelta traces and rethrows the
        /// exception.
        /// </summary>
        private void CheckDeltaConflict(DirectoryNode dirLocalNode, EntryData entry)
        {

            foreach (FileSystemNode fileNode in dirLocalNode.GetSubNodes())
            {

                if (entry.subEntry.ContainsKey(fileNode.Name))
                {
                    if (fileNode.IsFile == IsSkydriveFolder(entry.subEntry[fileNode.Name]))
                    {
                        string errorMessage = String.Format("local node {0} file,but skydrive node {1} file", fileNode.IsFile ? "is" : "isn't",
                            IsSkydriveFolder(entry.subEntry[fileNode.Name]) ? "isn't" : "is");

                        throw new CheckoutException(errorMessage);
                    }
                }
            }

        }

        /// <summary>
        /// An entry is a folder when its type is exactly "folder" or "album", compared
        /// case-sensitively. Null or typeless entries count as files.
        /// </summary>
        private bool IsSkydriveFolder(EntryData entryData)
        {
            if (entryData == null || entryData.m_entry == null ||
                String.IsNullOrEmpty(entryData.m_entry.type))
            {
                return false;
            }

            return entryData.m_entry.type.Equals("folder") ||
                entryData.m_entry.type.Equals("album");
        }

        /// <summary>
        /// Returns true at once when the existing proxy is already authorized. Otherwise it needs
        /// both tokens and a quiet login, then rebuilds the tree from Path, waits for the full root
        /// scan and runs a first sync. That first sync passes null state, so every directory wait
        /// is unbounded.
        /// </summary>
        public override bool Connect()
        {
            try
            {
                //only skydriveapi is null,client will new this.
                if (m_proxy == null)
                {
                    m_proxy = new SkydriveClient.SkydriveProxy(null, _appTokenPath, _userTokenPath);
                }
                else if (m_proxy.IsAuthorized)
                {
                    return true;
                }

                //if have not clien or appId, return faild
                if (!m_proxy.HaveTokenHost || !m_proxy.HaveTokenClient)
                {
                    // The proxy is dropped so that the next Connect builds it again from the token
                    // paths.
                    m_proxy = null;
                    return false;
                }

                //login in background
                if (!m_proxy.LoginSkydriveQuietly())
                {
                    return false;
                }

                _tree = TreeCreate(Path);
                _tree.PathSeparator = PathSeparator;
                Task skydriveRootTask = InitDirEntry().ContinueWith(
                    (iniDirTask) =>
                    {
                        // Faults from the root setup are rethrown, so the first synchronization
                        // runs only after a successful scan.
                        if (iniDirTask.Exception != null)
                            throw iniDirTask.Exception;

                        TriggerFileTreeSynchronization(null);
                    }
                );

                skydriveRootTask.Wait(canceller.Token);
                return true;
            }
            catch (Exception ex)
            {
                TraceException(ex);
                throw;
            }

        }

        /// <summary>
        /// Waits depth-first for every scan task in a subtree. Each result is the list of child
        /// tasks started by GetSkydriveTree. The canceller token makes a cancelled device stop
        /// waiting with OperationCanceledException.
        /// </summary>
        private void WaitGetTree(Task<List<Task>> task)
        {
            if (task == null)
            {
                return;
            }

            task.Wait(canceller.Token);

            foreach (Task<List<Task>> t in task.Result)
            {
                WaitGetTree(t);
            }
        }

        /// <summary>
        /// Only drops the proxy. The tree, cached entries and timer remain.
        /// </summary>
        public override void Disconnect()
        {
            m_proxy = null;
        }

        /// <summary>
        /// destPath is used as the destination directory: it gives both the new file's directory
        /// and the target folder id. The source id is read before the file is removed from the
        /// tree, because the lookup needs the node.
        /// </summary>
        public override IFile MoveFile(String orgPath, String destPath)
        {
            string orgId = getSDId(orgPath);
            SkydriveFile orgFile = TreeRemoveFile(orgPath) as SkydriveFile;
            try
            {
                SkydriveFile newFile = new SkydriveFile(this, orgFile.NameWithExtension, destPath);
                busyExceptionHandle.WaitResource();
                newFile.FileEntryData = new EntryData(m_proxy.ApiClient.MoveAsync(orgId, getSDId(destPath)).Result);
                return TreeCreateFile(newFile);
            }
            catch (Exception ex)
            {
                TraceException(ex);
                throw;
            }

        }

        /// <summary>
        /// Creates the destination node locally, resolves its parent's entry (which may create
        /// remote folders on the way), then moves the source folder into that parent and attaches
        /// the result. The source path leaves the local tree only if nothing threw.
        /// </summary>
        public override void MoveDirectory(String orgPath, String destPath)
        {
            try
            {
                string orgId = getSDId(orgPath);
                DirectoryNode destNode = TreeCreateDirectory(destPath);
                GetDirEntry(destNode.Parent);
                EntryData destParentEntryData = destNode.Parent.DirectoryObject as EntryData;

                busyExceptionHandle.WaitResource();
                destNode.DirectoryObject = new EntryData(m_proxy.ApiClient.MoveAsync(orgId, destParentEntryData.m_entry.id).Result);
            }
            catch (Exception ex)
            {
                TraceException(ex);
                throw;
            }

            TreeRemovePath(orgPath);
        }

        /// <summary>
        /// Does nothing unless SyncDelete is set. The remote delete runs first; the cached subEntry
        /// name and the local tree node are removed only after it succeeds.
        /// </summary>
        public override void DeleteDirectory(String path)
        {
            if (!this.SyncDelete)
                return;

            try
            {
                busyExceptionHandle.WaitResource();
                m_proxy.ApiClient.DeleteAsync(getSDId(path)).Wait();
            }
            catch (Exception ex)
            {
                TraceException(ex);
                throw;
            }

            DirectoryNode dirNode = _tree.FindDirectory(path);
            if (dirNode != null && dirNode.Parent.DirectoryObject != null)
            {
                bool bLocked = false;
                try
                {
                    Monitor.Enter(dirNode.Parent.DirectoryObject, ref bLocked);

                    if ((dirNode.Parent.DirectoryObject as EntryData).subEntry.ContainsKey(dirNode.Name))
                    {
                        (dirNode.Parent.DirectoryObject as EntryData).subEntry.Remove(dirNode.Name);
                    }
                }
                finally
                {
                    if (bLocked)
                        Monitor.Exit(dirNode.Parent.DirectoryObject);
                }
            }

            TreeRemovePath(path);
        }

        /// <summary>
        /// For example, "/a/b/c.txt" gives "c.txt", and "c.txt" is returned unchanged.
        /// </summary>
        protected override String GetFileName(String path)
        {
            if (String.IsNullOrEmpty(path))
            {
                return String.Empty;
            }
            path = path.Trim(PathSeparator);
            int iPos = path.LastIndexOf(PathSeparator);
            if (iPos < 0)
            {
                return path;
            }
            return path.Substring(iPos + 1);
        }

        protected override IFile CreateFileObject(String filename, String filePath)
        {
            if (String.IsNullOrEmpty(filename))
            {
                return null;
            }
            if (!String.IsNullOrEmpty(filePath))
            {
                // A filePath such as "/a/b/" becomes "a/b" before it is joined with the file name
                // for the id lookup.
                filePath = filePath.Trim(PathSeparator);
            }

            String fileFullPath;
            if (String.IsNullOrEmpty(base.Path))
            {
                if (!String.IsNullOrEmpty(filePath))
                {
                    fileFullPath = filePath + PathSeparator + filename;
                }
            }
            else
            {
                if (!String.IsNullOrEmpty(filePath))
                {
                    fileFullPath = base.Path + PathSeparator + filePath + PathSeparator + filename;
                }
                else
                {
                    fileFullPath = base.Path + PathSeparator + filename;
                }
            }

            try
            {
                EntryData foundEntry = null;
                // Without a remote id the file object has no entry. Otherwise the entry is fetched
                // fresh from the server by id.
                string id = getSDId(filePath + PathSeparator + filename);
                if (id == null)
                    return new SkydriveFile(this, filename, filePath);

                busyExceptionHandle.WaitResource();
                foundEntry = new EntryData(m_proxy.ApiClient.GetAsync(id).Result);
                return new SkydriveFile(this, foundEntry, filePath);
            }
            catch (Exception ex)
            {
                TraceException(ex);
                throw;
            }
        }

        /// <summary>
        /// Returns an existing file unchanged. Otherwise it adds a node to the tree, waits for root
        /// setup, and starts a background lookup that attaches the remote entry if the parent's
        /// listing has the name. Nothing is uploaded here.
        /// </summary>
        public override IFile CreateFile(String relFilePath)
        {
            IFile file = TreeFindFile(relFilePath);
            if (file != null)
            {
                return file;
            }

            try
            {
                file = TreeCreateFile(relFilePath);

                if (m_createRootEntryTask != null)
                {
                    m_createRootEntryTask.Wait();
                }

                if (file != null && m_createRootEntryTask != null)
                {
                    Task.Factory.StartNew<EntryData>(
                        () =>
                        {
                            return GetFileEntry(_tree.FindNode(relFilePath) as FileNode);

                        }, canceller.Token);
                }
            }
            catch (Exception e)
            {
                this.TraceException(e);
                throw;
            }

            return file;
        }

        #region method attributes

        /// <summary>
        /// A due time of -1 ms creates the timer disabled.
        /// </summary>
        protected void InitializeTimer()
        {
            m_syncTimer = new Timer(new TimerCallback(TriggerFileTreeSynchronization),
                TimeSpan.FromMilliseconds(-1),
                TimeSpan.FromMilliseconds(-1),
                m_syncInterval);
        }

        /// <summary>
        /// A due time of -1 ms disables the timer without disposing it.
        /// </summary>
        protected void StopTimer()
        {
            if (m_syncTimer != null)
                m_syncTimer.Change(TimeSpan.FromMilliseconds(-1), m_syncInterval);
        }
        /// <summary>
        /// Uses the same span as both due time and period, so the timer repeats at that interval.
        /// </summary>
        protected void StartTimer(TimeSpan nextTriger)
        {
            if (m_syncTimer != null)
                m_syncTimer.Change(nextTriger, nextTriger);
        }

        /// <summary>
        /// Skips the run when the last one ended within iNormTime seconds; for example, a call 20 s
        /// after the last run returns at once. It checks the root size to choose the next interval
        /// and then always rescans, because the early returns inside the inner try still run the
        /// finally block. obj is the per-directory wait in milliseconds, and null means infinite.
        /// </summary>
        protected void TriggerFileTreeSynchronization(object obj)
        {
            TimeSpan interval = DateTime.Now - m_LastTrigTime;
            if (interval <= TimeSpan.FromSeconds(iNormTime))
            {
                return;
            }

            DirectoryNode orgNodes = _tree.FindDirectory(null);

            if (orgNodes == null)
            {
                return;
            }

            try
            {
                try
                {
                    if (m_proxy == null || m_proxy.ApiClient == null || orgNodes.DirectoryObject == null)
                    {
                        return;
                    }

                    busyExceptionHandle.WaitResource();
                    Entry rootInfo = m_proxy.ApiClient.GetAsync((orgNodes.DirectoryObject as EntryData).m_entry.id).Result;

                    if (rootInfo == null)
                    {
                        return;
                    }

                    if (!rootInfo.size.HasValue)
                    {
                        throw new ArgumentNullException("wrong size");
                    }

                    // An unchanged root size is taken as a quiet tree and selects the 45-second
                    // interval. Any change selects 30 seconds and records the new size.
                    if (rootInfo.size.Value == m_rootSize)
                    {
                        sNextTriger = TimeSpan.FromSeconds(iSlowTime);
                    }
                    else
                    {
                        sNextTriger = TimeSpan.FromSeconds(iNormTime);
                        m_rootSize = rootInfo.size.Value;
                    }
                }
                catch (Exception ex)
                {
                    // Failures of the size check are traced here and are not rethrown, so the scan
                    // below still runs.
                    TraceException(ex);
                }
            }
            finally
            {
                try
                {
                    Stopwatch scanWatch = new Stopwatch();
                    scanWatch.Start();
                    ScanAllTreeNode(obj != null ? (obj as int?).Value : Timeout.Infinite);
                    scanWatch.Stop();
                }
                catch (Exception ex)
                {
                    TraceException(ex);
                }

                // Set after the scan, so the 30-second gap counts from the end of the previous
                // run.
                m_LastTrigTime = DateTime.Now;
            }
        }

        /// <summary>
        /// Does nothing without a handler. Otherwise it syncs with a 30-second per-directory wait,
        /// then delivers each queued event. Null entries are counted but skipped, and handler
        /// errors are traced so that delivery continues. The queue is cleared by the count of
        /// events visited.
        /// </summary>
        public override void Pulse()
        {
            if (FileEventHandler == null)
            {
                return;
            }

            TriggerFileTreeSynchronization(TaskWaitMillieSecond);

            int iReported = 0;
            foreach (FileSystemEventArg ev in EventQueue.Events)
            {
                iReported++;
                if (ev == null)
                {
                    continue;
                }
                try
                {
                    FileEventHandler(this, ev);
                }
                catch (Exception e)
                {
                    this.TraceException(e);
                }
            }

            EventQueue.Clear(iReported);

            RetryFailedTasks();
        }

        /// <summary>
        /// Checks only the local tree; no remote call is made.
        /// </summary>
        public override bool HasFile(String path)
        {
            try
            {
                return base.TreeHasFile(path);
            }
            catch (Exception ex)
            {
                TraceException(ex);
                throw;
            }
        }

        public override IFile GetFile(String path)
        {
            try
            {
                return TreeFindFile(path);
            }
            catch (Exception ex)
            {
                TraceException(ex);
                throw;
            }
        }

        public override void DeleteFile(IFile file)
        {
            try
            {
                this.DeleteFile(file.RelativePathWithName);
            }
            catch (Exception ex)
            {
                TraceException(ex);
                throw;
            }
        }

        /// <summary>
        /// Does nothing unless SyncDelete is set. It removes the name from the parent's cached
        /// subEntry and the file from the tree, then deletes remotely only if the removed file
        /// carried an entry id. Unlike DeleteDirectory, the local removal happens before the remote
        /// call.
        /// </summary>
        public override void DeleteFile(String path)
        {
            if (!this.SyncDelete)
                return;

            try
            {
                //remove file system tree structure
                FileSystemNode file = _tree.FindNode(path);

                //remote delete
                if (file != null && file.Parent.DirectoryObject != null)
                {
                    bool bLocked = false;
                    try
                    {
                        Monitor.Enter(file.Parent.DirectoryObject, ref bLocked);

                        if ((file.Parent.DirectoryObject as EntryData).subEntry.ContainsKey(file.Name))
                        {
                            (file.Parent.DirectoryObject as EntryData).subEntry.Remove(file.Name);
                        }
                    }
                    finally
                    {
                        if (bLocked)
                            Monitor.Exit(file.Parent.DirectoryObject);
                    }
                }

                IFile tmpFile = TreeRemoveFile(path);
                SkydriveFile sdFile = tmpFile as SkydriveFile;

                if (sdFile != null && sdFile.FileEntryData != null &&
                    sdFile.FileEntryData.m_entry.id != null)
                {
                    busyExceptionHandle.WaitResource();
                    m_proxy.ApiClient.DeleteAsync(sdFile.FileEntryData.m_entry.id).Wait();
                }
            }
            catch (System.Exception ex)
            {
                TraceException(ex);
                throw;
            }

        }

        #endregion

        #endregion

        #endregion
    }
}
