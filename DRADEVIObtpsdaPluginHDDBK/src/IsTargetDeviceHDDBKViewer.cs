/*
 * Target-device hook that accepts any device list, including an empty one, by always returning
 * true.
 */
using System.Collections.Generic;
using DRADEVIO.bt.psda.Core.DataContainer.BeanDefine;
using DRADEVIO.bt.psda.Core.PluginAppInterface.pluginInterface;

namespace DRADEVIO.bt.psda.Plugin.HDDBK
{
    public class IsTargetDeviceHDDBKViewer : IIsTargetDeviceHook
    {
        #region IIsTargetDeviceHook メンバ

        public bool IsTarget(List<Bean> DeviceList)
        {
            return true;
        }

        #endregion
    }
}
