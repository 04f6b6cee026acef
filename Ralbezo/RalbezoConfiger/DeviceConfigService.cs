using System;

namespace RalbezoConfiger
{
    /// <summary>What the config tool asks of a device driver's configuration contract.</summary>
    public interface IDeviceConfigContract
    {
        bool RequireAuthorization(ApplicationAuthID appAut, DeviceConfigService dcs);
    }

    /// <summary>Identifies the application asking for an authorization.</summary>
    public class ApplicationAuthID
    {
    }

    public class ConfigItem
    {
        public ConfigItem(string value)
        {
            Value = value;
        }

        public string Value { get; private set; }
    }

    /// <summary>The config tool's settings of one device: its id, serial number and token files.</summary>
    public class DeviceConfigService
    {
        private readonly ConfigItem m_tokenHost;
        private readonly ConfigItem m_tokenClient;

        public DeviceConfigService(string appTokenFilePath, string userTokenFilePath)
        {
            m_tokenHost = string.IsNullOrEmpty(appTokenFilePath) ? null : new ConfigItem(appTokenFilePath);
            m_tokenClient = string.IsNullOrEmpty(userTokenFilePath) ? null : new ConfigItem(userTokenFilePath);
        }

        public string ID { get; private set; }

        public string SerialNumber { get; private set; }

        /// <summary>A new device id made of the name and a unique part.</summary>
        public void CreateID(string name)
        {
            ID = name + "-" + Guid.NewGuid().ToString("N");
        }

        public void CreateSerialNumber(string serialNumber)
        {
            SerialNumber = serialNumber;
        }

        /// <summary>The file holding the service's tokens (access and refresh), or null.</summary>
        public ConfigItem GetAuthorizeTokenHost()
        {
            return m_tokenHost;
        }

        /// <summary>The file holding the client's id and secret, or null.</summary>
        public ConfigItem GetAuthorizeTokenClient()
        {
            return m_tokenClient;
        }
    }
}
