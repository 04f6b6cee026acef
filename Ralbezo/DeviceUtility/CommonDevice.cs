using System;
using System.Collections.Generic;
using System.Threading;
using RalbezoCore;
using RalbezoCore.File;

namespace Ralbezo.DeviceUtility
{
    /// <summary>
    /// Base of the storage devices: settings, the file tree mirror and its helpers, the extension filter,
    /// the event queue and the retry of failed writes. A device fills in the storage calls.
    /// </summary>
    public abstract class CommonDevice : IStorageDevice, IDisposable
    {
        protected string _appTokenPath;
        protected string _userTokenPath;

        private readonly FileTree m_tree;
        private readonly bool m_bTopDirOnly;
        private readonly bool m_bCanWrite;
        private readonly FileSystemEventQueue m_eventQueue = new FileSystemEventQueue();
        private readonly List<CommonFile> m_failedFiles = new List<CommonFile>();
        private CancellationTokenSource m_canceller = new CancellationTokenSource();

        protected CommonDevice(string id, string name, string path, string desc, string[] exts, bool bIgnore,
            bool bTopDirOnly, bool bCanWrite, bool bSyncDelete, string appTokenFilePath, string userTokenFilePath)
        {
            Path = path;
            Extensions = exts;
            IgnoreExtension = bIgnore;
            SyncDelete = bSyncDelete;
            m_bTopDirOnly = bTopDirOnly;
            m_bCanWrite = bCanWrite;
            _appTokenPath = appTokenFilePath;
            _userTokenPath = userTokenFilePath;
            m_tree = TreeCreate(path);
        }

        #region settings

        public string Path { get; private set; }

        /// <summary>File extensions (without dot) the filter names.</summary>
        public string[] Extensions { get; private set; }

        /// <summary>True: the named extensions are left out; false: only they are kept.</summary>
        public bool IgnoreExtension { get; private set; }

        /// <summary>Whether deletes are carried to the storage.</summary>
        public bool SyncDelete { get; private set; }

        public bool CanWrite { get { return m_bCanWrite && SubCanWrite; } }

        #endregion

        #region members a device fills in or overrides

        public abstract char PathSeparator { get; }

        public abstract bool IsConnected { get; }

        public abstract bool Connect();

        public abstract void Disconnect();

        public abstract void Pulse();

        protected abstract string GetFileName(string path);

        protected abstract string GetDirectoryName(string path);

        protected abstract IFile CreateFileObject(string filename, string filePath);

        public abstract void DeleteDirectory(string path);

        public abstract void DeleteFile(string path);

        public virtual FileSystemEvent FileEventHandler { get; set; }

        protected virtual bool SubCanWrite { get { return true; } }

        public virtual bool CanRead { get { return true; } }

        /// <summary>Size of the storage; unknown here, so unlimited.</summary>
        public virtual long Capability { get { return long.MaxValue; } }

        public virtual long AvailableSpace { get { return long.MaxValue; } }

        public virtual bool CanRiseEnvent { get { return true; } }

        public virtual object CancellerObject { get { return m_canceller; } }

        public virtual void CancelAllFileSystemOperation()
        {
            m_canceller.Cancel();
        }

        public virtual void DeleteFile(IFile file)
        {
            DeleteFile(file.RelativePathWithName);
        }

        /// <summary>Moves a file into another directory of the tree.</summary>
        public virtual IFile MoveFile(string orgPath, string destPath)
        {
            IFile file = TreeRemoveFile(orgPath);
            if (file == null)
                return null;
            return TreeCreateFile(CreateFileObject(file.NameWithExtension, destPath));
        }

        /// <summary>Moves a directory, with all below it, to another path of the tree.</summary>
        public virtual void MoveDirectory(string orgPath, string destPath)
        {
            DirectoryNode org = Tree.FindDirectory(orgPath);
            if (org == null || org.IsRoot)
                return;
            TreeCreateDirectory(destPath);
            foreach (FileSystemNode node in org.GetSubNodes())
            {
                string from = orgPath + PathSeparator + node.Name;
                string to = destPath + PathSeparator + node.Name;
                if (node.IsFile)
                    MoveFile(from, destPath);
                else
                    MoveDirectory(from, to);
            }
            TreeRemovePath(orgPath);
        }

        public virtual bool HasFile(string path)
        {
            return TreeHasFile(path);
        }

        public virtual IFile GetFile(string path)
        {
            return TreeFindFile(path);
        }

        /// <summary>The file at the path; a new file object in the tree when there is none.</summary>
        public virtual IFile CreateFile(string path)
        {
            return TreeFindFile(path) ?? TreeCreateFile(path);
        }

        #endregion

        #region file tree

        protected virtual FileTree Tree
        {
            get { return m_tree; }
        }

        public DirectoryNode RootDirectory
        {
            get { return Tree == null ? null : Tree.FindDirectory(null); }
        }

