using System;
using System.IO;

namespace RalbezoCore
{
    /// <summary>A file of a storage device.</summary>
    public interface IFile
    {
        string NameWithExtension { get; }

        /// <summary>Path below the device root, with the file name.</summary>
        string RelativePathWithName { get; }

        bool Exists { get; }

        long Size { get; }

        DateTime LastModify { get; }

        DateTime Creation { get; }

        Stream OpenForRead();

        Stream OpenForWrite();

        /// <summary>Ends the read or write begun by OpenForRead / OpenForWrite (a write is stored here).</summary>
        void Close();
    }
}
