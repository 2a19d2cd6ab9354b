/*
 * Device-delete hook that keeps the device list given to Init and approves every delete request
 * without checking the keys.
 */
using System;
using System.Collections.Generic;
using System.Collections.Specialized;
using DRADEVIO.bt.psda.Core.DataContainer.BeanDefine;
using DRADEVIO.bt.psda.Core.PluginAppInterface.pluginInterface;

namespace DRADEVIO.bt.psda.Plugin.HDDBK
{
    /// <summary>
    ///  ＤｂＫｉｔ拡張機能プラグイン機器削除フック（ＩＤｅｖｉｃｅＤｅｌｅｔｅＨｏｏｋ）
    /// </summary>
    public class HDDBKDeviceDeleteHook : IDeviceDeleteHook
    {
        /// <summary>
        /// 機器リスト
        /// </summary>
        private List<Bean> m_DeviceList;

        #region IDeviceDeleteHook メンバ

        public bool Init(Bean AppContext, List<Bean> DeviceList)
        {
            this.m_DeviceList = DeviceList;

            return true;
        }

        /// <summary>
        /// Both the confirmation and the deletion notice return true for any keys, so this hook
        /// never blocks a delete.
        /// </summary>
        public bool ConfirmDelete(StringCollection Key)
        {
            return true;
        }

        public bool Deleted(StringCollection Key)
        {
            return true;
        }

        #endregion
    }
}
