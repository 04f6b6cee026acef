using System.Collections.Specialized;
using System.Threading.Tasks;

namespace Spring.Social.Skydrive.Api
{
    /// <summary>
    /// Denotes the option to overwrite file
    /// </summary>
    public enum OverwriteOption
    {
        DoNotOverwrite,
        Overwrite,
        Rename
    }

    public enum SkydriveApiError
    {
        Unknown,

        /// <summary>
        /// Missing/bad parameter in submitted request.
        /// </summary>
        BadParameter,

        /// <summary>
        /// Bad or expired token, or incorrect app key.
        /// </summary>
        NotAuthorized,

        /// <summary>
        /// User doesn't have permission to perform this operation.
        /// </summary>
        OperationNotPermitted,

        /// <summary>
        /// Given path doesn't exist.
        /// </summary>
        PathNotFound,

        /// <summary>
        /// Too many entries in one folder. Metadata platform default limit is 25,000 entries.
        /// </summary>
        TooManyEntries,

        /// <summary>
        /// Bad input parameter: "chunked_encoding" is not supported.
        /// </summary>
        ChunkedEncodingNotSupported,

        /// <summary>
        /// Requested file type cannot have a thumbnail.
        /// </summary>
        ThumbnailNotSupported,

        /// <summary>
        /// Server error (specified error message).
        /// </summary>
        Server,

        /// <summary>
        /// Down for maintenance.
        /// </summary>
        ServerDown,

        /// <summary>
        /// The app is making too many requests and is being rate limited, try again later.
        /// </summary>
        ServerOverloadedOrRateLimitExceeded,

        /// <summary>
        /// User doesn't have enough space to have stored file uploaded.
        /// </summary>
        StorageQuotaExceeded,

        /// <summary>
        /// Requested range not satisfiable due to file being modified in the meantime.
        /// </summary>
        RequestedRangeNotSatisfiable

    }

    /// <summary>
    /// Defines operations for interacting with the Skydrive API.
    /// </summary>
    public interface ISkydrive : IApiBinding
    {
        /// <summary>
        /// Retrieves information about the user’s account.
        /// </summary>
        /// <returns>An asynchronous task with the user's profile data as return value</returns>
        Task<Entry> GetUserProfileAsync();

        /// <summary>
        /// Gets one or more resources. Each requested resource is identified by an ID.
        /// To which operations can this be applied: "GET /{object-id}/{*picture | cover_photo}

        /// </summary>
        /// <param name="id">id of file or folder to retrieve.  the 'root' is an alias to get information about the user's root folder. (see https://apis.live.net/v5.0/root)</param>
        /// <returns>An asynchronous task with data about the resource as return value</returns>
        Task<Entry> GetAsync(string id);

        /// <summary>
        /// Lists files in a folder.
        /// To which operations can this be applied: GET /{folder-id}/files
        /// </summary>
        /// <param name="id">id of file or folder to retrieve.  the 'root' is an alias to get information about the user's root folder. (see https://apis.live.net/v5.0/root</param>
        /// <returns>An asynchronous task with a list of the requested resources as return value</returns>
        Task<Entry> GetFilesAsync(string id);

        /// <summary>
        /// Downloads the content of an item.
        /// To which operations can this be applied: /{file-id}/content
        /// </summary>
        /// <param name="id">Id of file you want to download</param>
        /// <returns>Return file content </returns>
        Task<SkydriveFileContent> DownloadAsync(string id);

        /// <summary>
        /// Downloads the content of an item.
        /// To which operations can this be applied: /{file-id}/content
        /// </summary>
        /// <param name="id">Id of file you want to download</param>
        /// <param name="cancellationToken">CancellationToken for this request.</param>
        /// <returns>An asynchronous task with file content as return value</returns>
        Task<SkydriveFileContent> DownloadAsync(string id, System.Threading.CancellationToken cancellationToken);

        /// <summary>
        /// Downloads parts of a file (SkyDrive Personal only) uses the http request header "Content-Range"
        /// example below Bytes: First Byte = 0-indexed first byte in the file; Last byte = 0-indexed last byte to send. For example, to retrieve a file in 5 equal parts:
        /// Note: range is only supported in SkyDrive Personal. So the following range: headers['Content-Range'] = 'bytes={first-byte}-{last-byte}'
        /// </summary>
        /// <param name="path">Path of file to download</param>
        /// <param name="startOffset">Where in the file will we start to download</param>
        /// <param name="length">How many bytes will we retrieve</param>
        /// <returns>An asynchronous task with file content as return value</returns>
        Task<SkydriveFileContent> DownloadPartialFileAsync(string path, long startOffset, long length);

        /// <summary>
        /// Downloads parts of a file (SkyDrive Personal only) uses the http request header "Content-Range"
        /// example below Bytes: First Byte = 0-indexed first byte in the file; Last byte = 0-indexed last byte to send. For example, to retrieve a file in 5 equal parts:
        /// Note: range is only supported in SkyDrive Personal. So the following range: headers['Content-Range'] = 'bytes={first-byte}-{last-byte}'
        /// </summary>
        /// <param name="path">Path of file to download</param>
        /// <param name="startOffset">Where in the file will we start to download</param>
        /// <param name="length">How many bytes will we retrieve</param>
        /// <param name="cancellationToken">CancellationToken for this request.</param>
        /// <returns>An asynchronous task with file content as return value</returns>
        Task<SkydriveFileContent> DownloadPartialFileAsync(string path, long startOffset, long length, System.Threading.CancellationToken cancellationToken);

