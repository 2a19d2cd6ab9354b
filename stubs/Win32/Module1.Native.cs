// Stands in for the MFC and ATL members and the viewer's native screens, dialogs and
// wizards (CBkupUtilApp, the wizards, views, dialogs, CProcessCore, CMfpInfoList ...)
// whose code is not in these files, under the names the code calls them by.
// Each returns a success value and does nothing else; the constructors-in-place
// return their argument, and operator__new_array and operator__delete_array are new and delete.
namespace DRADEVIO.bt.psda.Plugin.HDDBK
{
    static internal unsafe partial class Module1
    {
        /// <summary>
        /// Empty here, so nothing passed in is freed, unlike C++ operator delete, which releases
        /// the block.
        /// </summary>
        static internal unsafe void operator__delete(void* p)
        {
        }

        static internal void ModuleCleanup()
        {
        }

        static internal unsafe CBkupUtilDoc* CBkupUtilDoc_ctor(CBkupUtilDoc* p)
        {
            return p;
        }

        /// <summary>
        /// Returns null here, as every GetThisMessageMap in this file does, unlike MFC, where each
        /// class's GetThisMessageMap returns that class's message map.
        /// </summary>
        static internal unsafe AFX_MSGMAP* CBkupUtilDoc_GetThisMessageMap()
        {
            return null;
        }

        static internal unsafe AFX_MSGMAP* CBkupUtilApp_GetThisMessageMap()
        {
            return null;
        }

        static internal unsafe int azr(CBkupUtilApp* p)
        {
            return 1;
        }

        static internal unsafe int azs(CBkupUtilApp* p)
        {
            return 1;
        }

        static internal void CBkupUtilApp_HtmlHelp(int p, uint nCmd, uint dwData)
        {
        }

        static internal unsafe void azw(CBkupUtilApp* p, V4Action v4Action)
        {
        }

        static internal void azx(int p, V4Action v4Action)
        {
        }

        static internal unsafe void azy(CBkupUtilApp* p, V4Action v4Action)
        {
        }

        static internal unsafe int baa(CBkupUtilApp* p)
        {
            return 1;
        }

        static internal unsafe void bab(CBkupUtilApp* p, V4Action v4Action)
        {
        }

        static internal unsafe void bac(CBkupUtilApp* p, V4Action v4Action)
        {
        }

        static internal unsafe AFX_MSGMAP* CBackupView_GetThisMessageMap()
        {
            return null;
        }

        static internal unsafe AFX_MSGMAP* CBackupView1_GetThisMessageMap()
        {
            return null;
        }

        static internal unsafe AFX_MSGMAP* CBackupView2_GetThisMessageMap()
        {
            return null;
        }

        static internal unsafe AFX_MSGMAP* CBackupView3_GetThisMessageMap()
        {
            return null;
        }

        static internal unsafe AFX_MSGMAP* CBackupView4_GetThisMessageMap()
        {
            return null;
        }

        static internal unsafe AFX_MSGMAP* CBackupView5_GetThisMessageMap()
        {
            return null;
        }

        static internal unsafe AFX_MSGMAP* CBackupView6_GetThisMessageMap()
        {
            return null;
        }

        static internal unsafe AFX_MSGMAP* CBackupView7_GetThisMessageMap()
        {
            return null;
        }

        /// <summary>
        /// Empty here, as are all the CArray_SetSize overloads, so neither the element count nor
        /// the storage changes. MFC's CArray::SetSize reallocates as needed and sets the count.
        /// </summary>
        static internal unsafe void CArray_SetSize(an* p, int nNewSize, int nGrowBy)
        {
        }

        static internal unsafe void SerializeElements(CArchive* ar, void* pElements, int nCount)
        {
        }

        static internal unsafe int CBackupWizard_Initialize(CBackupWizard* p, CDocument* pDoc, CViewManager* pViewManager)
        {
            return 1;
        }

