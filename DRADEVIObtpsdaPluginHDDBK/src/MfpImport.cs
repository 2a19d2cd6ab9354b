using System.Collections.Generic;
using System.IO;
using DRADEVIO.bt.psda.Core.DataContainer.BeanDefine;

namespace DRADEVIO.bt.psda.Plugin.HDDBK
{
    /// <summary>
    /// 認識対象リスト: the old version's device list, a file beside this assembly holding a list
    /// property as the DataContainer writes it (one device bean a value).
    /// </summary>
    public class MfpImport
    {
        private const string MFP_LIST_FILE = "HDDBKMfpList.xml";
        private const string MFP_LIST_FILE_GENERIC = "HDDBKMfpListGeneric.xml";

        private IList<Bean> m_MfpList = new List<Bean>();

        /// <summary>
        /// Reads the list; the generic one when isGeneric. False when the file is missing.
        /// </summary>
        public bool LoadMfpInfoFromFile(bool isGeneric)
        {
            string file = Path.Combine(Path.GetDirectoryName(typeof(MfpImport).Assembly.Location),
                isGeneric ? MFP_LIST_FILE_GENERIC : MFP_LIST_FILE);
            if (!File.Exists(file))
            {
                return false;
            }
            m_MfpList = (ListProperty)AbstractProperty.LoadXml(File.ReadAllText(file));
            return true;
        }

        public int GetItemCount()
        {
            return m_MfpList.Count;
        }

        /// <summary>
        /// Copies the values of entry index into the device bean, property by property name.
        /// </summary>
        public void SetItemInfo(int index, Bean device)
        {
            Bean item = m_MfpList[index];
            foreach (string name in item.GetPropertyNames())
            {
                device.SetValue(name, item.GetValue(name));
            }
        }
    }
}
