/*
 * Mirrors a folder of a Baidu cloud drive into the in-memory tree inherited from CommonDevice, and
 * turns remote changes into file events. Connect logs in through a DeviceConfigContract held in
 * m_proxy, asks the drive to create the root folder and then walks it recursively with ScanBaidu,
 * recording a create event for each file of interest. The first Pulse only stores a delta cursor
 * in m_cursor. Later Pulses replay delta pages through TriggerFileTreeSynchronization, which adds,
 * replaces or removes tree nodes and queues matching events. Queued events are then passed to
 * FileEventHandler and cleared, and deletes are applied to both the tree and the remote drive.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using Common.Logging;
using Spring.Json;
using Spring.Social.Baidu.Api;
using RalbezoCore;
using RalbezoCore.Device;
using RalbezoCore.File;
using Ralbezo.DeviceUtility;
using System.IO;
using TelneTo;
using RalbezoConfiger;
using Spring.Http;

namespace PelmeTor
{
    public class BaiduDevice : CommonDevice
    {
        private static readonly ILog Log = LogManager.GetLogger(typeof(BaiduDevice));
        /// <summary>
        /// Delta cursor from the service. It stays empty until the first Pulse calls SetCursor, and
        /// each delta pass then advances it so that only later changes are replayed.
        /// </summary>
        private string m_cursor;
        /// <summary>
        /// Login and API holder, created by Connect and set to null by Disconnect. BaiduFile
        /// reaches the API through it, and IsConnected requires it to be non-null and authorized.
        /// </summary>
        public DeviceConfigContract m_proxy;

        public BaiduDevice(string id, string name, string path, string desc,
            string[] exts, bool bIgnore, bool bTopDirOnly, bool bCanWrite, bool bSyncDelete,
            string appTokenFilePath, string userTokenFilePath) :
            base(id, name, path, desc, exts, bIgnore, bTopDirOnly, bCanWrite, bSyncDelete, appTokenFilePath, userTokenFilePath)
        {
        }
        
        /// <summary>
        /// Copies the cursor, has_more, reset and entries fields of one delta response into a
        /// DeltaPage. A null response gives null, which makes TriggerFileTreeSynchronization stop.
        /// </summary>
        private DeltaPage GetDeltaPage(JsonObject jsonResult)
        {
            if (jsonResult == null)
            {
                return null;
            }
            DeltaPage page = new DeltaPage()
            {
                Cursor = jsonResult.GetValue<string>("cursor"),
                HasMore = jsonResult.GetValue<bool>("has_more"),
                Reset = jsonResult.GetValue<bool>("reset"),
                Entries = jsonResult.GetValues("entries")
            };
            return page;
        }

        /// <summary>
        /// Returns the tree directory for a relative path, adding any missing levels one segment at
        /// a time. Each new level is fetched with GetFileInfo on the absolute path built so far, so
        /// for a/b it asks for Path/a and then Path/a/b, and the JSON becomes the node's
        /// DirectoryObject. An empty path gives the root. An empty segment, a non-directory child
        /// in the way or a failed lookup gives null.
        /// </summary>
        private DirectoryNode CreateDirectory(string directoryPath)
        {
            if (string.IsNullOrEmpty(directoryPath)) return Tree.FindDirectory(null);
            DirectoryNode node = Tree.FindDirectory(directoryPath.ToLower());
            if (null != node) return node;

            string[] dirs = directoryPath.Split(PathSeparator);

            node = Tree.FindDirectory(null);

            // path grows in step with node, so each remote lookup targets the folder that the loop
            // has just reached.
            string path = base.Path;
            foreach (string d in dirs)
            {
                if (string.IsNullOrEmpty(d))
                {
                    return null;
                }

                path += PathSeparator + d;

                // Children are looked up by lower-cased name here, as everywhere else in this
                // class.
                if (node.SubNodes.ContainsKey(d.ToLower()))
                {
                    node = node.GetSubNode(d.ToLower()) as DirectoryNode;
                    if (null == node)
                    {
                        return null;
                    }
                    continue;
                }

                try
                {
                    JsonObject dir_obj = m_proxy.Api.FilesOperations.GetFileInfo(path).Result;
                    DirectoryNode subDir = new DirectoryNode(node, d);
                    subDir.DirectoryObject = dir_obj;
                    node.AddSubNode(subDir);
                    node = subDir;
                }
                catch (Exception e)
                {
                    Log.Error("CreateDirectory");
                    Log.Error(e);
                    Log.Error(directoryPath);
                    return null;
                }
            }

            return node;
        }

        /// <summary>
        /// Asks the drive to create the device's root folder. Any exception is swallowed, so an
        /// existing folder or a failed call does not stop Connect from scanning.
        /// </summary>
        private void CreateAppRoot(string path)
        {
            try
            {
                m_proxy.Api.FilesOperations.CreateAsync(path).Wait();
            }
            catch (Exception)
            {
                // ignore
            }
        }

        /// <summary>
        /// Adds one listed entry under node. Folders always become DirectoryNode children carrying
        /// the raw JSON. Files are added only when IsThisTheFileTypeICare accepts the name; they
        /// are wrapped in a BaiduFile and announced with a create event.
        /// </summary>
        private void CreateSubNode(DirectoryNode node, PathObject path, JsonObject item, bool isFolder)
        {
            FileSystemNode peerNode = null;
            if (isFolder)
            {
                peerNode = new DirectoryNode(node, path.Name);
                (peerNode as DirectoryNode).DirectoryObject = item;
            }
            else
            {
                if (!IsThisTheFileTypeICare(path.Name)) return;

                BaiduFile file = new BaiduFile(this, path.Name, path.Directory);
                file.Data = item;
                peerNode = new FileNode(node, file);
                EventQueue.RecordEventFileCreate(file);
            }
            node.AddSubNode(peerNode);
        }

        /// <summary>
        /// Builds the path from the root by recursing up the Parent chain. The root gives an empty
        /// string and every level below adds a leading separator, so a node b under a gives /a/b,
        /// ready to append to Path.
        /// </summary>
        protected string GetRelativePath(FileSystemNode node)
        {
            if (null == node.Parent) return string.Empty;
            return GetRelativePath(node.Parent) + PathSeparator + node.Name;
        }

        /// <summary>
        /// Returns the text after the last separator. With no separator, LastIndexOf gives -1 and
        /// the whole path is returned.
        /// </summary>
        protected override string GetFileName(string path)
        {
            try
            {
                int idx = path.LastIndexOf(BaiduUtility.s_sPathSeperator);
                return path.Substring(idx + 1);
            }
            catch (Exception e)
            {
                Log.Error(e);
                throw;
            }
        }

        /// <summary>
        /// Returns the text before the last separator, so a/b/c.txt gives a/b. A bare name gives an
        /// empty string.
        /// </summary>
        protected override string GetDirectoryName(string path)
        {
            try
            {
                int idx = path.LastIndexOf(BaiduUtility.s_sPathSeperator);
                if (-1 == idx) return string.Empty;
                return path.Substring(0, idx);
            }
            catch (Exception e)
            {
                Log.Error(e);
                throw;
            }
        }

        protected override IFile CreateFileObject(string filename, string filePath)
        {
            try
            {
                return new BaiduFile(this, filename, filePath);
            }
            catch (Exception e)
            {
                Log.Error(e);
                throw;
            }
        }

        /// <summary>
        /// Requests a delta using the current cursor and keeps only the returned cursor, discarding
        /// the entries. This lets the first Pulse set a starting point without replaying anything.
        /// </summary>
        protected void SetCursor()
        {
            JsonObject fObject = m_proxy.Api.FilesOperations.DeltaAsync(m_cursor).Result;

            m_cursor = fObject.GetValue<string>(BaiduUtility.s_sCursor);
        }

        /// <summary>
        /// Lists the remote folder that matches node and recurses into every listed folder, so
        /// Connect builds the whole tree depth first. Any exception is logged and rethrown, which
        /// makes Connect return false.
        /// </summary>
        public void ScanBaidu(DirectoryNode node)
        {
            JsonObject fList = null;

            try
            {
                string path = base.Path + GetRelativePath(node);
                fList = m_proxy.Api.FilesOperations.ListAsync(path, null, null, null).Result;
                List<JsonValue> listvalues = fList.GetValue<List<JsonValue>>(BaiduUtility.s_sList);

                if (listvalues == null || listvalues.Count == 0)
                {
                    return;
                }

                foreach (JsonObject item in listvalues)
                {
                    string i_path = item.GetValue<string>(BaiduUtility.s_sFilePath);

                    // Entries outside Path are skipped. The rest are made relative by stripping
                    // Path and trimming separators, so with Path /apps/x an item /apps/x/a/b.txt
                    // becomes a/b.txt.
                    if (!i_path.StartsWith(base.Path)) continue;

                    i_path = i_path.Substring(base.Path.Length).Trim(BaiduUtility.s_cPathSeperator);
                    if (string.IsNullOrEmpty(i_path)) continue;

                    PathObject peerPath = new PathObject(i_path);

                    bool isFolder = "1" == item.GetValue<string>(BaiduUtility.s_sIsDirectory);

                    CreateSubNode(node, peerPath, item, isFolder);

                    if (isFolder)
                    {
                        // Recurses into the folder that CreateSubNode has just added under its
                        // lower-cased name.
                        ScanBaidu(node.SubNodes[peerPath.Name.ToLower()] as DirectoryNode);
                    }
                }
            }
            catch (Exception e)
            {
                Log.Error("ScanBaidu");
                Log.Error(e);
                throw;
            }
        }

        /// <summary>
        /// Replays delta pages starting from m_cursor until has_more is false. A failure on any
        /// entry is rethrown out of the page loop and only logged by the outer catch. The rest of
        /// that page and any later pages therefore wait for the next Pulse, starting again from the
        /// last cursor stored.
        /// </summary>
        public void TriggerFileTreeSynchronization()
        {
            try
            {
                JsonObject fObject = m_proxy.Api.FilesOperations.DeltaAsync(m_cursor).Result;

                DeltaPage page = GetDeltaPage(fObject);

                if (page == null) { return; }

                while (true)
                {
                    foreach (JsonValue item in page.Entries)
                    {
                        try
                        {
                            if (item == null) continue;

                            string path = item.GetValue<string>(BaiduUtility.s_sFilePath);
                            if (!path.StartsWith(base.Path)) continue;

                            path = path.Substring(base.Path.Length).Trim(PathSeparator);
                            if (string.IsNullOrEmpty(path)) continue;

                            int IsDelete = item.GetValue<int>(BaiduUtility.s_sIsDelete);
                            bool isDiretory = "1" == item.GetValue<string>(BaiduUtility.s_sIsDirectory);

                            // A zero delete flag means the entry was created or changed. Folders
                            // are ensured with CreateDirectory, files of interest that are missing
                            // from the tree are added with a create event, and known files are
                            // handled below.
                            if (0 == IsDelete)
                            {
                                //Create node or modify node
                                if (isDiretory)
                                {
                                    CreateDirectory(path);
                                }
                                else
                                {
                                    FileSystemNode node = Tree.FindNode(path.ToLower());
                                    PathObject peerPath = new PathObject(path);
                                    if (!IsThisTheFileTypeICare(peerPath.Name)) continue;
                                    if (null == node)
                                    {
                                        DirectoryNode dir = CreateDirectory(peerPath.Directory);
                                        if (null == dir) continue;

                                        BaiduFile file = new BaiduFile(this, peerPath.Name, peerPath.Directory);
                                        file.Data = item as JsonObject;
                                        FileNode fileNode = new FileNode(dir, file);
                                        EventQueue.RecordEventFileCreate(file);
                                        dir.AddSubNode(fileNode);
                                    }
                                    else
                                    {
                                        IFile file = (node as FileNode).FileObject;
                                        // An entry whose modify time is equal to or older than the
                                        // stored file's is skipped, so changes already applied are
                                        // not reported twice.
                                        if (BaiduUtility.GetDateTime(item.GetValue<int>(BaiduUtility.s_sFileModifyTime)) <= file.LastModify) continue;

                                        // A change is applied as remove then create with the fresh
                                        // JSON, so the node carries the new metadata, followed by
                                        // one modify event.
                                        TreeRemoveFile(file);
                                        BaiduFile peerFile = new BaiduFile(this, peerPath.Name, peerPath.Directory);
                                        peerFile.Data = item as JsonObject;
                                        TreeCreateFile(peerFile);
                                        EventQueue.RecordEventFileModify(peerFile);
                                    }
                                }
                            }
                            else
                            {
                                // Deletions of paths that are not in the tree are ignored. A
                                // folder deletion removes the whole subtree and queues one
                                // directory event. A file deletion applies only when the entry's
                                // modify time is newer than the tree copy's.
                                FileSystemNode node = Tree.FindNode(path.ToLower());
                                if (null == node) continue;

                                if (isDiretory)
                                {
                                    Tree.DeleteDirectory(path);
                                    EventQueue.RecordEventDirDelete(path);
                                }
                                else
                                {
                                    FileNode fileNode = node as FileNode;
                                    if (null == fileNode) continue;

                                    IFile file = fileNode.FileObject;
                                    if (BaiduUtility.GetDateTime(item.GetValue<int>(BaiduUtility.s_sFileModifyTime)) <= file.LastModify) continue;

                                    TreeRemoveFile(file);
                                    EventQueue.RecordEventFileDelete(file);
                                }
                            }
                        }
                        catch (Exception e)
                        {
                            Log.Error("TriggerFileTreeSynchronization");
                            Log.Error(e);
                            throw;
                        }
                    }
                    // The cursor advances only after the whole page has been applied.
                    m_cursor = page.Cursor;
                    if (!page.HasMore)
                        break;

                    fObject = m_proxy.Api.FilesOperations.DeltaAsync(m_cursor).Result;
                    page = GetDeltaPage(fObject);
                }
            }
            catch (Exception e)
            {
                Log.Error(e);
            }
        }

        #region implement interface

        public override char PathSeparator
        {
            get { return BaiduUtility.s_cPathSeperator; }
        }

        public override bool IsConnected 
        {
            get 
            {
                return ((m_proxy != null) && (m_proxy.IsAuthorized));
            }
        }

        /// <summary>
        /// Reconnects from scratch. It drops any live session, builds a new DeviceConfigContract
        /// from the token file paths and logs in with the stored refresh token, with no login
        /// window. On success it creates the remote root folder and rescans it into the tree. A
        /// failed login or any exception gives false.
        /// </summary>
        public override bool Connect()
        {
            try
            {
                if (IsConnected)
                    Disconnect();

                m_proxy = new DeviceConfigContract(_appTokenPath, _userTokenPath);

                if (!m_proxy.LoginBaiduQuietly())
                    return false;

                DirectoryNode root = Tree.FindDirectory(null);
                // The root's relative path is empty, so this is just Path.
                string path = base.Path + GetRelativePath(root);
                CreateAppRoot(path);
                ScanBaidu(root);

                return true;
            }
            catch (Exception e)
            {
                Log.Error(e);
                return false;
            }
        }

        /// <summary>
        /// Asks the contract to log off, then clears m_proxy so IsConnected reports false and a
        /// later Connect starts from a new contract.
        /// </summary>
        public override void Disconnect()
        {
            if (m_proxy != null)
                m_proxy.Logoff();
            m_proxy = null;
        }

        public override void Pulse()
        {
            if (FileEventHandler == null)
                return;

            // The first Pulse only takes a cursor. Changes are replayed from the second Pulse on.
            if (string.IsNullOrEmpty(m_cursor))
            {
                SetCursor();
            }
            else
            {
                TriggerFileTreeSynchronization();
            }

            // Handler exceptions are logged per event, so one failing call does not stop the
            // remaining events from being dispatched.
            foreach (FileSystemEventArg evArg in EventQueue.Events)
            {
                if (evArg != null)
                {
                    try
                    {
                        FileEventHandler(this, (FileSystemEventArg)evArg);
                    }
                    catch (Exception e)
                    {
                        Log.Error(e);
                    }
                }
            }
            // Events are removed by count only after every handler call has finished.
            EventQueue.Clear(EventQueue.Events.Count());

            RetryFailedTasks();
        }

        /// <summary>
        /// Removes the folder from the tree first, then deletes Path plus separator plus path on
        /// the drive and waits for the call. Failures are logged with the path and rethrown.
        /// </summary>
        public override void DeleteDirectory(string path)
        {
            try
            {
                Tree.DeleteDirectory(path);
                m_proxy.Api.FilesOperations.DeleteAsync(base.Path + BaiduUtility.s_sPathSeperator + path).Wait();
            }
            catch (Exception e)
            {
                Log.Error("DeleteDirectory");
                Log.Error(e);
                Log.Error(path);
                throw;
            }
        }

        /// <summary>
        /// Does nothing unless SyncDelete is set. Otherwise it removes the file from the tree and,
        /// if a BaiduFile was found there, deletes its absolute remote path and waits for
        /// completion.
        /// </summary>
        public override void DeleteFile(string path)
        {
            if (!SyncDelete) return;

            try
            {
                BaiduFile file = (BaiduFile)TreeRemoveFile(path); ;
                if (file != null)
                    m_proxy.Api.FilesOperations.DeleteAsync(file.AbsolutePathWithName).Wait();
            }
            catch (Exception e)
            {
                Log.Error("DeleteFile");
                Log.Error(e);
                Log.Error(path);
                throw;
            }
        }        
        #endregion
    }

}