        static internal unsafe void CBackupWizard_Terminate(CBackupWizard* p)
        {
        }

        static internal unsafe int beq(CBackupWizard* p)
        {
            return 1;
        }

        static internal unsafe void CBackupWizard_Quit(CBackupWizard* p, int bCanceled)
        {
        }

        static internal unsafe void bey(CBackupWizard* p, int A_1, uint A_2)
        {
        }

        static internal unsafe void CBackupWizard_Next(CBackupWizard* p)
        {
        }

        static internal unsafe void CBackupWizard_Back(CBackupWizard* p)
        {
        }

        static internal unsafe int CBackupWizard_ConfirmQuit(CBackupWizard* p, uint nIDPrompt)
        {
            return 1;
        }

        static internal unsafe void CBackupWizard_OpenReportFile(CBackupWizard* p)
        {
        }

        static internal void CBackupWizard_SetCanceled(uint p, int bCanceled)
        {
        }

        static internal unsafe void bgb(CBackupWizard* p)
        {
        }

        static internal unsafe void bhz(CMediaListCtrl* p)
        {
        }

        static internal unsafe void CBoldText_SetBold(CBoldText* p, int bBold)
        {
        }

        static internal unsafe void CBaseDialog_PumpMessages(CBaseDialog* p)
        {
        }

        static internal unsafe int bln(CMfpInfoList* p, int A_1)
        {
            return 1;
        }

        static internal unsafe int CMfpInfoList_GetAt(int p, int nIndex, tagUTIL_MFPINFOEX* pInfoEx)
        {
            return 1;
        }

        static internal unsafe void blr(CMfpInfoList* p, int A_1)
        {
        }

        static internal unsafe void bls(CMfpInfoList* p, tagUTIL_MFPINFOEX* pInfoEx)
        {
        }

        static internal unsafe void blt(CMfpInfoList* p, int A_1)
        {
        }

        static internal unsafe void CMfpInfoList_Copy(CMfpInfoList* p, CMfpInfoList* pSrcList)
        {
        }

        static internal unsafe void blw(CMfpInfoList* p, int A_1)
        {
        }

        static internal void bmi(int p)
        {
        }

        static internal unsafe int CAutoProtectInfo_IsEnabled(CAutoProtectInfo* p)
        {
            return 1;
        }

        static internal unsafe void bnx(CAppData* p)
        {
        }

        static internal unsafe void CArray_SetSize(CArray_tagUTIL_MFPINFOEX* p, int nNewSize, int nGrowBy)
        {
        }

        static internal unsafe void boy(CDevice* p, int A_1, int A_2)
        {
        }

        static internal int boz(int p)
        {
            return 1;
        }

        static internal int bpa(int p)
        {
            return 1;
        }

        static internal unsafe int CDevice_BeginBackup(int p, byte* pBuf, int nBufSize)
        {
            return 1;
        }

        static internal unsafe int CDevice_BeginRestore(int p, byte* pBuf, int nBufSize)
        {
            return 1;
        }

        static internal unsafe int CDevice_EndBackup(int p, byte* pBuf, int nBufSize)
        {
            return 1;
        }

        static internal unsafe int CDevice_EndRestore(int p, byte* pBuf, int nBufSize)
        {
            return 1;
        }

        static internal unsafe int bpf(int p, int nID, byte* A_2, int A_3)
        {
            return 1;
        }

        static internal unsafe int bpg(int p, int nID, byte* A_2, int A_3)
        {
            return 1;
        }

        static internal unsafe int CDevice_GetMediaInfo(int p, an* aMediaInfo, int* nMediaNum)
        {
            return 1;
        }

        static internal unsafe int CDevice_GetDeviceInfo(int p, tagUTIL_DEVICEINFO* deviceInfo)
        {
            return 1;
        }

        static internal unsafe AFX_MSGMAP* CConnectProgressDlg_GetThisMessageMap()
        {
            return null;
        }

