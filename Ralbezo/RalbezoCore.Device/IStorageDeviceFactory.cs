namespace RalbezoCore.Device
{
    /// <summary>One device's section of the device manager's configuration.</summary>
    public interface IConfigSectionProtocol
    {
        /// <summary>The named setting, or null when the section has none.</summary>
        string GetValue(string name);
    }

    /// <summary>Entry point of a device plug-in: makes its device from a configuration section.</summary>
    public interface IStorageDeviceFactory
    {
        IStorageDevice CreateDevice(IConfigSectionProtocol config);
    }
}
