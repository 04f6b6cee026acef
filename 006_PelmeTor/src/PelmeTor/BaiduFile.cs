/*
 * Represents one remote file of the device as a CommonFile whose metadata is the JSON held in
 * Data. Timestamps and size are read from that JSON, and reads download the whole file into a
 * temporary stream. Writes go to a temporary stream that SubClose uploads, overwriting the remote
 * file, when enough quota is free; the temporary file is then closed and deleted. The API is
 * reached through the owning BaiduDevice's m_proxy, so that device must be connected.
 */
using Common.Logging;
using Spring.Json;
using Spring.Social.Baidu.Api;
using RalbezoCore;
using RalbezoCore.Device;
using RalbezoCore.File;
using Ralbezo.DeviceUtility;
using System;
using System.IO;
using TelneTo;

namespace PelmeTor
{
    public class BaiduFile : CommonFile
    {
        private static readonly ILog Log = LogManager.GetLogger(typeof(BaiduFile));
        public BaiduFile(IStorageDevice dev, string fileName, string filePath) : base(dev, fileName, filePath) { }

        /// <summary>
        /// Raw metadata: either a single file object or a response whose list field holds the file
        /// as its first element. DataItems hides that difference.
        /// </summary>
        public JsonObject Data { get; set; }

        /// <summary>
        /// Set by SubOpenForWrite and cleared by SubOpenForRead after it reuses that method.
        /// SubClose uploads only when this flag is set or Data is null.
        /// </summary>
        private bool m_bOpenForWrite;

        /// <summary>
        /// Casts the owning device, so a BaiduFile works only under a BaiduDevice. The value is
        /// null while that device is disconnected.
        /// </summary>
        DeviceConfigContract Proxy 
        { 
            get 
            {
                return (LorraRen as BaiduDevice).m_proxy;
            } 
        }

        /// <summary>
        /// Returns Data itself when there is no list field, otherwise the first element of that
        /// list.
        /// </summary>
        public JsonValue DataItems
        {
            get
            {
                if (Data == null || !Data.ContainsName(BaiduUtility.s_sList))
                    return Data;

                return Data.GetValue<System.Collections.Generic.List<JsonValue>>(BaiduUtility.s_sList)[0];
            }
        }

        #region Abstract Property
        /// <summary>
        /// Refreshes Data from the drive using the path in the current metadata and reports true.
        /// Any exception gives false and leaves Data as it was.
        /// </summary>
        public override bool Exists
        {
            get
            {
                try
                {
                    Data = Proxy.Api.FilesOperations.GetFileInfo( DataItems.GetValue<string>(BaiduUtility.s_sFilePath)).Result;
                    return true;
                }
                catch (Exception)
                {
                }
                return false;
            }
        }

        /// <summary>
        /// Device Path plus separator plus the relative path, so Path /apps/x with a/b.txt gives
        /// /apps/x/a/b.txt. Download, upload and DeleteFile all address the file by this value.
        /// </summary>
        public string AbsolutePathWithName 
        {
            get 
            {
                return base.LorraRen.Path + BaiduUtility.s_sPathSeperator + RelativePathWithName;
            }
        }

        public override string RelativePathWithName
        {
            get
            {
                // A file at the root has an empty Path, so it is just its name with extension.
                return string.IsNullOrEmpty(Path) ?
                    NameWithExtension : (Path + BaiduUtility.s_sPathSeperator + NameWithExtension);
            }
        }

        public override DateTime LastModify
        {
            get 
            {
                // Missing metadata or a missing modify time gives DateTime.MinValue. Any remote
                // timestamp then counts as newer in the device's delta comparison.
                if (DataItems == null || !DataItems.ContainsName(BaiduUtility.s_sFileModifyTime)) return DateTime.MinValue;
                return BaiduUtility.GetDateTime(DataItems.GetValue<int>(BaiduUtility.s_sFileModifyTime));
            }
            set 
            {
                throw new NotSupportedException("Baidu Pan don't support set modify time");
            }
        }

        public override DateTime Creation
        {
            get 
            {
                if (DataItems == null || !DataItems.ContainsName(BaiduUtility.s_sFileCreateTime)) return DateTime.MinValue;
                return BaiduUtility.GetDateTime(DataItems.GetValue<int>(BaiduUtility.s_sFileCreateTime));
            }
        }
        #endregion