        static internal unsafe AFX_MSGMAP* CMfpPassDlg_GetThisMessageMap()
        {
            return null;
        }

        static internal unsafe AFX_MSGMAP* CGetBoxInfoProgressDlg_GetThisMessageMap()
        {
            return null;
        }

        /// <summary>
        /// Returns 1 without storing anything, unlike MFC's CWinApp::WriteProfileString, which
        /// writes the entry to the registry or to the profile file.
        /// </summary>
        static internal unsafe int WriteProfileString(char* lpSec, char* lpEntry, char* A_2)
        {
            return 1;
        }

        static internal unsafe void CArray_SetSize(CArray_tagUTIL_PARTFILEINFO* p, int nNewSize, int nGrowBy)
        {
        }

        static internal unsafe void CArray_SetSize(CArray_tagUTIL_BKUPFILEINFO* p, int nNewSize, int nGrowBy)
        {
        }

        static internal unsafe CMainFrame* CMainFrame_ctor(CMainFrame* p)
        {
            return p;
        }

        static internal unsafe AFX_MSGMAP* CMainFrame_GetThisMessageMap()
        {
            return null;
        }

        static internal unsafe void bvt(CMainFrame* p, int* A_1)
        {
        }

        static internal unsafe void bvv(CMainFrame* p)
        {
        }

        static internal unsafe CTopMenuView* CTopMenuView_ctor(CTopMenuView* p)
        {
            return p;
        }

        static internal unsafe AFX_MSGMAP* CTopMenuView_GetThisMessageMap()
        {
            return null;
        }

        static internal unsafe void bwn(CTopMenuView* p)
        {
        }

        static internal unsafe void bwo(CTopMenuView* p)
        {
        }

        static internal unsafe AFX_MSGMAP* CProcessCore_GetThisMessageMap()
        {
            return null;
        }

        static internal unsafe int CProcessCore_Connect(CProcessCore* p, tagUTIL_MFPINFO* mi, char* pszPassword, int bSavePassword, int* nErrSec)
        {
            return 1;
        }

        static internal unsafe int CProcessCore_Disconnect(CProcessCore* p)
        {
            return 1;
        }

        static internal unsafe int CProcessCore_GetSizeFinish(int p, uint* dwSizeFinish)
        {
            return 1;
        }

        static internal unsafe AFX_MSGMAP* CProtectOffDlg_GetThisMessageMap()
        {
            return null;
        }

        static internal unsafe int bzk(CReportFile* p)
        {
            return 1;
        }

        static internal unsafe AFX_MSGMAP* CRestoreView_GetThisMessageMap()
        {
            return null;
        }

        static internal unsafe AFX_MSGMAP* CRestoreView1_GetThisMessageMap()
        {
            return null;
        }

        static internal unsafe AFX_MSGMAP* CRestoreView2_GetThisMessageMap()
        {
            return null;
        }

        static internal unsafe AFX_MSGMAP* CRestoreView3_GetThisMessageMap()
        {
            return null;
        }

        static internal unsafe AFX_MSGMAP* CRestoreView4_GetThisMessageMap()
        {
            return null;
        }

        static internal unsafe AFX_MSGMAP* CRestoreView5_GetThisMessageMap()
        {
            return null;
        }

        static internal unsafe AFX_MSGMAP* CRstrPassDlg_GetThisMessageMap()
        {
            return null;
        }

        static internal unsafe int CRestoreWizard_Initialize(CRestoreWizard* p, CDocument* pDoc, CViewManager* pViewManager)
        {
            return 1;
        }

        static internal unsafe void CRestoreWizard_Terminate(CRestoreWizard* p)
        {
        }

        static internal unsafe int ccp(CRestoreWizard* p)
        {
            return 1;
        }

        static internal unsafe int CRestoreWizard_NextFromView1(CRestoreWizard* p, int A_1)
        {
            return 1;
        }

        static internal unsafe int CRestoreWizard_NextFromView2(CRestoreWizard* p, int A_1)
        {
            return 1;
        }

