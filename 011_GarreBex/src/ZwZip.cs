/*
 * Packs the files lying directly in a folder into a zip archive, and unpacks an archive into a
 * folder, both through SharpZipLib streams. Compress stores entries by file name only, at the
 * highest compression level. Without an archive name, it places "<folder>.CUIX" beside the folder.
 * UnCompress writes each entry into the target folder by file name alone. Both methods report
 * failure as false rather than throwing.
 */
using System;

using ZwRibbonBase;
using ICSharpCode.SharpZipLib.Zip;
using System.IO;

namespace GarreBex
{
    public class ZwZip : IZip
    {
        /// <summary>
        /// 压缩文件
        /// </summary>
        /// <param name="sTartgetPath">要压缩的目标路径（里面包含了所有要压缩的文件）</param>
        /// <param name="sCompressName">压缩文件名，如果为空，则在目标文件的同级目录组建同名文件压缩包</param>
        /// <returns></returns>
        public bool Compress(string sTartgetPath, string sCompressName)
        {
            // Null or empty paths and missing folders return false before any archive is created.
            if (string.Empty == sTartgetPath || sTartgetPath == null)
            {
                return false;
            }

            if (!Directory.Exists(sTartgetPath))
            {
                return false;
            }


            #region 设置压缩包
            string sZipFile = sCompressName;
            if (string.Empty == sCompressName ||
                sCompressName == null)
            {
                // A trailing backslash is dropped first, so out\menu\ gives out\menu.CUIX, beside
                // the folder rather than inside it.
                sZipFile = sTartgetPath;
                if (sTartgetPath.EndsWith("\\"))
                {
                    sZipFile = sTartgetPath.Substring(0, sTartgetPath.Length - 1);
                }

                sZipFile = sZipFile + ".CUIX";
            }

            #endregion


            try
            {
                // Only files directly in the folder are listed. Subfolders and their contents are
                // not archived.
                string[] arrPath = Directory.GetFiles(sTartgetPath);

                using (ZipOutputStream s = new ZipOutputStream(File.Create(sZipFile)))
                {

                    s.SetLevel(9);

                    byte[] buffer = new byte[4096];
                    foreach (string file in arrPath)
                    {
                        // Each entry is named by file name only and stamped with the current time.
                        ZipEntry entry = new ZipEntry(Path.GetFileName(file));
                        entry.DateTime = DateTime.Now;
                        s.PutNextEntry(entry);

                        using (FileStream fs = File.OpenRead(file))
                        {

                            int sourceBytes;
                            // Copies in 4096-byte chunks until Read returns 0. The final
                            // zero-length Write adds nothing.
                            do
                            {
                                sourceBytes = fs.Read(buffer, 0, buffer.Length);
                                s.Write(buffer, 0, sourceBytes);

                            } while (sourceBytes > 0);
                        }



                    }
                    s.Finish();
                    s.Close();
                }
            }
            catch (Exception)
            {
                // Any I/O or zip error, even part-way through, returns false. The archive file
                // already created by File.Create is not removed here.
                return false;  
            }
            return true;
        }


        /// <summary>
        /// 解压 CUIX 压缩文件
        /// </summary>
        /// <param name="sSource">源压缩文件路径</param>
        /// <param name="sTartgetPath">要解压到的目标路径</param>
        /// <returns></returns>
        public bool UnCompress(string sSource, string sTartgetPath)
        {
            if (!File.Exists(sSource))
            {
                return false;
            }
            try
            {
                // CreateDirectory also creates any missing parent folders.
                if (!Directory.Exists(sTartgetPath))
                {
                    Directory.CreateDirectory(sTartgetPath);
                }

                using (ZipInputStream s = new ZipInputStream(File.OpenRead(sSource)))
                {

                    ZipEntry theEntry;
                    while ((theEntry = s.GetNextEntry()) != null)
                    {
                        // A failure on one entry is ignored, and extraction moves on to the next
                        // entry.
                        try
                        {
                            string directoryName = Path.GetDirectoryName(theEntry.Name);
                            string fileName = Path.GetFileName(theEntry.Name);
                            // Directory entries have an empty file name and are skipped. For the
                            // others the folder part is dropped, so same-named files from
                            // different folders overwrite one another.
                            if (fileName != string.Empty)
                            {
                                using (FileStream streamWriter = File.Create(sTartgetPath + "\\" + fileName))
                                {

                                    int size = 2048;
                                    byte[] data = new byte[2048];
                                    while (true)
                                    {
                                        // Read returns bytes of the current entry only and 0 at
                                        // its end, which stops this entry's copy.
                                        size = s.Read(data, 0, data.Length);
                                        if (size > 0)
                                        {
                                            streamWriter.Write(data, 0, size);
                                        }
                                        else
                                        {
                                            break;
                                        }
                                    }
                                }
                            }
                        }
                        catch
                        {
                        }
                    }
                }
            }
            catch (Exception)
            {
                // Errors opening the archive or creating the folder return false.
                return false;
            }
            return true;
        }
    }
}
