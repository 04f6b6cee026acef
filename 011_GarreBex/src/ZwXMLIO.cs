/*
 * Loads an XML file into a private document and keeps its root element. Loading counts as
 * successful only when a root element exists.
 */
using System;
using System.Xml;

namespace GarreBex
{
    /// <summary>
    /// XML对象
    /// </summary>
    public class ZwXMLIO
    {
        /// <summary>
        /// 加载XML 对像
        /// </summary>
        /// <param name="sFile"></param>
        /// <returns></returns>
        public bool LoadFile(string sFile)
        {
            bool ibool = false;
            // A null or empty path returns false without touching the document.
            if (string.IsNullOrEmpty(sFile))
            {
                return ibool;
            }
            // Any exception from reading or parsing is caught, and the method returns false
            // instead of throwing.
            try
            {
                m_doc.Load(sFile);
                m_pRoot = m_doc.DocumentElement;
                if (m_pRoot != null)
                {
                    ibool = true;
                }
            }
            catch (Exception)
            {


            }
            return ibool;
        }

        /// <summary>
        /// 根节点
        /// </summary>
        private XmlElement m_pRoot = null;
        /// <summary>
        /// 文档对像
        /// </summary>
        private XmlDocument m_doc = new XmlDocument();

    }
}
