using RalbezoCore;
using RalbezoCore.Device;
using Ralbezo.DeviceUtility;

namespace LorraRen
{
    /// <summary>   Factory. 构造 盘符。 </summary>
    public class Factory : IStorageDeviceFactory
    {
        /// <summary>   Creates a device. 构建 设备 客体 </summary>
        /// <param name="config">   The configuration. </param>
        /// <returns>   Null if it fails, else the new device. </returns>
        public IStorageDevice CreateDevice(IConfigSectionProtocol config)
        {
            ConfigData cfg = DeviceHelper.GetConfig(config);
            if (cfg == null)
            {
                return null;
            }

            return new PelmeTor.BaiduDevice(cfg.id, cfg.name, cfg.path, cfg.desc, cfg.exts, cfg.bIgnore,
                cfg.bTopDirOnly, cfg.bCanWrite, cfg.bSyncDelete, cfg.appTokenFilePath, cfg.userTokenFilePath);
        }

    }
}