        #region Abstract Method

        /// <summary>
        /// Reuses SubOpenForWrite to get a temporary stream, then clears the write flag so that
        /// closing after a read does not upload. The whole file is downloaded into memory, written
        /// to the stream and rewound before it is returned.
        /// </summary>
        protected override Stream SubOpenForRead()
        {
            m_curStream = SubOpenForWrite();
            m_bOpenForWrite = false;
            try
            {
                byte[] content = Proxy.Api.FilesOperations.DownloadAsync(AbsolutePathWithName).Result;
                m_curStream.Write(content, 0, content.Length);
                m_curStream.Seek(0, SeekOrigin.Begin);
            }
            catch (Exception e)
            {
                Log.Error("SubOpenForRead");
                Log.Error(e);
                Log.Error(AbsolutePathWithName);
                throw;
            }
            return m_curStream;
        }

        protected override Stream SubOpenForWrite()
        {
            m_bOpenForWrite = true;
            return DeviceHelper.GetTempStream();
        }

        protected override IFile SubCreate()
        {
            throw new NotSupportedException("Unavailable Function!");
        }
        protected override Boolean SubDelete()
        {
            throw new NotSupportedException("Unavailable Function!");
        }

        /// <summary>
        /// Uploads only a non-empty, readable stream that was opened for writing or whose file has
        /// no metadata yet. Free space is quota minus used, so a 10 MB stream with 8 MB free
        /// returns without uploading. The upload overwrites the remote file, and its response
        /// becomes the new Data. Every failure is logged with the path and rethrown.
        /// </summary>
        protected override void SubClose()
        {
            try
            {
                try
                {
                    if (m_curStream == null || m_curStream.Length <= 0 || !m_curStream.CanRead) return;

                    if (Data != null && !m_bOpenForWrite) return;

                    if (m_curStream.CanSeek)
                        m_curStream.Seek(0, SeekOrigin.Begin);

                    try
                    {
                        JsonObject quota = Proxy.Api.FilesOperations.GetQuotaInfo().Result;
                        long remain = quota.GetValue<long>("quota") - quota.GetValue<long>("used");
                        if (remain < m_curStream.Length)
                        {
                            return;
                        }

                        try
                        {
                            Data = Proxy.Api.FilesOperations.UploadAsync(m_curStream, AbsolutePathWithName,OverwriteOption.Overwrite).Result;
                        }
                        catch (Exception e)
                        {
                            Log.Error("SubClose");
                            Log.Error(e);
                            Log.Error(AbsolutePathWithName);
                            throw;
                        }
                    }
                    catch (Exception e)
                    {
                        Log.Error("SubClose");
                        Log.Error(e);
                        Log.Error(AbsolutePathWithName);
                        throw;
                    }
                }
                catch (OperationCanceledException e)
                {
                    Log.Error("SubClose");
                    Log.Error(e);
                    Log.Error(AbsolutePathWithName);
                    throw;
                }
                catch (Exception e)
                {
                    Log.Error("SubClose");
                    Log.Error(e);
                    Log.Error(AbsolutePathWithName);
                    throw;
                }
            }
            finally
            {
                // Runs on every path, including the early returns. Only a FileStream temporary is
                // closed and its file deleted; other stream types are left as they are.
                if (m_curStream as FileStream is FileStream)
                {
                    FileStream fs = m_curStream as FileStream;
                    fs.Close();
                    if (System.IO.File.Exists(fs.Name))
                        System.IO.File.Delete(fs.Name);
                }
            }
        }

        /// <summary>
        /// Reads size from the metadata. It gives 0, and logs an error, when the metadata or its
        /// size field is missing or the size is zero.
        /// </summary>
        public override long Size
        {
            get
            {
                long size = 0;
                if (DataItems == null)
                    size = 0;
                else if (DataItems.ContainsName("size"))
                    size = DataItems.GetValue<long>("size");
                if (size == 0)
                {
                    Log.ErrorFormat("file {0} size is 0", this.FullName);
                }
                return size;
            }
        }
        #endregion
    }


}