        /// <summary>A new tree whose root carries the device path as its name.</summary>
        protected FileTree TreeCreate(string path)
        {
            FileTree tree = new FileTree(path);
            tree.PathSeparator = PathSeparator;
            return tree;
        }

        /// <summary>The directory at the path, made with its parents where missing; null where a file stands in the way.</summary>
        protected DirectoryNode TreeCreateDirectory(string path)
        {
            DirectoryNode dir = Tree.FindDirectory(null);
            if (string.IsNullOrEmpty(path))
                return dir;
            foreach (string name in path.Split(new[] { PathSeparator }, StringSplitOptions.RemoveEmptyEntries))
            {
                FileSystemNode node = dir.GetSubNode(name);
                if (node == null)
                {
                    node = new DirectoryNode(dir, name);
                    dir.AddSubNode(node);
                }
                dir = node as DirectoryNode;
                if (dir == null)
                    return null;
            }
            return dir;
        }

        /// <summary>Puts the file into the tree; null when the device's rules refuse it.</summary>
        protected IFile TreeCreateFile(IFile file)
        {
            if (file == null || !IsThisTheFileTypeICare(file.NameWithExtension))
                return null;
            string dirPath = GetDirectoryName(file.RelativePathWithName);
            if (m_bTopDirOnly && !string.IsNullOrEmpty(dirPath))
                return null;
            DirectoryNode dir = TreeCreateDirectory(dirPath);
            if (dir == null)
                return null;
            dir.AddSubNode(new FileNode(dir, file));
            return file;
        }

        protected IFile TreeCreateFile(string path)
        {
            return TreeCreateFile(CreateFileObject(GetFileName(path), GetDirectoryName(path)));
        }

        /// <summary>Takes the file out of the tree and returns it (null when there is none).</summary>
        protected IFile TreeRemoveFile(string path)
        {
            FileNode node = Tree.FindNode(path) as FileNode;
            if (node == null)
                return null;
            node.Parent.RemoveSubNode(node.Name);
            return node.FileObject;
        }

        protected IFile TreeRemoveFile(IFile file)
        {
            return TreeRemoveFile(file.RelativePathWithName);
        }

        /// <summary>Takes the file or directory (with all below it) out of the tree.</summary>
        protected void TreeRemovePath(string path)
        {
            FileSystemNode node = Tree.FindNode(path);
            if (node != null && !node.IsRoot)
                node.Parent.RemoveSubNode(node.Name);
        }

        protected bool TreeHasFile(string path)
        {
            return Tree.FindNode(path) is FileNode;
        }

        protected IFile TreeFindFile(string path)
        {
            FileNode node = Tree.FindNode(path) as FileNode;
            return node == null ? null : node.FileObject;
        }

        /// <summary>What the path may be on this device: what stands there, else a directory unless only the top directory is kept.</summary>
        protected NodeType TreeGetNodeType(string path)
        {
            FileSystemNode node = Tree.FindNode(path);
            if (node != null)
                return node.IsFile ? NodeType.File : NodeType.Directory;
            return m_bTopDirOnly ? NodeType.None : NodeType.Directory;
        }

        #endregion

        /// <summary>The extension filter: files without an extension are never kept.</summary>
        protected bool IsThisTheFileTypeICare(string name)
        {
            if (string.IsNullOrEmpty(name))
                return false;
            int dot = name.LastIndexOf('.');
            if (dot <= 0 || dot >= name.Length - 1)
                return false;
            if (Extensions == null)
                return true;
            string ext = name.Substring(dot + 1);
            foreach (string e in Extensions)
            {
                if (!string.IsNullOrEmpty(e) && e.Equals(ext, StringComparison.CurrentCultureIgnoreCase))
                    return !IgnoreExtension;
            }
            return IgnoreExtension;
        }

        public FileSystemEventQueue EventQueue
        {
            get { return m_eventQueue; }
        }

        internal void RecordFailedFile(CommonFile file)
        {
            lock (m_failedFiles)
            {
                if (!m_failedFiles.Contains(file))
                    m_failedFiles.Add(file);
            }
        }

        /// <summary>Stores again the writes whose Close failed while their data is still held.</summary>
        protected void RetryFailedTasks()
        {
            CommonFile[] files;
            lock (m_failedFiles)
            {
                files = m_failedFiles.ToArray();
                m_failedFiles.Clear();
            }
            foreach (CommonFile file in files)
            {
                try
                {
                    file.Close();
                }
                catch (Exception)
                {
                    // Close has recorded it again if it can still be stored.
                }
            }
        }

        public void Dispose()
        {
            Dispose(true);
            GC.SuppressFinalize(this);
        }

        protected virtual void Dispose(bool disposing)
        {
            if (disposing)
            {
                if (IsConnected)
                    Disconnect();
                m_canceller.Dispose();
            }
        }
    }
}
