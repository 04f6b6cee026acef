/*
 * Helpers shared by the cloud device tests. ConfigSection is a dictionary that answers the
 * configuration protocol. Seed writes a file stamped with a fixed UTC time, and ReadAll reads a
 * device file as UTF-8 text and then closes it.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Text;
using RalbezoCore;
using RalbezoCore.Device;

namespace CloudDeviceTesting
{
    /// <summary>What the cloud devices' tests share (linked into MeltaTra.Tests): a device's configuration section,
    /// files seeded on the served folder, a device file read whole.</summary>
    internal class ConfigSection : Dictionary<string, string>, IConfigSectionProtocol
    {
        public string GetValue(string name)
        {
            string value;
            // A missing key gives null, where the dictionary indexer would throw
            // KeyNotFoundException.
            return TryGetValue(name, out value) ? value : null;
        }
    }

    internal static class DeviceTestFiles
    {
        public static readonly DateTime Seeded = new DateTime(2026, 1, 2, 3, 4, 5, DateTimeKind.Utc);

        public static void Seed(string remote, string relPath, string text)
        {
            string full = Path.Combine(remote, relPath);
            // Parent folders are made first so that nested paths such as sub/b.dwg can be seeded.
            Directory.CreateDirectory(Path.GetDirectoryName(full));
            File.WriteAllText(full, text);
            // The fixed time lets tests compare LastModify exactly and detect a later change.
            File.SetLastWriteTimeUtc(full, Seeded);
        }

        public static string ReadAll(IFile file)
        {
            try
            {
                return new StreamReader(file.OpenForRead(), Encoding.UTF8).ReadToEnd();
            }
            finally
            {
                // The device file is closed even when opening or reading it throws.
                file.Close();
            }
        }
    }
}
