/*
 * Splits a path at its last '/' into a directory and a name, or takes both parts directly, and
 * FullPath joins them again with '/'.
 */
using System;

namespace PelmeTor
{
    public class PathObject
    {
        private string m_dir;
        private string m_name;

        public PathObject(string path)
        {
            Initialize(path);
        }

        public PathObject(string dir, string name)
        {
            m_dir = dir;
            m_name = name;
        }

        private void Initialize(string path)
        {
            // "/apps/a/b.txt" gives dir "/apps/a" and name "b.txt". With no separator the dir is
            // empty, so FullPath later returns "/name". A trailing '/' leaves the name empty, and
            // a null path throws.
            int index = path.LastIndexOf(s_sperater);
            if (index < 0)
            {
                m_dir = string.Empty;
                m_name = path;
                return;
            }

            m_dir = path.Substring(0, index);
            m_name = path.Substring(index + 1);
        }

        public string Directory
        {
            get
            {
                return m_dir;
            }
        }

        public string Name
        {
            get 
            {
                return m_name;
            }
        }

        public string FullPath
        {
            get
            {
                return Directory + s_sperater + Name;
            }
        }

        private static readonly string s_sperater = BaiduUtility.s_sPathSeperator;
    }
}
