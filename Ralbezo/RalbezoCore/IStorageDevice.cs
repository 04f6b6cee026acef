using RalbezoCore.File;

namespace RalbezoCore
{
    /// <summary>A storage device as the device manager sees it.</summary>
    public interface IStorageDevice
    {
        /// <summary>Root path of the device on its storage.</summary>
        string Path { get; }

        char PathSeparator { get; }

        bool CanWrite { get; }

        /// <summary>Receives the change events the device raises on Pulse.</summary>
        FileSystemEvent FileEventHandler { get; set; }

        /// <summary>Root of the device's file tree.</summary>
        DirectoryNode RootDirectory { get; }

        bool Connect();

        void Disconnect();

        /// <summary>Polls the storage for changes and raises their events.</summary>
        void Pulse();

        IFile CreateFile(string path);

        IFile GetFile(string path);

        bool HasFile(string path);

        void DeleteFile(string path);

        void DeleteDirectory(string path);
    }
}
