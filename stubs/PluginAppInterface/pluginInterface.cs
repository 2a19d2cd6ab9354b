// Stand-in for the suite host's plug-in interface assembly (DRADEVIO.bt.psda.Core.PluginAppInterface):
// the interfaces the HDDBK plug-in implements, with only the members it implements.
using System;
using System.Collections.Generic;
using System.Collections.Specialized;
using System.Windows.Forms;
using DRADEVIO.bt.psda.Core.DataContainer.BeanDefine;
using DRADEVIO.bt.psda.Core.PluginAppInterface.pluginEvent;

namespace DRADEVIO.bt.psda.Core.PluginAppInterface.pluginInterface
{
    /// <summary>
    /// An action the host runs for its target devices.
    /// </summary>
    public interface IAction
    {
        bool Init(Bean AppContext, Bean accessInfoBean);
        bool Execute(Form parent);
        bool IsAlive();
        string GetLastErrorMessage();
        string GetLastErrorLevel();
        void ChangeAppContext(Bean AppContext);
        void ChangeWindowState(string WindowsState);
        bool ConfirmQuit();
        void DoQuit();
        void OnDevInfoChanged(object sender, DevInfoChangedEventArgs args);

        event EventHandler<EditLockEventArgs> OnDeviceInfoEditLock;
        event EventHandler<DeviceAccessEventArgs> OnAccess;
        event EventHandler<DeviceAccessEventArgs> OnExit;
        event EventHandler<DeviceInfoChangedEventArgs> OnDeviceInfoChanged;

        StringCollection TargetDeviceList { get; set; }
        string PluginId { get; set; }
        string ExtensionId { get; set; }
        string ActionId { get; set; }
    }

    /// <summary>
    /// Hands the host the devices of the old version to import.
    /// </summary>
    public interface IDeviceImportHook
    {
        bool Init(Bean AppContext, Bean NewDeviceSeed);
        List<Bean> GetOldVersionDeviceList();
        bool NotifyRegisteredDevice(List<Bean> RegisteredDeviceList);
    }

    /// <summary>
    /// Asked before and told after the host deletes devices.
    /// </summary>
    public interface IDeviceDeleteHook
    {
        bool Init(Bean AppContext, List<Bean> DeviceList);
        bool ConfirmDelete(StringCollection Key);
        bool Deleted(StringCollection Key);
    }

    /// <summary>
    /// Tells the host whether the plug-in's actions apply to the devices.
    /// </summary>
    public interface IIsTargetDeviceHook
    {
        bool IsTarget(List<Bean> DeviceList);
    }
}
