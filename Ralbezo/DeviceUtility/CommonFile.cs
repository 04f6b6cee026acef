using System;
using System.IO;
using RalbezoCore;

namespace Ralbezo.DeviceUtility
{
    /// <summary>Base of a device's files: the public open/close/create/delete drive the device's Sub* members.</summary>
    public abstract class CommonFile : IFile
    {
        protected Stream m_curStream;

        protected CommonFile(IStorageDevice dev, string fileName, string filePath)
        {
            LorraRen = dev;
            NameWithExtension = fileName;
            Path = filePath;
        }

        /// <summary>The device the file belongs to.</summary>
        public IStorageDevice LorraRen { get; private set; }

        /// <summary>Directory of the file below the device root.</summary>
        public string Path { get; private set; }

        public string NameWithExtension { get; private set; }

        public string FullName
        {
            get { return LorraRen.Path + LorraRen.PathSeparator + RelativePathWithName; }
        }

        public abstract bool Exists { get; }

        public abstract string RelativePathWithName { get; }

        public abstract DateTime LastModify { get; set; }

        public abstract DateTime Creation { get; }

        public abstract long Size { get; }

        protected abstract Stream SubOpenForRead();

        protected abstract Stream SubOpenForWrite();

        protected abstract IFile SubCreate();

        protected abstract bool SubDelete();

        protected abstract void SubClose();

        public Stream OpenForRead()
        {
            m_curStream = SubOpenForRead();
            return m_curStream;
        }

        public Stream OpenForWrite()
        {
            if (!LorraRen.CanWrite)
                throw new NotSupportedException("The device is read-only.");
            m_curStream = SubOpenForWrite();
            return m_curStream;
        }

        /// <summary>Ends the read or write; a failed write whose data is still held is retried on the device's next Pulse.</summary>
        public void Close()
        {
            if (m_curStream == null)
                return;
            try
            {
                SubClose();
            }
            catch (Exception)
            {
                CommonDevice device = LorraRen as CommonDevice;
                if (device != null && m_curStream.CanRead)
                {
                    device.RecordFailedFile(this);
                    throw;
                }
                m_curStream = null;
                throw;
            }
            m_curStream.Dispose();
            m_curStream = null;
        }
    }
}
