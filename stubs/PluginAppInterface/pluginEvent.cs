// Stand-in for the suite host's plug-in interface assembly (DRADEVIO.bt.psda.Core.PluginAppInterface):
// the event arguments that the host and the HDDBK plug-in pass each other.
using System;
using System.Collections.Specialized;
using DRADEVIO.bt.psda.Core.DataContainer.BeanDefine;

namespace DRADEVIO.bt.psda.Core.PluginAppInterface.pluginEvent
{
    /// <summary>
    /// A device access started or ended (IsEnd), or the action exited, with the access info bean.
    /// </summary>
    public class DeviceAccessEventArgs : EventArgs
    {
        public DeviceAccessEventArgs(Bean accessInfo)
        {
            AccessInfo = accessInfo;
        }

        public Bean AccessInfo { get; private set; }

        public bool IsEnd { get; set; }
    }

    /// <summary>
    /// Asks the host to lock a device against editing, or to unlock it; the host sets Result.
    /// </summary>
    public class EditLockEventArgs : EventArgs
    {
        public EditLockEventArgs(string key, string pluginId, string extensionId, string actionId, bool unlock)
        {
            Key = key;
            PluginId = pluginId;
            ExtensionId = extensionId;
            ActionId = actionId;
            Unlock = unlock;
        }

        public string Key { get; private set; }

        public string PluginId { get; private set; }

        public string ExtensionId { get; private set; }

        public string ActionId { get; private set; }

        public bool Unlock { get; private set; }

        public bool Result { get; set; }
    }

    /// <summary>
    /// Asks the host to store the named properties of a device bean; the host sets Result.
    /// </summary>
    public class DeviceInfoChangedEventArgs : EventArgs
    {
        public DeviceInfoChangedEventArgs(Bean deviceInfo, StringCollection changedProperties)
        {
            DeviceInfo = deviceInfo;
            ChangedProperties = changedProperties;
        }

        public Bean DeviceInfo { get; private set; }

        public StringCollection ChangedProperties { get; private set; }

        public bool Result { get; set; }
    }

    /// <summary>
    /// Tells the action that the device with this key changed.
    /// </summary>
    public class DevInfoChangedEventArgs : EventArgs
    {
        public DevInfoChangedEventArgs(string key)
        {
            Key = key;
        }

        public string Key { get; private set; }
    }
}