        static internal unsafe int CRestoreWizard_NextFromView3(CRestoreWizard* p, int A_1)
        {
            return 1;
        }

        static internal unsafe int CRestoreWizard_NextFromView4(CRestoreWizard* p, int A_1)
        {
            return 1;
        }

        static internal void CRestoreWizard_Quit(int p, int bCanceled)
        {
        }

        static internal unsafe void CRestoreWizard_Quit(CRestoreWizard* p, int bCanceled)
        {
        }

        static internal void ccv(int p, int A_1, uint A_2)
        {
        }

        static internal unsafe void ccv(CRestoreWizard* p, int A_1, uint A_2)
        {
        }

        static internal void CRestoreWizard_Back(int p)
        {
        }

        static internal unsafe int CRestoreWizard_ConfirmQuit(CRestoreWizard* p, uint nIDPrompt)
        {
            return 1;
        }

        static internal unsafe int FormatByteSize(long llBytes, ATL.CStringW* strSpace, int A_2, uint lcLocale, int nRounding)
        {
            return 1;
        }

        static internal unsafe void CArray_SetSize(fq* p, int nNewSize, int nGrowBy)
        {
        }

        static internal unsafe void SerializeElements(CArchive* ar, int pElements, int nCount)
        {
        }

        static internal unsafe CRuntimeClass* cgk()
        {
            return null;
        }

        static internal unsafe void CBaseView_OnInitialUpdate(CBaseView* p)
        {
        }

        static internal unsafe void cgu(CBaseView* p)
        {
        }

        static internal unsafe int CBaseView_OnWizardMessage(CBaseView* p, uint dwEventID, uint wParam, int lParam)
        {
            return 1;
        }

        static internal unsafe void cgy(CBaseView* p, CEdit* A_1)
        {
        }

        static internal unsafe int CViewManager_OnChangeView(CViewManager* p, uint dwEventID, uint wParam, int lParam)
        {
            return 1;
        }

        static internal unsafe int CViewManager_OnWizardMessage(CViewManager* p, uint dwEventID, uint wParam, int lParam)
        {
            return 1;
        }

        static internal unsafe CRuntimeClass* cjz()
        {
            return null;
        }

        /// <summary>
        /// Returns 1 at once, while MFC's CDocument::OnNewDocument first calls DeleteContents and
        /// clears the modified flag.
        /// </summary>
        static internal unsafe int CDocument_OnNewDocument(CDocument* p)
        {
            return 1;
        }

        // delete, on a pointer kept in an int
        static internal unsafe void operator__delete_array(int p)
        {
            @delete((void*)p);
        }

        /// <summary>
        /// Always null here; MFC's CFrameWnd::GetActiveView returns the frame's active view when it
        /// has one.
        /// </summary>
        static internal unsafe CWnd* CFrameWnd_GetActiveView(CFrameWnd* p)
        {
            return null;
        }

        /// <summary>
        /// This and both CStringW_op_assign overloads do nothing, so the target keeps its old
        /// contents, unlike ATL's operator=, which copies the source.
        /// </summary>
        static internal unsafe void CStringA_op_assign(ATL.CStringA* p, sbyte* pszSrc)
        {
        }

        /// <summary>
        /// Null here, unlike ATL, whose GetString returns a pointer to the string's characters,
        /// even for an empty string.
        /// </summary>
        static internal unsafe char* CSimpleStringT_GetString(ATL.CSimpleStringT* p)
        {
            return null;
        }

        static internal unsafe void CStringW_op_assign(ATL.CStringW* p, ATL.CStringW* strSrc)
        {
        }

        static internal unsafe void CStringW_op_assign(ATL.CStringW* p, char* pszSrc)
        {
        }

        static internal unsafe void CWnd_ShowWindow(CWnd* p, int nCmdShow)
        {
        }

        static internal unsafe void ckw(CWnd* p)
        {
        }

