/*
 * Builds a list of device beans from a recognition list file. Init reads the generic flag from the
 * context, keeps the new-device seed and loads the file through MfpImport. GetOldVersionDeviceList
 * then turns each item into a copy of that seed filled from the item, so Init must run first.
 */
using System;
using System.Collections.Generic;
using DRADEVIO.bt.psda.Core.DataContainer.BeanDefine;
using DRADEVIO.bt.psda.Core.PluginAppInterface.pluginInterface;

namespace DRADEVIO.bt.psda.Plugin.HDDBK
{
    public class DeviceImportHook : IDeviceImportHook
    {
        private Bean m_NewDeviceSeed = null;
        private MfpImport m_MfpImport = null;

        #region IDeviceImportHook メンバ

        public bool Init(Bean AppContext, Bean NewDeviceSeed)
        {
            bool bRet = true;
            bool isGeneric;

            // DbKit→import対応 2014/10/23
            isGeneric = AppContext.GetValueAsBoolean("IsGeneric");

            m_NewDeviceSeed = NewDeviceSeed;

            // m_MfpImportインスタンスを作成
            m_MfpImport = new MfpImport();

            // 認識対象リストファイルの読み込み
            bRet = m_MfpImport.LoadMfpInfoFromFile(isGeneric);

            return bRet;
        }

        public List<Bean> GetOldVersionDeviceList()
        {
            List<Bean> deviceList = new List<Bean>();

            // m_MfpImportインスタンスより認識対象リストのアイテム数を取得
            int nItemCount = m_MfpImport.GetItemCount();
            // Zero items gives an empty list; with 3 items, indexes 0 to 2 each produce one filled
            // seed copy, in index order.
            for (int i = 0; i < nItemCount; i++)
            {
                // NewDeviceSeedのBeanをコピー
                Bean device = m_NewDeviceSeed.Copy();
                // m_MfpImportインスタンスより認識対象リストから型式予備項目を読み込んで登録済み機器一覧のBeanに設定する
                m_MfpImport.SetItemInfo(i, device);
                deviceList.Add(device);
            }

            return deviceList;
        }

        public bool NotifyRegisteredDevice(List<Bean> RegisteredDeviceList)
        {
            // Accepts every registered-device list without looking at it.
            return true;
        }

        #endregion
    }
}
