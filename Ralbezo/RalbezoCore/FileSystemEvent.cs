namespace RalbezoCore
{
    public enum FileSystemEventType
    {
        FileCreate,
        FileModify,
        FileDelete,
        DirCreate,
        DirDelete
    }

    /// <summary>One change of a device's tree.</summary>
    public class FileSystemEventArg
    {
        public FileSystemEventArg(FileSystemEventType eventType, string path)
        {
            EventType = eventType;
            Path = path;
        }

        public FileSystemEventType EventType { get; private set; }

        /// <summary>Relative path of the file or directory.</summary>
        public string Path { get; private set; }
    }

    public delegate void FileSystemEvent(IStorageDevice sender, FileSystemEventArg e);
}
