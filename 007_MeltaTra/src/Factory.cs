using RalbezoCore;
using RalbezoCore.Device;
using Ralbezo.DeviceUtility;

namespace MeltaTra
{
    /// <summary>Factory of the Skydrive device: the device manager makes it from a configuration section.</summary>
    public class Factory : IStorageDeviceFactory
    {
        /// <summary>Null when the section lacks an id or a path, else the new device.</summary>
        public IStorageDevice CreateDevice(IConfigSectionProtocol config)
        {
            ConfigData cfg = DeviceHelper.GetConfig(config);
            if (cfg == null)
            {
                return null;
            }

            return new SkydriveDrive(cfg.id, cfg.name, cfg.path, cfg.desc, cfg.exts, cfg.bIgnore,
                cfg.bTopDirOnly, cfg.bCanWrite, cfg.bSyncDelete, cfg.appTokenFilePath, cfg.userTokenFilePath);
        }
    }
}
