/*
 * An in-memory tree of file and directory nodes. Each DirectoryNode keeps its children in a
 * case-insensitive dictionary, locked per directory. FileTree resolves a path by splitting it on
 * PathSeparator and walking down from the root one name at a time. Directory creation and file
 * insertion are done by callers through AddSubNode.
 */
using System;
using System.Collections.Generic;
using System.Linq;

namespace RalbezoCore.File
{
    /// <summary>
    /// None is what TreeGetNodeType reports for an absent path on a device that keeps only its top
    /// directory.
    /// </summary>
    public enum NodeType
    {
        None,
        File,
        Directory
    }

    public abstract class FileSystemNode
    {
        protected FileSystemNode(DirectoryNode parent, string name)
        {
            Parent = parent;
            Name = name;
        }

        /// <summary>
        /// The setter is internal so that AddSubNode can attach a node to its new directory.
        /// </summary>
        public DirectoryNode Parent { get; internal set; }

        public string Name { get; private set; }

        public abstract bool IsFile { get; }

        public bool IsRoot { get { return Parent == null; } }
    }

    public class FileNode : FileSystemNode
    {
        /// <summary>
        /// The node's name is fixed from the file's NameWithExtension when the node is made.
        /// </summary>
        public FileNode(DirectoryNode parent, IFile file) : base(parent, file.NameWithExtension)
        {
            FileObject = file;
        }

        public IFile FileObject { get; private set; }

        public override bool IsFile { get { return true; } }
    }

    public class DirectoryNode : FileSystemNode
    {
        /// <summary>
        /// OrdinalIgnoreCase makes "Doc.TXT" and "doc.txt" the same key, so adding one replaces the
        /// other.
        /// </summary>
        private readonly Dictionary<string, FileSystemNode> m_subNodes = new Dictionary<string, FileSystemNode>(StringComparer.OrdinalIgnoreCase);

        public DirectoryNode(DirectoryNode parent, string name) : base(parent, name) { }

        /// <summary>The storage's own object for this directory.</summary>
        public object DirectoryObject { get; set; }

        /// <summary>Sub nodes by name (names compare case-insensitively).</summary>
        public IDictionary<string, FileSystemNode> SubNodes { get { return m_subNodes; } }

        public override bool IsFile { get { return false; } }

        public FileSystemNode GetSubNode(string name)
        {
            lock (m_subNodes)
            {
                FileSystemNode node;
                return m_subNodes.TryGetValue(name, out node) ? node : null;
            }
        }

        /// <summary>A snapshot of the sub nodes: the tree may change while it is walked.</summary>
        public IEnumerable<FileSystemNode> GetSubNodes()
        {
            lock (m_subNodes)
            {
                return m_subNodes.Values.ToList();
            }
        }

        /// <summary>Adds the node, replacing one of the same name.</summary>
        public void AddSubNode(FileSystemNode node)
        {
            lock (m_subNodes)
            {
                node.Parent = this;
                m_subNodes[node.Name] = node;
            }
        }

        internal void RemoveSubNode(string name)
        {
            lock (m_subNodes)
            {
                // Removing a name that is not present does nothing.
                m_subNodes.Remove(name);
            }
        }

        internal void Clear()
        {
            lock (m_subNodes)
            {
                m_subNodes.Clear();
            }
        }
    }

    /// <summary>In-memory mirror of a device's directories and files; paths are relative to the root.</summary>
    public class FileTree
    {
        private readonly DirectoryNode m_root;

        public FileTree(string rootName)
        {
            m_root = new DirectoryNode(null, rootName);
            // A default only; CommonDevice's TreeCreate overwrites it with the device's separator
            // right after construction.
            PathSeparator = '/';
        }

        public char PathSeparator { get; set; }

        /// <summary>The directory at the path; an empty path is the root.</summary>
        public DirectoryNode FindDirectory(string path)
        {
            // A path that ends on a file gives null here, because the cast fails.
            return FindNode(path) as DirectoryNode;
        }

        public FileSystemNode FindNode(string path)
        {
            FileSystemNode node = m_root;
            if (string.IsNullOrEmpty(path))
                return node;
            // Empty pieces are dropped, so "/docs//a.txt" walks the same way as "docs/a.txt":
            // root, then docs, then a.txt.
            foreach (string name in path.Split(new[] { PathSeparator }, StringSplitOptions.RemoveEmptyEntries))
            {
                DirectoryNode dir = node as DirectoryNode;
                // A file met before the last name ends the walk with null, as in "a.txt/b".
                node = dir == null ? null : dir.GetSubNode(name);
                if (node == null)
                    return null;
            }
            return node;
        }

        /// <summary>Removes the directory and all below it; for the root, empties the tree.</summary>
        public void DeleteDirectory(string path)
        {
            DirectoryNode dir = FindDirectory(path);
            if (dir == null)
                return;
            // The root has no parent to be removed from, so only its contents are cleared and the
            // root node itself stays.
            if (dir.IsRoot)
                dir.Clear();
            else
                dir.Parent.RemoveSubNode(dir.Name);
        }

        /// <summary>
        /// Empties the tree but keeps the root node and its name.
        /// </summary>
        public void Clear()
        {
            m_root.Clear();
        }
    }
}
