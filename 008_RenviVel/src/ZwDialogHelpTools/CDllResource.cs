// Stands in for the maker's dialog helper library ZwDialogHelpTools (not part of the project): its loader of
// OEM resource files, the string tables, icons and bitmaps of resource-only DLLs. Files are loaded through
// the Windows loader; where there is none (not Windows), or no file is named, nothing is found.
using System;
using System.Collections.Generic;
using Size = System.Drawing.Size;
using System.IO;
using System.Runtime.InteropServices;
using System.Text;
using System.Windows;
using System.Windows.Interop;
using System.Windows.Media.Imaging;

namespace ZwDialogHelpTools
{
    public enum EnumResourceType
    {
        RT_String,
        RT_Icon,
        RT_Image,
    }

    public class CDllResource
    {
        private const uint LOAD_LIBRARY_AS_DATAFILE = 0x00000002;
        private const uint LOAD_LIBRARY_AS_IMAGE_RESOURCE = 0x00000020;
        private const uint IMAGE_BITMAP = 0;
        private const uint IMAGE_ICON = 1;

        [DllImport("kernel32.dll", CharSet = CharSet.Unicode, SetLastError = true)]
        private static extern IntPtr LoadLibraryEx(string lpFileName, IntPtr hFile, uint dwFlags);

        [DllImport("user32.dll", CharSet = CharSet.Unicode)]
        private static extern int LoadString(IntPtr hInstance, uint uID, StringBuilder lpBuffer, int nBufferMax);

        [DllImport("user32.dll", CharSet = CharSet.Unicode)]
        private static extern IntPtr LoadImage(IntPtr hinst, string lpszName, uint uType, int cxDesired, int cyDesired, uint fuLoad);

        [DllImport("user32.dll")]
        private static extern bool DestroyIcon(IntPtr hIcon);

        [DllImport("gdi32.dll")]
        private static extern bool DeleteObject(IntPtr hObject);

        // The loaded files, searched in the order they were added.
        private readonly List<IntPtr> m_Modules = new List<IntPtr>();

        /// <summary>
        /// Adds a resource file to the files searched; a missing file, or one the platform cannot load, adds nothing.
        /// </summary>
        public void AddResourceFile(string path)
        {
            if (Environment.OSVersion.Platform != PlatformID.Win32NT || String.IsNullOrEmpty(path) || !File.Exists(path))
                return;
            IntPtr module = LoadLibraryEx(path, IntPtr.Zero, LOAD_LIBRARY_AS_DATAFILE | LOAD_LIBRARY_AS_IMAGE_RESOURCE);
            if (module != IntPtr.Zero)
                m_Modules.Add(module);
        }

        /// <summary>
        /// RT_String: the string of the table id "id" (decimal), "" when no file has it.
        /// RT_Icon: the icon named "id" at the size asked, RT_Image: the bitmap named "id", as ImageSource; null when no file has it.
        /// </summary>
        public object GetResource(string id, EnumResourceType type, Size size)
        {
            foreach (IntPtr module in m_Modules)
            {
                object resource = Load(module, id, type, size);
                if (resource != null)
                    return resource;
            }
            return type == EnumResourceType.RT_String ? "" : null;
        }

        private static object Load(IntPtr module, string id, EnumResourceType type, Size size)
        {
            switch (type)
            {
                case EnumResourceType.RT_String:
                    {
                        uint stringId;
                        if (!UInt32.TryParse(id, out stringId))
                            return null;
                        StringBuilder text = new StringBuilder(4096);
                        return LoadString(module, stringId, text, text.Capacity) > 0 ? text.ToString() : null;
                    }
                case EnumResourceType.RT_Icon:
                    {
                        IntPtr icon = LoadImage(module, id, IMAGE_ICON, size.Width, size.Height, 0);
                        if (icon == IntPtr.Zero)
                            return null;
                        BitmapSource source = Imaging.CreateBitmapSourceFromHIcon(icon, Int32Rect.Empty, BitmapSizeOptions.FromEmptyOptions());
                        DestroyIcon(icon);
                        return source;
                    }
                default:
                    {
                        IntPtr bitmap = LoadImage(module, id, IMAGE_BITMAP, 0, 0, 0);
                        if (bitmap == IntPtr.Zero)
                            return null;
                        BitmapSource source = Imaging.CreateBitmapSourceFromHBitmap(bitmap, IntPtr.Zero, Int32Rect.Empty, BitmapSizeOptions.FromEmptyOptions());
                        DeleteObject(bitmap);
                        return source;
                    }
            }
        }
    }
}
