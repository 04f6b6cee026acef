using System;
using System.Collections.Generic;
using System.IO;
using System.Reflection;
using System.Resources;
using System.Windows.Media.Imaging;

namespace ZwRibbonBase
{
    /// <summary>
    /// The ribbon's resources: strings by id from the string table shipped with this library, images
    /// and icons by name from the images shipped with it (a blank placeholder where the art is missing).
    /// Strings come back as string, images and icons as a WPF ImageSource, GetResource2 gives a Bitmap.
    /// </summary>
    public class ZwResourceCenter
    {
        private const string PlaceholderImage = "placeholder";

        // the image names the ribbon asks for
        private static readonly HashSet<string> m_ImageNames = new HashSet<string>(StringComparer.OrdinalIgnoreCase)
        {
            "ZWRC_CELLALIGN", "ZWRC_COLORS", "ZWRC_HELP", "ZWRC_LAYNEW", "ZWRC_LINESTYLE", "ZWRC_LINEWEIGHT", "ZWRC_MaxSize",
            "ZWRC_REFED_ADD", "ZWRC_REFED_DISC", "ZWRC_REFED_RMV", "ZWRC_REFED_SAVE", "ZWRC_RESTORE", "ZWRC_SCRIPT",
            "ZWRC_UCS", "ZWRC_UCSPRE", "ZWRC_UCSVIE", "ZWRC_UCSW",
            "ZWRC_VIEBAC", "ZWRC_VIEBOT", "ZWRC_VIEFRO", "ZWRC_VIELEF", "ZWRC_VIENEI", "ZWRC_VIENWI", "ZWRC_VIERIG",
            "ZWRC_VIESEI", "ZWRC_VIESWI", "ZWRC_VIETOP",
            "ZWRC_VPDOUBLEH", "ZWRC_VPDOUBLEV", "ZWRC_VPFOUREQ", "ZWRC_VPONE", "ZWRC_VPTHREEB", "ZWRC_VPTHREEH",
            "ZWRC_VPTHREEL", "ZWRC_VPTHREER", "ZWRC_VPTHREET", "ZWRC_VPTHREEV",
            "_2d_LineFrame", "_3d_LineFrame", "_3d_Hide", "Flat", "Grouraud", "Flat_Edges", "Gouraud_Edge",
            "ZWRIBBON_16_Restore",
        };

        private readonly ResourceManager m_Strings = new ResourceManager("ZwRibbonBase.Strings", typeof(ZwResourceCenter).Assembly);

        public object GetResource(string sID)
        {
            return GetResource(sID, EnumResourceType.String);
        }

        public object GetResource(string sID, EnumResourceType eType)
        {
            return GetResource(sID, eType, System.Drawing.Size.Empty);
        }

        /// <summary>
        /// A string by id, or an image/icon by name decoded at the given size (Size.Empty: its own size).
        /// Null when the table holds no such id or name.
        /// </summary>
        public object GetResource(string sID, EnumResourceType eType, System.Drawing.Size size)
        {
            if (string.IsNullOrEmpty(sID))
                return null;
            if (eType == EnumResourceType.String)
                return m_Strings.GetString(sID);
            byte[] data = GetImageData(sID);
            return data == null ? null : CreateImageSource(data, size);
        }

        /// <summary>
        /// An image by name as a System.Drawing.Bitmap; null when there is none.
        /// </summary>
        public object GetResource2(string sID, EnumResourceType eType, System.Drawing.Size size)
        {
            if (string.IsNullOrEmpty(sID) || eType == EnumResourceType.String)
                return null;
            byte[] data = GetImageData(sID);
            if (data == null)
                return null;
            System.Drawing.Bitmap bmp = new System.Drawing.Bitmap(new MemoryStream(data));
            if (size.IsEmpty || size == bmp.Size)
                return bmp;
            System.Drawing.Bitmap sized = new System.Drawing.Bitmap(bmp, size);
            bmp.Dispose();
            return sized;
        }

        /// <summary>
        /// The names of the images this centre serves, in name order.
        /// </summary>
        internal static List<string> GetImageNames()
        {
            List<string> names = new List<string>(m_ImageNames);
            names.Sort(StringComparer.OrdinalIgnoreCase);
            return names;
        }

        private static byte[] GetImageData(string sName)
        {
            byte[] data = ReadImage(sName);
            if (data == null && m_ImageNames.Contains(sName))
                data = ReadImage(PlaceholderImage);
            return data;
        }

        private static byte[] ReadImage(string sName)
        {
            Assembly asm = typeof(ZwResourceCenter).Assembly;
            using (Stream s = asm.GetManifestResourceStream("ZwRibbonBase.Images." + sName + ".png"))
            {
                if (s == null)
                    return null;
                byte[] data = new byte[s.Length];
                s.Read(data, 0, data.Length);
                return data;
            }
        }

        private static object CreateImageSource(byte[] data, System.Drawing.Size size)
        {
            BitmapImage image = new BitmapImage();
            image.BeginInit();
            image.StreamSource = new MemoryStream(data);
            image.CacheOption = BitmapCacheOption.OnLoad;
            if (!size.IsEmpty)
            {
                image.DecodePixelWidth = size.Width;
                image.DecodePixelHeight = size.Height;
            }
            image.EndInit();
            image.Freeze();
            return image;
        }
    }
}
