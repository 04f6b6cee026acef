/*
 * Maps one file of the cloud device onto the base file's open, read or write, and close cycle. A
 * read downloads the whole remote file into a temporary stream. A write hands out an empty
 * temporary stream, and SubClose uploads it to the parent folder found through the drive's getSD,
 * replacing any remote file of that name. Each remote call first waits on the drive's shared
 * back-off gate and passes the drive's canceller token. Times and size come from the cached Live
 * object.
 */
using System;
using System.IO;
using RalbezoCore;
using Ralbezo.DeviceUtility;
using Spring.Social.Skydrive.Api;

namespace MeltaTra
{
    /// <summary>
    /// A file of the Skydrive device. A read downloads the file into a temporary file;
    /// a write goes to a temporary file that Close uploads to the parent folder.
    /// </summary>
    public class SkydriveFile : CommonFile
    {
        /// <summary>
        /// Set by SubOpenForWrite and cleared by SubOpenForRead or after an upload succeeds;
        /// SubClose uploads only while it is true.
        /// </summary>
        private bool m_bWrite;

        public SkydriveFile(SkydriveDrive dev, EntryData entryData, string dirName)
            : base(dev, entryData.m_entry.name, dirName.Trim(SkydriveClient.SkydriveProxy.PathSeperator))
        {
            FileEntryData = entryData;
        }

        /// <summary>
        /// Made with no entry, so FileEntry gives an empty Entry whose id is null, and Exists is
        /// false until SubClose stores the uploaded entry.
        /// </summary>
        public SkydriveFile(SkydriveDrive dev, string fileName, string filePath)
            : base(dev, fileName, (filePath ?? String.Empty).Trim(SkydriveClient.SkydriveProxy.PathSeperator))
        {
        }

        public EntryData FileEntryData { get; set; }

        private SkydriveDrive Drive
        {
            get { return LorraRen as SkydriveDrive; }
        }

        private ISkydrive ApiClient
        {
            get { return Drive.m_proxy.ApiClient; }
        }

        private Entry FileEntry
        {
            // With no entry held, a fresh empty Entry is returned, so the getters below read nulls
            // and fall back to MinValue or 0.
            get { return FileEntryData == null ? new Entry() : FileEntryData.m_entry; }
        }

        #region Abstract Property

        public override bool Exists
        {
            get
            {
                if (FileEntry.id == null)
                {
                    return false;
                }

                // Any failure of the request counts as not existing, as does a null answer.
                try
                {
                    Drive.busyExceptionHandle.WaitResource();
                    return ApiClient.GetAsync(FileEntry.id).Result != null;
                }
                catch (Exception)
                {
                    return false;
                }
            }
        }

        public override string RelativePathWithName
        {
            get
            {
                // With Path "a/b" and name "c.txt" this joins "a/b", the device separator and
                // "c.txt"; an empty Path gives just the name.
                return String.IsNullOrEmpty(Path) ?
                    NameWithExtension : (Path + LorraRen.PathSeparator + NameWithExtension);
            }
        }

        public override DateTime LastModify
        {
            get { return FileEntry.updated_time ?? DateTime.MinValue; }
            set { throw new NotSupportedException("Skydrive doesn't support setting the modify time"); }
        }

        public override DateTime Creation
        {
            get { return FileEntry.created_time ?? DateTime.MinValue; }
        }

        public override long Size
        {
            get { return FileEntry.size ?? 0; }
        }

        #endregion

        #region Abstract Method

        protected override Stream SubOpenForRead()
        {
            m_bWrite = false;
            Stream stream = DeviceHelper.GetTempStream();
            Drive.busyExceptionHandle.WaitResource();
            // The whole file is held in memory before it is copied; Result blocks and wraps any
            // failure in an AggregateException.
            byte[] content = ApiClient.DownloadAsync(FileEntry.id, Drive.canceller.Token).Result.Content;
            stream.Write(content, 0, content.Length);
            // Rewinds so the caller reads from the start.
            stream.Seek(0, SeekOrigin.Begin);
            return stream;
        }

        protected override Stream SubOpenForWrite()
        {
            m_bWrite = true;
            return DeviceHelper.GetTempStream();
        }

        protected override IFile SubCreate()
        {
            throw new NotSupportedException("Unavailable Function!");
        }

        protected override bool SubDelete()
        {
            throw new NotSupportedException("Unavailable Function!");
        }

        /// <summary>Uploads what was written (replacing the remote file), then drops the temporary file.</summary>
        protected override void SubClose()
        {
            FileStream tempFile = m_curStream as FileStream;
            try
            {
                if (!m_bWrite)
                {
                    return;
                }

                // Rewinds so the upload sends everything written, not what follows the write
                // position.
                m_curStream.Seek(0, SeekOrigin.Begin);
                // The parent folder's entry supplies the folder id that the upload targets.
                EntryData parentEntry = Drive.getSD(Path);
                Drive.busyExceptionHandle.WaitResource();
                FileEntryData = new EntryData(ApiClient.UploadAsync(m_curStream, NameWithExtension, parentEntry.m_entry.id,
                    OverwriteOption.Overwrite, Drive.canceller.Token).Result);
                m_bWrite = false;
            }
            finally
            {
                // Runs after reads and failed uploads too, so a FileStream's temporary file is
                // removed in every case.
                if (tempFile != null)
                {
                    tempFile.Close();
                    System.IO.File.Delete(tempFile.Name);
                }
            }
        }

        #endregion
    }
}
