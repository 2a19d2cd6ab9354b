/*
 * Gives the viewer's thirteen screens consecutive IDs from 59648 to 59660: the main view first,
 * then seven backup views and five restore views. Also adds two process-wide static fields to
 * Module1.
 */
namespace DRADEVIO.bt.psda.Plugin.HDDBK
{
    internal enum UTIL_VIEWID
    {
        VIEWID_MAIN = 59648,
        VIEWID_BACKUP1 = 59649,
        VIEWID_BACKUP2 = 59650,
        VIEWID_BACKUP3 = 59651,
        VIEWID_BACKUP4 = 59652,
        VIEWID_BACKUP5 = 59653,
        VIEWID_BACKUP6 = 59654,
        VIEWID_BACKUP7 = 59655,
        VIEWID_RESTORE1 = 59656,
        VIEWID_RESTORE2 = 59657,
        VIEWID_RESTORE3 = 59658,
        VIEWID_RESTORE4 = 59659,
        VIEWID_RESTORE5 = 59660
    }

    static internal partial class Module1
    {
        // last error code
        static internal uint m_dwLastErrorCode;

        // modules state flag
        static internal int m_nModulesStateFlag;
    }
}
