// Stands in for the types of Windows, MFC, ATL, the C runtime, the MTcp_* device
// library and the viewer's native screens, dialogs and wizards whose code is not in
// these files. They are opaque: the code only reaches their memory through pointers.
namespace DRADEVIO.bt.psda.Plugin.HDDBK
{
    internal struct AFX_MSGMAP { }

    internal struct CArray_tagUTIL_MFPINFOEX { }

    internal struct CArray_tagUTIL_BKUPFILEINFO { }

    internal struct CArray_tagUTIL_PARTFILEINFO { }

    internal struct an { }

    internal struct CAppData { }

    internal struct CArchive { }

    internal struct CAutoProtectInfo { }

    internal struct CBackupManager { }

    internal struct CBackupView { }

    internal struct CBackupView1 { }

    internal struct CBackupView2 { }

    internal struct CBackupView3 { }

    internal struct CBackupView4 { }

    internal struct CBackupView5 { }

    internal struct CBackupView6 { }

    internal struct CBackupView7 { }

    internal struct CBackupWizard { }

    internal struct CBaseDialog { }

    internal struct CBaseView { }

    internal struct CBkupUtilApp { }

    internal struct CBkupUtilDoc { }

    internal struct CBoldText { }

    internal struct CConnectProgressDlg { }

    internal struct CDataExchange { }

    internal struct CDevice { }

    internal struct CDeviceManager { }

    internal struct CDevUnitList { }

    internal struct CDialog { }

    internal struct CDumpContext { }

    internal struct CEdit { }

    internal struct CException { }

    internal struct CFormView { }

    internal struct CFrameWnd { }

    internal struct CGetBoxInfoProgressDlg { }

    internal struct CLocalStorage { }

    internal struct CMainFrame { }

    internal struct CMediaListCtrl { }

    internal struct CMfpInfoList { }

    internal struct CMfpPassDlg { }

    internal struct CObject { }

    internal struct CProcessCore { }

    internal struct CProtectOffDlg { }

    internal struct CReportFile { }

    internal struct CRestoreManager { }

    internal struct CRestoreView { }

    internal struct CRestoreView1 { }

    internal struct CRestoreView2 { }

    internal struct CRestoreView3 { }

    internal struct CRestoreView4 { }

    internal struct CRestoreView5 { }

    internal struct CRestoreWizard { }

    internal struct CRstrPassDlg { }

    internal struct CRuntimeClass { }

    internal struct CSearchMIBList { }

    internal struct CTopMenuView { }

    internal struct CViewManager { }

    internal struct CWinApp { }

    internal struct CWinThread { }

    internal struct CWnd { }

    internal struct gcroot { }

    internal struct fq { }

    internal struct HICON__ { }

    internal struct HINSTANCE__ { }

    internal struct HWND__ { }

    internal struct IDispatch { }

    internal struct tagHELPINFO { }

    internal struct tagMSG { }

    internal struct tagMTCP_COMMSTATE { }

    internal struct tagUTIL_BACKUPINFO { }

    internal struct tagUTIL_BKUPFILEINFO { }

    internal struct tagUTIL_DEVICEINFO { }

    internal struct tagUTIL_MFPINFO { }

    internal struct tagUTIL_MFPINFOEX { }

    internal struct tagUTIL_PARTFILEINFO { }

    internal struct tagVARIANT { }

    internal struct CDocument
    {
        internal struct CDocumentAdapter { }
    }

    internal static class ATL
    {
        /// <summary>
        /// In ATL, CStringW is a CStringT that derives from CSimpleStringT; here the three are
        /// unrelated empty structs, so a CStringW* does not convert to a CSimpleStringT*.
        /// </summary>
        internal struct CStringW { }

        internal struct CSimpleStringT { }

        internal struct CStringA { }
    }
}