        /// <summary>
        /// Always 1, which in MFC means the message was fully handled and goes no further. MFC's
        /// CWinThread::PreTranslateMessage returns nonzero only for a message it handled.
        /// </summary>
        static internal unsafe int CWinThread_PreTranslateMessage(CWinThread* p, tagMSG* pMsg)
        {
            return 1;
        }

        /// <summary>
        /// Always 1, whatever the string holds, unlike ATL's GetLength, which returns the number of
        /// characters.
        /// </summary>
        static internal unsafe int CSimpleStringT_GetLength(ATL.CSimpleStringT* p)
        {
            return 1;
        }

        static internal unsafe void CWnd_EnableWindow(CWnd* p, int bEnable)
        {
        }

        static internal unsafe void CWnd_SetFocus(CWnd* p)
        {
        }

        static internal unsafe void CWnd_UpdateData(CWnd* p, int bSaveAndValidate)
        {
        }

        static internal unsafe int CWnd_GetAccessibleChildCount(CWnd* p)
        {
            return 1;
        }

        static internal unsafe int CWnd_GetAccessibleChild(CWnd* p, tagVARIANT varChild, IDispatch** ppdispChild)
        {
            return 0;
        }

        static internal unsafe int CWnd_GetAccessibleName(CWnd* p, tagVARIANT varChild, char** pszName)
        {
            return 0;
        }

        static internal unsafe int CWnd_AccessibleLocation(CWnd* p, tagVARIANT varChild, int* pxLeft, int* pyTop, int* pcxWidth, int* pcyHeight)
        {
            return 0;
        }

        static internal unsafe int CWnd_AccessibleHitTest(CWnd* p, int xLeft, int yTop, tagVARIANT* pvarChild)
        {
            return 0;
        }

        static internal unsafe void CWnd_Default(CWnd* p)
        {
        }

        // new
        static internal unsafe void* operator__new_array(uint nSize)
        {
            return @new(nSize);
        }

        static internal unsafe void CWnd_ModifyStyle(CWnd* p, uint dwRemove, uint dwAdd, uint nFlags)
        {
        }

        /// <summary>
        /// Always null here, unlike MFC's CWnd::FromHandle, which returns a CWnd for a valid handle
        /// and makes a temporary one if needed.
        /// </summary>
        static internal unsafe CWnd* CWnd_FromHandle(HWND__* hWnd)
        {
            return null;
        }

        static internal unsafe void cnb(CWnd* p)
        {
        }

        static internal unsafe int CWnd_DestroyWindow(CWnd* p)
        {
            return 1;
        }

        static internal unsafe void CDialog_OnInitDialog(CDialog* p)
        {
        }

        static internal unsafe void CDialog_OnOK(CDialog* p)
        {
        }

        static internal void coz(int A_0, int A_1)
        {
        }

        static internal void CWnd_SendMessageToDescendants(int hWnd, uint message, uint wParam, int lParam, int bDeep, int bOnlyPerm)
        {
        }

        /// <summary>
        /// Returns 1 for every message without dispatching it, unlike MFC's CWnd::WindowProc, which
        /// routes the message through the message map and otherwise to DefWindowProc.
        /// </summary>
        static internal unsafe int CWnd_WindowProc(CWnd* p, uint message, uint wParam, int lParam)
        {
            return 1;
        }

        static internal unsafe CRuntimeClass* cpm()
        {
            return null;
        }

        static internal unsafe void cpr(CFrameWnd* p)
        {
        }

        static internal unsafe int CFrameWnd_OnQueryEndSession(CFrameWnd* p)
        {
            return 1;
        }

        static internal unsafe void CFrameWnd_OnPaletteChanged(CFrameWnd* p, CWnd* pFocusWnd)
        {
        }

        static internal unsafe int CFrameWnd_OnQueryNewPalette(CFrameWnd* p)
        {
            return 1;
        }

        static internal unsafe void CDialog_OnCancel(CDialog* p)
        {
        }
    }
}