        /// <summary>
        /// Moves a file or folder to a new location.
        /// To which operations can this be applied: /{source-object-id}/ 
        /// </summary>
        /// <param name="fromPath">Path of the file or folder to move</param>
        /// <param name="toPath">The destination path of the file or folder to move</param>
        /// <returns>An asynchronous task with the response metadata as return value.</returns>
        Task<Entry> MoveAsync(string fromPath, string toPath);


        /// <summary>
        /// Deletes a resource, such as an album or a photo. If you delete an album, all the photos in the album are also deleted. Note that this delete is permanent and cannot be undone.
        /// To which operations can this be applied: DELETE /{object-id}
        /// </summary>
        /// <param name="id">Id of the resource to delete.</param>
        /// <returns>An asynchronous task</returns>
        Task DeleteAsync(string id);

        /// <summary>
        /// Upload a file to id, key is file name.
        /// </summary>
        /// <param name="stream">File stream that will be uploaded</param>
        /// <param name="fileName">Filename that will be assigned to the uploaded file</param>
        /// <param name="id">Id of the folder to upload the file to</param>
        /// <param name="overwrite">Flag to overwrite the filename in case there already is a file with that exact name</param>
        /// <returns>An asynchronous task with metadata of the uploaded file as return value</returns>
        Task<Entry> UploadAsync(System.IO.Stream stream, string fileName, string id, OverwriteOption overwrite);

        /// <summary>
        /// Upload a file to id <c>id</c>, key is file name. 
        /// </summary>
        /// <param name="stream">File stream that will be uploaded</param>
        /// <param name="fileName">Filename that will be assigned to the uploaded file</param>
        /// <param name="id">Id of the folder to upload the file to</param>
        /// <param name="overwrite">Flag to overwrite the filename in case there already is a file with that exact name</param>
        /// <param name="cancellationToken">CancellationToken for this request.</param>
        /// <returns>An asynchronous task with metadata of the uploaded file as return value</returns>
        Task<Entry> UploadAsync(System.IO.Stream stream, string fileName, string id, OverwriteOption overwrite, System.Threading.CancellationToken cancellationToken);

        /// <summary>
        /// Upload a file to id <c>id</c>, key is file name. 
        /// This method is NOT converting the stream to byte[] when it posts.  The performance implications of converting the file stream to
        /// byte[] is significant as the memory allocated will often exceed 100MB
        /// </summary>
        /// <param name="stream">File stream that will be uploaded</param>
        /// <param name="fileName">Filename that will be assigned to the uploaded file</param>
        /// <param name="id">Id of the folder to upload the file to</param>
        /// <param name="overwrite">Flag to overwrite the filename in case there already is a file with that exact name</param>
        /// <returns>An asynchronous task with metadata of the uploaded file as return value</returns>
        Task<Entry> UploadAsyncPost(System.IO.FileStream stream, string fileName, string id, OverwriteOption overwrite);

        /// <summary>
        /// Upload a file to id <c>id</c>, key is file name. 
        /// This method is NOT converting the stream to byte[] when it posts.  The performance implications of converting the file stream to
        /// byte[] is significant as the memory allocated will often exceed 100MB
        /// </summary>
        /// <param name="stream">File stream that will be uploaded</param>
        /// <param name="fileName">Filename that will be assigned to the uploaded file</param>
        /// <param name="id">Id of the folder to upload the file to</param>
        /// <param name="overwrite">Flag to overwrite the filename in case there already is a file with that exact name</param>
        /// <param name="cancellationToken">CancellationToken for this request.</param>
        /// <returns>An asynchronous task with metadata of the uploaded file as return value</returns>
        Task<Entry> UploadAsyncPost(System.IO.FileStream stream, string fileName, string id, OverwriteOption overwrite, System.Threading.CancellationToken cancellationToken);

        /// <summary>
        /// Creates a new folder into id: /{folder-id}/
        /// </summary>
        /// <param name="id">Id of the folder to create the new folder into</param>
        /// <param name="name">Name of the folder</param>
        /// <returns>An asynchronous task with metadata of the uploaded file as return value</returns>
        Task<Entry> CreateFolderAsync(string id, string name);

        /// <summary>
        /// Updates the properties of a file or folder.
        /// </summary>
        /// <param name="id">Id of file or folder to update. Path of folder to be created. The path should be absolute to /</param>
        /// <param name="param">NameValueCollection (in JSON encoding) specifying the properties of the file or folder to update</param>
        /// <returns>An asynchronous task with metadata of the folder as return value</returns>
        Task<Entry> UpdateAsync(string id, NameValueCollection param);

        /// <summary>
        /// Updates the properties of a file or folder.
        /// </summary>
        /// <param name="id">Id of file or folder to update. Path of folder to be created. The path should be absolute to /</param>
        /// <param name="param">NameValueCollection (in JSON encoding) specifying the properties of the file or folder to update</param>
        /// <param name="cancellationToken">CancellationToken for this request.</param>
        /// <returns>An asynchronous task with metadata of the folder as return value</returns>
        Task<Entry> UpdateAsync(string id, NameValueCollection param, System.Threading.CancellationToken cancellationToken);
    }
}
