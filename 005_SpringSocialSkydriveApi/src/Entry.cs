using System;
using System.Collections.Generic;

namespace Spring.Social.Skydrive.Api
{
    /// <summary>
    /// A Live object (a file, folder, album or the user) as the service returns it.
    /// A folder listing ("GET /{folder-id}/files") carries its items in data, keyed by their names.
    /// </summary>
    public class Entry
    {
        public string id;
        public string name;
        public string type;
        public int? size;
        public DateTime? created_time;
        public DateTime? updated_time;
        public IDictionary<string, Entry> data;

        public Entry()
        {
        }

        /// <summary>An entry with one field set, e.g. new Entry("id", "me/skydrive").</summary>
        public Entry(string name, string value)
        {
            typeof(Entry).GetField(name).SetValue(this, value);
        }
    }

    /// <summary>The content of a downloaded file (or of the part asked for).</summary>
    public class SkydriveFileContent
    {
        public SkydriveFileContent(byte[] content)
        {
            Content = content;
        }

        public byte[] Content { get; private set; }
    }

    /// <summary>An error the service answered; the message is the service's own text.</summary>
    public class SkydriveApiException : Exception
    {
        public SkydriveApiException(string message, SkydriveApiError error)
            : base(message)
        {
            Error = error;
        }

        public SkydriveApiError Error { get; private set; }
    }
}
