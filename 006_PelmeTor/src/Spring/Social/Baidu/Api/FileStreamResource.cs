using System;
using System.IO;
using Spring.IO;

namespace Spring.Social.Baidu.Api
{
    /// <summary>
    /// Wraps a FileStream as a Spring stream resource whose Uri is built from the stream's name,
    /// captured at construction.
    /// </summary>
    public class FileStreamResource : StreamResource
	{
        private string m_filename;

		public FileStreamResource(FileStream stream) : base(stream)
		{
			m_filename = stream.Name;
		}

		public override Uri Uri
		{
			get
			{
				return new Uri(m_filename);
			}
		}
    }
}
