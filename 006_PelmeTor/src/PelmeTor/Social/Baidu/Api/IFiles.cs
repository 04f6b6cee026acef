using System.Collections.Specialized;
using System.IO;
using System.Threading.Tasks;
using Spring.Json;
using Spring.Social.Baidu.Api;

namespace PelmeTor.Social.Baidu.Api
{
    public interface IFiles
    {
        /// <summary>
        /// Uploads a file.
        /// </summary>
        /// <param name="path">The destination path (including filename).</param>
        /// <returns>Returns an entry type, which includes metadata for the uploaded file.</returns>
        Task<JsonObject> UploadAsync(Stream stream, string path, OverwriteOption overwrite);

        /// <summary>
        /// Gets file contents at the specified path.
        /// </summary>
        /// <param name="path">The path to the file you want to retrieve.</param>
        /// <returns>Returns the requested file data.</returns>
        Task<byte[]> DownloadAsync(string path);

        /// <summary>
        /// Creates a new directory.
        /// </summary>
        /// <param name="path">The path to the new folder.</param>
        /// <returns>Returns an entry containing the meatadat for the new directory.</returns>
        Task<JsonObject> CreateAsync(string path);

        /// <summary>
        /// Gets quota information about the user's account.
        /// </summary>
        /// <returns>Returns a JSON object with quota data about the user's account.</returns>
        Task<JsonObject> GetQuotaInfo();

        /// <summary>
        /// Gets a dictionary with metadata for a file or folder.
        /// </summary>
        /// <param name="path">Path to a folder or file, relative to that account's root.</param>
        /// <returns>Returns an entry containing metadata for the specified file or folder.</returns>
        Task<JsonObject> GetFileInfo(string path);

        Task<JsonObject> GetFileInfo(string[] path);

        /// <summary>
        /// Created this cursor in previous call to DeltaAsync, the cursor will be a pointer indicate the client’s state. If this parameter isn’t given, the API call will return all of the current files.
        /// </summary>
        /// <param name="cursor">Return result from previous call. </param>
        /// <returns>Returns an Delta page result</returns>
        Task<JsonObject> DeltaAsync(string cursor);

        Task<JsonObject> ListAsync(string path, string by, string order, string limit);

        Task<JsonObject> MoveAsync(string from, string to);

        Task<JsonObject> MoveAsync(NameValueCollection parameters);

        Task<JsonObject> CopyAsync(string from, string to);

        Task<JsonObject> CopyAsync(NameValueCollection parameters);

        Task<JsonObject> DeleteAsync(string path);

        Task<JsonObject> DeleteAsync(string[] path);

        /// <summary>
        /// Searches directory metadata with name and for files or folders (non-recursively, by default) for a case-insensitive substring match.
        /// </summary>
        /// <param name="path">absolute path at baidu cloud</param>
        /// <param name="keyword">search keyword</param>
        /// <param name="searchAll">search all files recursively.</param>
        Task<JsonObject> SearchAsync(string path, string keyword, bool searchAll = false);
    }
}
