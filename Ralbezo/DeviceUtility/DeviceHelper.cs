/*
 * Turns a device's configuration section into a ConfigData and opens scratch streams. ConfigData's
 * fields match the parameters of CommonDevice's constructor. GetConfig reads every setting by its
 * field name, splits the extension list and parses the four flags through GetBool. A section
 * without an id or a path gives null.
 */
using System;
using System.IO;
using RalbezoCore.Device;

namespace Ralbezo.DeviceUtility
{
    /// <summary>A device's settings read from its configuration section.</summary>
    public class ConfigData
    {
        public string id;
        public string name;
        public string path;
        public string desc;
        public string[] exts;
        public bool bIgnore;
        public bool bTopDirOnly;
        public bool bCanWrite;
        public bool bSyncDelete;
        public string appTokenFilePath;
        public string userTokenFilePath;
    }

    public static class DeviceHelper
    {
        /// <summary>
        /// Reads the settings named as ConfigData's fields ("exts" separated by ';' or ','; booleans "true"/"false").
        /// Null when the section lacks an id or a path.
        /// </summary>
        public static ConfigData GetConfig(IConfigSectionProtocol config)
        {
            if (config == null)
                return null;
            ConfigData cfg = new ConfigData();
            cfg.id = config.GetValue("id");
            cfg.name = config.GetValue("name");
            cfg.path = config.GetValue("path");
            cfg.desc = config.GetValue("desc");
            string exts = config.GetValue("exts");
            // Both ';' and ',' separate entries, and empty entries are dropped: "txt;jpg,,png"
            // gives {"txt","jpg","png"}. A missing or empty setting leaves exts null, and
            // IsThisTheFileTypeICare then keeps every file that has an extension.
            cfg.exts = string.IsNullOrEmpty(exts) ? null : exts.Split(new[] { ';', ',' }, StringSplitOptions.RemoveEmptyEntries);
            cfg.bIgnore = GetBool(config, "bIgnore");
            cfg.bTopDirOnly = GetBool(config, "bTopDirOnly");
            cfg.bCanWrite = GetBool(config, "bCanWrite");
            cfg.bSyncDelete = GetBool(config, "bSyncDelete");
            cfg.appTokenFilePath = config.GetValue("appTokenFilePath");
            cfg.userTokenFilePath = config.GetValue("userTokenFilePath");
            // The check runs only after all settings are read, so a bad section still returns
            // nothing.
            if (string.IsNullOrEmpty(cfg.id) || string.IsNullOrEmpty(cfg.path))
                return null;
            return cfg;
        }

        private static bool GetBool(IConfigSectionProtocol config, string name)
        {
            bool value;
            // bool.TryParse ignores case and surrounding spaces, so " True " gives true. A missing
            // value, "1" or "yes" fails to parse, and the flag falls back to false.
            return bool.TryParse(config.GetValue(name), out value) && value;
        }

        /// <summary>A read/write FileStream on a new temporary file.</summary>
        public static Stream GetTempStream()
        {
            // GetTempFileName already creates an empty file. FileMode.Create truncates it, and
            // FileShare.Read lets other readers open it while this stream is open.
            return new FileStream(Path.GetTempFileName(), FileMode.Create, FileAccess.ReadWrite, FileShare.Read);
        }
    }
}
