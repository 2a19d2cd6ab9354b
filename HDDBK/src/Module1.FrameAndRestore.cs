/*
 * Glue code for a backup/restore utility's window layer: main-frame message handlers, the menu and
 * restore views and dialogs, the backup/restore connection managers, the restore wizard's
 * accessors and a few string and size helpers. Handlers reach the application object through the
 * pointer at offset 4 of the MFC module state. They pass events to it as wizard messages such as
 * 512, 1024 and 2048, whose return value decides whether a close, logoff or suspend goes ahead.
 * Views keep a pointer to their wizard at offset 196 and forward button presses to it. The
 * managers wrap a device object held at offset 120.
 */
using System.Runtime.InteropServices;

namespace DRADEVIO.bt.psda.Plugin.HDDBK
{
internal unsafe partial class Module1
{
    /// <summary>
    /// Lets the base frame handle the palette change, then forwards the same WM_PALETTECHANGED
    /// (785) to every child window so they can realize their palettes too.
    /// </summary>
    internal unsafe static void CMainFrame_OnPaletteChanged(CMainFrame* p, CWnd* pFocusWnd)
    {
        CFrameWnd_OnPaletteChanged((CFrameWnd*)p, pFocusWnd);
        // The frame's and the focus window's HWNDs are read from offset 32 of each CWnd; the
        // trailing 1 makes the broadcast reach all descendants, not only direct children.
        CWnd_SendMessageToDescendants(*(int*)((nint)p + 32), 785u, (uint)(*(int*)((nint)pFocusWnd + 32)), 0, 1, 0);
    }

    /// <summary>
    /// The close only goes ahead when the application answers wizard message 1024 with a nonzero
    /// value. A zero answer leaves the window open and skips all the teardown below.
    /// </summary>
    internal unsafe static void CMainFrame_OnClose(CMainFrame* p)
    {
        CBkupUtilApp* app = (CBkupUtilApp*)*(int*)((nint)AfxGetModuleState() + 4);
        if (CBkupUtilApp_OnWizardMessage(app, 1024u, (uint)CBkupUtilApp_GetWizardEvent(app), 0) != 0)
        {
            // Teardown order matters: the timer with ID 1 is killed and any active backup or
            // restore window is disabled before the base class destroys the frame.
            bvv(p);
            CBkupUtilApp_OnWizardMessage(app, 2u, 0u, 0);
            KillTimer(*(int*)((nint)p + 32), 1u);
            if (V4CommandHelper.GetActionState(V4Action.Backup) != ActionState.None)
                CBkupUtilApp_DisableWindow(app, V4Action.Backup);
            if (V4CommandHelper.GetActionState(V4Action.Restore) != ActionState.None)
                CBkupUtilApp_DisableWindow(app, V4Action.Restore);
            CFrameWnd_OnClose((CFrameWnd*)p);
        }
    }

    /// <summary>
    /// Both checks must pass for the session to end: the base frame first, then the application
    /// must answer wizard message 512 with exactly 1. Any other value, including other nonzero
    /// values, returns 0 and blocks logoff.
    /// </summary>
    internal unsafe static int CMainFrame_OnQueryEndSession(CMainFrame* p)
    {
        CBkupUtilApp* app = (CBkupUtilApp*)*(int*)((nint)AfxGetModuleState() + 4);
        if (CFrameWnd_OnQueryEndSession((CFrameWnd*)p) == 0)
            return 0;
        return (CBkupUtilApp_OnWizardMessage(app, 512u, 0u, 0) == 1) ? 1 : 0;
    }

    /// <summary>
    /// wParam 0 is the suspend query (PBT_APMQUERYSUSPEND). It is denied unless the application
    /// answers message 512 with exactly 1. Every other power event returns 1.
    /// </summary>
    internal unsafe static int CMainFrame_OnPowerBroadcast(CMainFrame* p, uint wParam, int lParam)
    {
        CBkupUtilApp* app = (CBkupUtilApp*)*(int*)((nint)AfxGetModuleState() + 4);
        if (wParam == 0 && CBkupUtilApp_OnWizardMessage(app, 512u, 0u, 0) != 1)
            return 1112363332;
        return 1;
    }

    internal unsafe static void bvr(CMainFrame* p) => cpr((CFrameWnd*)p);

    /// <summary>
    /// Stores the action ID from wParam at offset 280 before dispatching on lParam, so bwa and bwb,
    /// which read that field, act on the action chosen here. An lParam other than 1, 2 or 3 only
    /// updates the stored action.
    /// </summary>
    internal unsafe static int bvy(CMainFrame* p, uint wParam, int lParam)
    {
        CBkupUtilApp* app = (CBkupUtilApp*)*(int*)((nint)AfxGetModuleState() + 4);
        *(int*)((nint)p + 280) = (int)wParam;
        switch (lParam)
        {
            case 1:
                azw(app, (V4Action)wParam);
                break;

            case 2:
                bac(app, (V4Action)wParam);
                break;

            case 3:
                bab(app, (V4Action)wParam);
                break;
        }
        return 0;
    }

    /// <summary>
    /// Ends the whole process at once with exit code 0, so no frame teardown or wizard shutdown
    /// runs; the return is never reached.
    /// </summary>
    internal unsafe static int CMainFrame_OnDeviceManagerExited(CMainFrame* p, uint wParam, int lParam)
    {
        ExitProcess(0);
        return 0;
    }

    /// <summary>
    /// Uses the action last stored at offset 280 by bvy.
    /// </summary>
    internal unsafe static int bwa(CMainFrame* p, uint wParam, int lParam)
    {
        azx(*(int*)((nint)AfxGetModuleState() + 4), (V4Action)(*(int*)((nint)p + 280)));
        return 0;
    }

    /// <summary>
    /// Uses the stored action only when baa returns exactly 1.
    /// </summary>
    internal unsafe static int bwb(CMainFrame* p, uint wParam, int lParam)
    {
        CBkupUtilApp* app = (CBkupUtilApp*)*(int*)((nint)AfxGetModuleState() + 4);
        if (baa(app) == 1)
            azy(app, (V4Action)(*(int*)((nint)p + 280)));
        return 0;
    }

    /// <summary>
    /// Dynamic-creation factory: it allocates 512 bytes and constructs the view in place. If the
    /// constructor throws, the finally block frees the raw memory before the exception continues.
    /// If the allocation returns null, null is returned without constructing.
    /// </summary>
    internal unsafe static CObject* CTopMenuView_new()
    {
        CTopMenuView* memory = (CTopMenuView*)@new(512u);
        bool constructed = false;
        CTopMenuView* view;
        try
        {
            view = (memory != null) ? CTopMenuView_ctor(memory) : null;
            constructed = true;
        }
        finally
        {
            // constructed is set only after the constructor returns, so this runs only on an
            // exception.
            if (!constructed)
                ___CxxCallUnwindDelDtor((delegate*<void*, void>)&operator__delete, memory);
        }
        return (CObject*)view;
    }

    internal unsafe static CRuntimeClass* CTopMenuView_GetThisClass() => cgk();

    /// <summary>
    /// Binds dialog controls 1005 and 1009 to the member CWnd objects at offsets 196 and 352.
    /// </summary>
    internal unsafe static void CTopMenuView_DoDataExchange(CTopMenuView* p, CDataExchange* pDX)
    {
        DDX_Control(pDX, 1005, (CWnd*)((nint)p + 196));
        DDX_Control(pDX, 1009, (CWnd*)((nint)p + 352));
    }

    internal unsafe static void CTopMenuView_OnInitialUpdate(CTopMenuView* p) => CBaseView_OnInitialUpdate((CBaseView*)p);

    internal unsafe static AFX_MSGMAP* CTopMenuView_GetMessageMap(CTopMenuView* p) => CTopMenuView_GetThisMessageMap();

    internal unsafe static int CTopMenuView_OnWizardMessage(CTopMenuView* p, uint dwEventID, uint wParam, int lParam) => CBaseView_OnWizardMessage((CBaseView*)p, dwEventID, wParam, lParam);

    /// <summary>
    /// Saves wParam at offset 508 first, because bws later hands that field's address to bvt.
    /// </summary>
    internal unsafe static int bwq(CTopMenuView* p, uint wParam, int lParam)
    {
        *(int*)((nint)p + 508) = (int)wParam;
        bwn(p);
        return 0;
    }

    internal unsafe static int bwr(CTopMenuView* p, uint wParam, int lParam)
    {
        *(int*)((nint)p + 508) = (int)wParam;
        bwo(p);
        return 0;
    }

    /// <summary>
    /// Passes the address of the value saved at offset 508 to bvt, then shows the main window with
    /// SW_SHOW (5), repaints it at once and gives it focus. It returns 1 in every case.
    /// </summary>
    internal unsafe static int bws(CTopMenuView* p)
    {
        bvt((CMainFrame*)AfxGetMainWnd(), (int*)((nint)p + 508));
        CWnd_ShowWindow(AfxGetMainWnd(), 5);
        UpdateWindow(*(int*)((nint)AfxGetMainWnd() + 32));
        CWnd_SetFocus(AfxGetMainWnd());
        return 1;
    }

    internal unsafe static AFX_MSGMAP* CProcessCore_GetMessageMap(CProcessCore* p) => CProcessCore_GetThisMessageMap();

    /// <summary>
    /// On each timer tick it checks the device link. When the keep-alive fails, it tells the
    /// application with wizard message 2048. The timer ID is ignored.
    /// </summary>
    internal unsafe static void CProcessCore_OnTimer(CProcessCore* p, uint nIDEvent)
    {
        CBkupUtilApp* app = (CBkupUtilApp*)*(int*)((nint)AfxGetModuleState() + 4);
        if (CDevice_KeepConnection((CDevice*)*(int*)((nint)p + 120)) == 0)
            CBkupUtilApp_OnWizardMessage(app, 2048u, 0u, 0);
    }

    /// <summary>
    /// Fails with 0 when the flag at offset 140 is zero, without touching the device. Otherwise any
    /// nonzero device result becomes exactly 1.
    /// </summary>
    internal unsafe static int CProcessCore_GetMediaInfo(CProcessCore* p, an* aMediaInfo, int* nMediaNum)
    {
        if (*(int*)((nint)p + 140) == 0)
            return 0;
        return (CDevice_GetMediaInfo(*(int*)((nint)p + 120), aMediaInfo, nMediaNum) != 0) ? 1 : 0;
    }

    internal unsafe static int CProcessCore_GetDeviceInfo(CProcessCore* p, tagUTIL_DEVICEINFO* deviceInfo)
    {
        if (*(int*)((nint)p + 140) == 0)
            return 0;
        return (CDevice_GetDeviceInfo(*(int*)((nint)p + 120), deviceInfo) != 0) ? 1 : 0;
    }

    /// <summary>
    /// Progress callback during connection. It advances the dialog's progress bar at most once per
    /// 450 ms and reports whether to go on: 1 continues, 0 means the user cancelled.
    /// </summary>
    internal unsafe static int CommStateCallback(tagMTCP_COMMSTATE* commstate)
    {
        bool bContinue = true;
        AfxGetMainWnd();
        int* lastTickField = (int*)((nint)m_pProcessCore + 1024);
        int lastTick = *lastTickField;
        // Unsigned subtraction keeps the elapsed time right across a GetTickCount wrap-around.
        if (GetTickCount() - (uint)lastTick >= 450)
        {
            *lastTickField = lastTick + 450;
            if (m_pConnectProgressDlg != null)
            {
                // PBM_GETPOS (1032) reads the current position; the next step is capped at the
                // maximum kept at offset 1020. For example, with maximum 10, position 9 gives 10
                // and position 10 gives 11, which is clamped back to 10.
                int nextPos = SendMessageW(*(int*)((nint)m_pConnectProgressDlg + 304), 1032u, 0u, 0) + 1;
                int maxPos = *(int*)((nint)m_pProcessCore + 1020);
                int newPos = (nextPos >= maxPos) ? maxPos : nextPos;
                // PBM_SETPOS (1026) applies the clamped position.
                SendMessageW(*(int*)((nint)m_pConnectProgressDlg + 304), 1026u, (uint)newPos, 0);
            }
        }
        // Cancellation is checked on every call, even when the 450 ms throttle skipped the
        // progress update.
        if (m_pConnectProgressDlg != null)
            bContinue = CConnectProgressDlg_IsCanceled(m_pConnectProgressDlg) == 0;
        return bContinue ? 1 : 0;
    }

    /// <summary>
    /// Records the latest status at offset 160 of the process core and, like CommStateCallback,
    /// returns 0 once the progress dialog reports a cancel.
    /// </summary>
    internal unsafe static int StatusCallback(int nStatus)
    {
        bool bContinue = true;
        AfxGetMainWnd();
        *(int*)((nint)m_pProcessCore + 160) = nStatus;
        if (m_pConnectProgressDlg != null)
            bContinue = CConnectProgressDlg_IsCanceled(m_pConnectProgressDlg) == 0;
        return bContinue ? 1 : 0;
    }

    /// <summary>
    /// Builds on the base connection. After connecting it runs the check boz and then starts a
    /// backup session with the 10-byte buffer at offset 992. Each failure stores its own error
    /// section in nErrSec, 5 or 6, and disconnects so no half-opened connection is left.
    /// </summary>
    internal unsafe static int CBackupManager_Connect(CBackupManager* p, tagUTIL_MFPINFO* mi, char* pszPassword, int bSavePassword, int* nErrSec)
    {
        if (CProcessCore_Connect((CProcessCore*)p, mi, pszPassword, bSavePassword, nErrSec) == 0)
            return 0;
        if (boz(*(int*)((nint)p + 120)) == 0)
        {
            *nErrSec = 5;
            CProcessCore_Disconnect((CProcessCore*)p);
            return 0;
        }
        if (CDevice_BeginBackup(*(int*)((nint)p + 120), (byte*)((nint)p + 992), 10) == 0)
        {
            *nErrSec = 6;
            CProcessCore_Disconnect((CProcessCore*)p);
            return 0;
        }
        return 1;
    }

    /// <summary>
    /// Ends the backup session before dropping the connection. If ending the session fails, the
    /// connection is still closed, but 0 is returned whatever the disconnect result.
    /// </summary>
    internal unsafe static int CBackupManager_Disconnect(CBackupManager* p)
    {
        if (*(int*)((nint)p + 140) == 0)
            return 0;
        if (CDevice_EndBackup(*(int*)((nint)p + 120), (byte*)((nint)p + 992), 10) == 0)
        {
            CProcessCore_Disconnect((CProcessCore*)p);
            return 0;
        }
        return CProcessCore_Disconnect((CProcessCore*)p);
    }

    /// <summary>
    /// Rejects negative IDs and, when the flag at offset 140 is zero, skips the device call. It
    /// normalizes the result to 0 or 1.
    /// </summary>
    internal unsafe static int bxy(CBackupManager* p, int nID)
    {
        if (nID < 0)
            return 0;
        if (*(int*)((nint)p + 140) == 0)
            return 0;
        return (bpf(*(int*)((nint)p + 120), nID, (byte*)((nint)p + 992), 10) != 0) ? 1 : 0;
    }

    /// <summary>
    /// Mirror of CBackupManager_Connect for restore: base connect, then bpa, then begin restore. It
    /// returns error section 5 or 6 and disconnects on failure.
    /// </summary>
    internal unsafe static int CRestoreManager_Connect(CRestoreManager* p, tagUTIL_MFPINFO* mi, char* pszPassword, int bSavePassword, int* nErrSec)
    {
        if (CProcessCore_Connect((CProcessCore*)p, mi, pszPassword, bSavePassword, nErrSec) == 0)
            return 0;
        if (bpa(*(int*)((nint)p + 120)) == 0)
        {
            *nErrSec = 5;
            CProcessCore_Disconnect((CProcessCore*)p);
            return 0;
        }
        if (CDevice_BeginRestore(*(int*)((nint)p + 120), (byte*)((nint)p + 992), 10) == 0)
        {
            *nErrSec = 6;
            CProcessCore_Disconnect((CProcessCore*)p);
            return 0;
        }
        return 1;
    }

    /// <summary>
    /// Ends the restore session before disconnecting. A failed end still disconnects but returns 0.
    /// </summary>
    internal unsafe static int CRestoreManager_Disconnect(CRestoreManager* p)
    {
        if (*(int*)((nint)p + 140) == 0)
            return 0;
        if (CDevice_EndRestore(*(int*)((nint)p + 120), (byte*)((nint)p + 992), 10) == 0)
        {
            CProcessCore_Disconnect((CProcessCore*)p);
            return 0;
        }
        return CProcessCore_Disconnect((CProcessCore*)p);
    }

    /// <summary>
    /// Same guards as bxy: a negative ID or a zero flag at offset 140 returns 0 without a device
    /// call.
    /// </summary>
    internal unsafe static int byh(CRestoreManager* p, int nID)
    {
        if (nID < 0)
            return 0;
        if (*(int*)((nint)p + 140) == 0)
            return 0;
        return (bpg(*(int*)((nint)p + 120), nID, (byte*)((nint)p + 992), 10) != 0) ? 1 : 0;
    }

    internal unsafe static void CProtectOffDlg_DoDataExchange(CProtectOffDlg* p, CDataExchange* pDX)
    {
        DDX_Control(pDX, 1036, (CWnd*)((nint)p + 164));
        DDX_Text(pDX, 1036, (ATL.CStringW*)((nint)p + 280));
    }

    internal unsafe static AFX_MSGMAP* CProtectOffDlg_GetMessageMap(CProtectOffDlg* p) => CProtectOffDlg_GetThisMessageMap();

    /// <summary>
    /// In mode 1 (offset 160), WS_SYSMENU (0x80000) is removed, taking away the caption's close
    /// box. This matches OnCancel ignoring cancel in that mode.
    /// </summary>
    internal unsafe static int CProtectOffDlg_OnInitDialog(CProtectOffDlg* p)
    {
        CDialog_OnInitDialog((CDialog*)p);
        if (*(int*)((nint)p + 160) == 1)
            CWnd_ModifyStyle((CWnd*)p, 524288u, 0u, 0u);
        return 1;
    }

    /// <summary>
    /// Cancel depends on the mode at offset 160. Mode 1 never cancels. Mode 0 asks a Yes/No
    /// question (MB_YESNO|MB_ICONQUESTION) and closes only on IDYES (6). Any other mode closes at
    /// once.
    /// </summary>
    internal unsafe static void CProtectOffDlg_OnCancel(CProtectOffDlg* p)
    {
        int mode = *(int*)((nint)p + 160);
        if (mode != 1 && (mode != 0 || CBkupUtilApp_AfxMessageBox(2016u, 36u, uint.MaxValue) == 6))
            CDialog_OnCancel((CDialog*)p);
    }

    internal unsafe static void CProtectOffDlg_SetPasswd(CProtectOffDlg* p, sbyte* pszPasswd)
    {
        CAutoProtectInfo_SetNewPasswd((CAutoProtectInfo*)*(int*)((nint)p + 156), pszPasswd);
    }

    /// <summary>
    /// bmi runs on the object at offset 156 before the dialog closes with IDOK.
    /// </summary>
    internal unsafe static void CProtectOffDlg_OnOK(CProtectOffDlg* p)
    {
        bmi(*(int*)((nint)p + 156));
        CDialog_OnOK((CDialog*)p);
    }

    /// <summary>
    /// Sets the flag at offset 88 and always reports success.
    /// </summary>
    internal unsafe static int byz(CReportFile* p)
    {
        *(int*)((nint)p + 88) = 1;
        return 1;
    }

    /// <summary>
    /// Does nothing and returns 0 while the field at offset 32 is zero. Otherwise it stores the
    /// result and returns what bzk returns.
    /// </summary>
    internal unsafe static int CReportFile_SetResult(CReportFile* p, int nResult)
    {
        if (*(int*)((nint)p + 32) == 0)
            return 0;
        *(int*)((nint)p + 44) = nResult;
        return bzk(p);
    }

    internal unsafe static int bzl(CReportFile* p) => *(int*)((nint)p + 32);

    internal unsafe static AFX_MSGMAP* CRestoreView_GetMessageMap(CRestoreView* p) => CRestoreView_GetThisMessageMap();

    internal unsafe static void CRestoreView_OnButtonBack(CRestoreView* p) => CRestoreWizard_Back(*(int*)((nint)p + 196));

    internal unsafe static void CRestoreView_OnButtonNext(CRestoreView* p) => CRestoreWizard_Next((CRestoreWizard*)*(int*)((nint)p + 196));

    /// <summary>
    /// The question uses MB_DEFBUTTON2 (292 = Yes/No, question icon, No as default). IDYES (6)
    /// calls ccv with 1; any other answer goes to cdw.
    /// </summary>
    internal unsafe static void CRestoreView_OnButtonCancel(CRestoreView* p)
    {
        if (CBkupUtilApp_AfxMessageBox(2200u, 292u, uint.MaxValue) != 6)
            cdw((CRestoreWizard*)*(int*)((nint)p + 196));
        else
            ccv(*(int*)((nint)p + 196), 1, 0u);
    }

    /// <summary>
    /// cgu runs on the view before the wizard is asked to close.
    /// </summary>
    internal unsafe static void CRestoreView_OnButtonClose(CRestoreView* p)
    {
        cgu((CBaseView*)p);
        cdw((CRestoreWizard*)*(int*)((nint)p + 196));
    }

    /// <summary>
    /// A null wizard is refused and the previous pointer kept. Views forward their buttons through
    /// this pointer, so it must be set before any button is pressed.
    /// </summary>
    internal unsafe static int CRestoreView_SetRestoreWizard(CRestoreView* p, CRestoreWizard* pRestoreWizard)
    {
        if (pRestoreWizard == null)
            return 0;
        *(int*)((nint)p + 196) = (int)pRestoreWizard;
        return 1;
    }

    internal unsafe static int CRestoreView_OnWizardMessage(CRestoreView* p, uint dwEventID, uint wParam, int lParam) => CBaseView_OnWizardMessage((CBaseView*)p, dwEventID, wParam, lParam);

    internal unsafe static void CRestoreView1_DoDataExchange(CRestoreView1* p, CDataExchange* pDX)
    {
        DDX_Control(pDX, 1004, (CWnd*)((nint)p + 212));
        DDX_Control(pDX, 1006, (CWnd*)((nint)p + 328));
        DDX_Control(pDX, 1081, (CWnd*)((nint)p + 444));
        DDX_Control(pDX, 1023, (CWnd*)((nint)p + 564));
        DDX_Control(pDX, 1069, (CWnd*)((nint)p + 680));
        DDX_Control(pDX, 1071, (CWnd*)((nint)p + 820));
        DDX_Control(pDX, 1160, (CWnd*)((nint)p + 960));
        DDX_Control(pDX, 1170, (CWnd*)((nint)p + 1100));
        DDX_Control(pDX, 1040, (CWnd*)((nint)p + 1216));
        DDX_Control(pDX, 1003, (CWnd*)((nint)p + 1332));
        DDX_Control(pDX, 1058, (CWnd*)((nint)p + 1448));
    }

    /// <summary>
    /// After base setup it bolds the two label controls at offsets 680 and 960 and passes three
    /// edit controls to cgy.
    /// </summary>
    internal unsafe static void CRestoreView1_OnInitialUpdate(CRestoreView1* p)
    {
        CBaseView_OnInitialUpdate((CBaseView*)p);
        CBoldText_SetBold((CBoldText*)((nint)p + 680), 1);
        CBoldText_SetBold((CBoldText*)((nint)p + 960), 1);
        cgy((CBaseView*)p, (CEdit*)((nint)p + 212));
        cgy((CBaseView*)p, (CEdit*)((nint)p + 328));
        cgy((CBaseView*)p, (CEdit*)((nint)p + 1332));
    }

    internal unsafe static AFX_MSGMAP* CRestoreView1_GetMessageMap(CRestoreView1* p) => CRestoreView1_GetThisMessageMap();

    internal unsafe static void CRestoreView2_DoDataExchange(CRestoreView2* p, CDataExchange* pDX)
    {
        DDX_Control(pDX, 1003, (CWnd*)((nint)p + 348));
        DDX_Control(pDX, 1081, (CWnd*)((nint)p + 580));
        DDX_Control(pDX, 1004, (CWnd*)((nint)p + 700));
        DDX_Control(pDX, 1069, (CWnd*)((nint)p + 816));
        DDX_Control(pDX, 1071, (CWnd*)((nint)p + 956));
        DDX_Control(pDX, 1160, (CWnd*)((nint)p + 1096));
        DDX_Control(pDX, 1161, (CWnd*)((nint)p + 464));
        DDX_Control(pDX, 1063, (CWnd*)((nint)p + 232));
        // Both edit texts are capped at 64 characters during validation. A longer entry makes the
        // data exchange fail.
        DDX_Text(pDX, 1004, (ATL.CStringW*)((nint)p + 1236));
        DDV_MaxChars(pDX, (ATL.CStringW*)((nint)p + 1236), 64);
        DDX_Control(pDX, 1076, (CWnd*)((nint)p + 1240));
        DDX_Control(pDX, 1037, (CWnd*)((nint)p + 1356));
        DDX_Text(pDX, 1037, (ATL.CStringW*)((nint)p + 1472));
        DDV_MaxChars(pDX, (ATL.CStringW*)((nint)p + 1472), 64);
    }

    internal unsafe static void CRestoreView2_OnInitialUpdate(CRestoreView2* p)
    {
        CBaseView_OnInitialUpdate((CBaseView*)p);
        CBoldText_SetBold((CBoldText*)((nint)p + 816), 1);
        CBoldText_SetBold((CBoldText*)((nint)p + 1096), 1);
    }

    internal unsafe static AFX_MSGMAP* CRestoreView2_GetMessageMap(CRestoreView2* p) => CRestoreView2_GetThisMessageMap();

    /// <summary>
    /// BM_GETCHECK (240) goes to the HWND at offset 264, which is the window handle of the radio
    /// control bound at offset 232. A result of exactly 1 (checked) enables the two controls at
    /// 1240 and 1356; any other state disables them.
    /// </summary>
    internal unsafe static void CRestoreView2_OnRadioLocalPC(CRestoreView2* p)
    {
        bool bChecked = SendMessageW(*(int*)((nint)p + 264), 240u, 0u, 0) == 1;
        CWnd_EnableWindow((CWnd*)((nint)p + 1240), bChecked ? 1 : 0);
        CWnd_EnableWindow((CWnd*)((nint)p + 1356), bChecked ? 1 : 0);
    }

    internal unsafe static void CRestoreView3_DoDataExchange(CRestoreView3* p, CDataExchange* pDX)
    {
        DDX_Control(pDX, 1085, (CWnd*)((nint)p + 200));
        DDX_Control(pDX, 1006, (CWnd*)((nint)p + 316));
        DDX_Control(pDX, 1081, (CWnd*)((nint)p + 432));
        DDX_Control(pDX, 1013, (CWnd*)((nint)p + 552));
        DDX_Control(pDX, 1069, (CWnd*)((nint)p + 668));
        DDX_Control(pDX, 1071, (CWnd*)((nint)p + 808));
        DDX_Control(pDX, 1160, (CWnd*)((nint)p + 948));
        DDX_Control(pDX, 1170, (CWnd*)((nint)p + 1088));
        DDX_Control(pDX, 1040, (CWnd*)((nint)p + 1204));
        DDX_Control(pDX, 1003, (CWnd*)((nint)p + 1320));
    }

    internal unsafe static void CRestoreView3_OnInitialUpdate(CRestoreView3* p)
    {
        CBaseView_OnInitialUpdate((CBaseView*)p);
        CBoldText_SetBold((CBoldText*)((nint)p + 668), 1);
        CBoldText_SetBold((CBoldText*)((nint)p + 948), 1);
        cgy((CBaseView*)p, (CEdit*)((nint)p + 316));
        cgy((CBaseView*)p, (CEdit*)((nint)p + 1320));
    }

    internal unsafe static AFX_MSGMAP* CRestoreView3_GetMessageMap(CRestoreView3* p) => CRestoreView3_GetThisMessageMap();

    internal unsafe static void CRestoreView3_OnButtonNext(CRestoreView3* p) => CRestoreWizard_Next((CRestoreWizard*)*(int*)((nint)p + 196));

    internal unsafe static void CRestoreView4_DoDataExchange(CRestoreView4* p, CDataExchange* pDX)
    {
        DDX_Control(pDX, 1085, (CWnd*)((nint)p + 212));
        DDX_Control(pDX, 1006, (CWnd*)((nint)p + 328));
        DDX_Control(pDX, 2, (CWnd*)((nint)p + 444));
        DDX_Control(pDX, 1081, (CWnd*)((nint)p + 560));
        DDX_Control(pDX, 1069, (CWnd*)((nint)p + 680));
        DDX_Control(pDX, 1071, (CWnd*)((nint)p + 820));
        DDX_Control(pDX, 1160, (CWnd*)((nint)p + 960));
        DDX_Control(pDX, 1004, (CWnd*)((nint)p + 1100));
        DDX_Control(pDX, 1046, (CWnd*)((nint)p + 1332));
        DDX_Control(pDX, 1170, (CWnd*)((nint)p + 1448));
        DDX_Control(pDX, 1048, (CWnd*)((nint)p + 1564));
        DDX_Control(pDX, 1049, (CWnd*)((nint)p + 1680));
        DDX_Control(pDX, 1060, (CWnd*)((nint)p + 1796));
        DDX_Control(pDX, 1003, (CWnd*)((nint)p + 1912));
    }

    internal unsafe static void CRestoreView4_OnInitialUpdate(CRestoreView4* p)
    {
        CBaseView_OnInitialUpdate((CBaseView*)p);
        CBoldText_SetBold((CBoldText*)((nint)p + 680), 1);
        CBoldText_SetBold((CBoldText*)((nint)p + 960), 1);
        cgy((CBaseView*)p, (CEdit*)((nint)p + 328));
        cgy((CBaseView*)p, (CEdit*)((nint)p + 1912));
    }

    internal unsafe static AFX_MSGMAP* CRestoreView4_GetMessageMap(CRestoreView4* p) => CRestoreView4_GetThisMessageMap();

    /// <summary>
    /// Stores the standard information (32516) and error (32513) system icons at offsets 200 and
    /// 204 before styling labels and edits.
    /// </summary>
    internal unsafe static void CRestoreView5_OnInitialUpdate(CRestoreView5* p)
    {
        CBaseView_OnInitialUpdate((CBaseView*)p);
        *(int*)((nint)p + 200) = (int)LoadIconW(0, 32516);
        *(int*)((nint)p + 204) = (int)LoadIconW(0, 32513);
        CBoldText_SetBold((CBoldText*)((nint)p + 676), 1);
        CBoldText_SetBold((CBoldText*)((nint)p + 956), 1);
        cgy((CBaseView*)p, (CEdit*)((nint)p + 208));
        cgy((CBaseView*)p, (CEdit*)((nint)p + 324));
        cgy((CBaseView*)p, (CEdit*)((nint)p + 1328));
    }

    internal unsafe static void CRestoreView5_DoDataExchange(CRestoreView5* p, CDataExchange* pDX)
    {
        DDX_Control(pDX, 1006, (CWnd*)((nint)p + 208));
        DDX_Control(pDX, 1003, (CWnd*)((nint)p + 324));
        DDX_Control(pDX, 1015, (CWnd*)((nint)p + 440));
        DDX_Control(pDX, 1081, (CWnd*)((nint)p + 556));
        DDX_Control(pDX, 1069, (CWnd*)((nint)p + 676));
        DDX_Control(pDX, 1071, (CWnd*)((nint)p + 816));
        DDX_Control(pDX, 1160, (CWnd*)((nint)p + 956));
        DDX_Control(pDX, 1170, (CWnd*)((nint)p + 1096));
        DDX_Control(pDX, 1053, (CWnd*)((nint)p + 1212));
        DDX_Control(pDX, 1077, (CWnd*)((nint)p + 1328));
        DDX_Control(pDX, 1054, (CWnd*)((nint)p + 1444));
    }

    internal unsafe static AFX_MSGMAP* CRestoreView5_GetMessageMap(CRestoreView5* p) => CRestoreView5_GetThisMessageMap();

    /// <summary>
    /// Opens the report file through the wizard.
    /// </summary>
    internal unsafe static void CRestoreView5_OnButtonCancel(CRestoreView5* p) => CRestoreWizard_OpenReportFile((CRestoreWizard*)*(int*)((nint)p + 196));

    /// <summary>
    /// Quits the wizard, then posts WM_CLOSE (16) to the main window. Posting queues the close
    /// until this handler has returned.
    /// </summary>
    internal unsafe static void CRestoreView5_OnButtonDone(CRestoreView5* p)
    {
        CRestoreWizard_Quit(*(int*)((nint)p + 196), 0);
        PostMessageW(*(int*)((nint)AfxGetMainWnd() + 32), 16u, 0u, 0);
    }

    internal unsafe static void CRestoreView5_OnShowWindow(CRestoreView5* p)
    {
    }

    internal unsafe static void CRstrPassDlg_DoDataExchange(CRstrPassDlg* p, CDataExchange* pDX)
    {
        DDX_Control(pDX, 1054, (CWnd*)((nint)p + 156));
        DDX_Control(pDX, 1036, (CWnd*)((nint)p + 272));
        DDX_Text(pDX, 1036, (ATL.CStringW*)((nint)p + 388));
    }

    internal unsafe static AFX_MSGMAP* CRstrPassDlg_GetMessageMap(CRstrPassDlg* p) => CRstrPassDlg_GetThisMessageMap();

    /// <summary>
    /// Shows the standard information icon on the static control at offset 156 through STM_SETICON
    /// (368), using that control's HWND at offset 188. Returns 0 because focus was set by hand on
    /// the password edit; returning nonzero would let the dialog move focus.
    /// </summary>
    internal unsafe static int CRstrPassDlg_OnInitDialog(CRstrPassDlg* p)
    {
        CDialog_OnInitDialog((CDialog*)p);
        HICON__* hIcon = LoadIconW(0, 32516);
        *(int*)((nint)p + 152) = (int)hIcon;
        SendMessageW(*(int*)((nint)p + 188), 368u, (uint)hIcon, 0);
        CWnd_SetFocus((CWnd*)((nint)p + 272));
        return 0;
    }

    /// <summary>
    /// An empty password after UpdateData keeps the dialog open: it records error code 306, shows
    /// message 2213 and returns focus to the edit box.
    /// </summary>
    internal unsafe static void CRstrPassDlg_OnOK(CRstrPassDlg* p)
    {
        CWnd_UpdateData((CWnd*)p, 1);
        if (CSimpleStringT_GetLength((ATL.CSimpleStringT*)((nint)p + 388)) <= 0)
        {
            CBkupUtilApp_SetLastErrorCode(306u);
            CBkupUtilApp_AfxMessageBox(2213u, 64u, uint.MaxValue);
            CWnd_SetFocus((CWnd*)((nint)p + 272));
        }
        else
            CDialog_OnOK((CDialog*)p);
    }

    internal unsafe static int CRstrPassDlg_OnHelpInfo(CRstrPassDlg* p, tagHELPINFO* pHelpInfo)
    {
        CRstrPassDlg_OnHelp(p);
        return 1;
    }

    /// <summary>
    /// Opens help topic 131246 with command 15 through the application's HtmlHelp wrapper.
    /// </summary>
    internal unsafe static void CRstrPassDlg_OnHelp(CRstrPassDlg* p) => CBkupUtilApp_HtmlHelp(*(int*)((nint)AfxGetModuleState() + 4), 15u, 131246u);

    internal unsafe static int CRstrPassDlg_GetPassword(CRstrPassDlg* p, ATL.CStringW* strPassword)
    {
        CStringW_op_assign(strPassword, (ATL.CStringW*)((nint)p + 388));
        return 1;
    }

    /// <summary>
    /// Picks the handler from the current view's offset from VIEWID_RESTORE1, so views 1 to 4 each
    /// have their own step. Any other view, before or after them, returns 0 with no action.
    /// </summary>
    internal unsafe static int CRestoreWizard_Next(CRestoreWizard* p)
    {
        int result;
        switch ((int)CViewManager_GetCurrentViewID(*(int*)((nint)p + 28)) - (int)UTIL_VIEWID.VIEWID_RESTORE1)
        {
            case 0:
                result = CRestoreWizard_NextFromView1(p, 1);
                break;

            case 1:
                result = CRestoreWizard_NextFromView2(p, 1);
                break;

            case 2:
                result = CRestoreWizard_NextFromView3(p, 1);
                break;

            case 3:
                result = CRestoreWizard_NextFromView4(p, 1);
                break;

            default:
                return 0;
        }
        return (result != 0) ? 1 : 0;
    }

    /// <summary>
    /// Opens the report path stored at offset 1051028 with the shell's default action. ShellExecute
    /// signals success with a value above 32. Lower values are errors: 27 (SE_ERR_ASSOCINCOMPLETE)
    /// and 31 (SE_ERR_NOASSOC) each get their own error code and message, and every other failure
    /// shares code 120.
    /// </summary>
    internal unsafe static int CRestoreWizard_OpenReportFile(CRestoreWizard* p)
    {
        HINSTANCE__* hInstance = ShellExecuteW(0, 0, CSimpleStringT_GetString((ATL.CSimpleStringT*)((nint)p + 1051028)), 0, 0, 1);
        if ((nint)hInstance > 32)
            return 1;
        if ((nint)hInstance == 27)
        {
            CBkupUtilApp_SetLastErrorCode(118u);
            CBkupUtilApp_AfxMessageBox(2011u, 48u, uint.MaxValue);
        }
        else if ((nint)hInstance == 31)
        {
            CBkupUtilApp_SetLastErrorCode(119u);
            CBkupUtilApp_AfxMessageBox(2010u, 48u, uint.MaxValue);
        }
        else
        {
            CBkupUtilApp_SetLastErrorCode(120u);
            CBkupUtilApp_AfxMessageBox(2012u, 48u, uint.MaxValue);
        }
        return 0;
    }

    internal unsafe static int CRestoreWizard_GetMfpInfoList(CRestoreWizard* p, CMfpInfoList* objMfpInfoList)
    {
        CAppData_GetMfpList((CAppData*)*(int*)((nint)p + 16), objMfpInfoList);
        return 1;
    }

    /// <summary>
    /// Copies entry nTargetIndex of the list at offset 20 into the target record at offset 1050060.
    /// It returns 0 when the list lookup fails.
    /// </summary>
    internal unsafe static int CRestoreWizard_SetTarget(CRestoreWizard* p, int nTargetIndex)
    {
        return (CMfpInfoList_GetAt(*(int*)((nint)p + 20), nTargetIndex, (tagUTIL_MFPINFOEX*)((nint)p + 1050060)) != 0) ? 1 : 0;
    }

    internal unsafe static int CRestoreWizard_GetPassword(CRestoreWizard* p, ATL.CStringW* strPassword)
    {
        CStringW_op_assign(strPassword, (ATL.CStringW*)((nint)p + 1051016));
        return 1;
    }

    internal unsafe static int cdi(CRestoreWizard* p) => *(int*)((nint)p + 370);

    internal unsafe static int cdj(CRestoreWizard* p) => *(int*)((nint)p + 1051024);

    internal unsafe static int CRestoreWizard_GetPassConfirm(CRestoreWizard* p, ATL.CStringW* strPassConfirm)
    {
        CStringW_op_assign(strPassConfirm, (ATL.CStringW*)((nint)p + 1051020));
        return 1;
    }

    internal unsafe static int CRestoreWizard_GetLocale(CRestoreWizard* p, uint* lcLocale) => CAppData_GetLocale((CAppData*)*(int*)((nint)p + 16), lcLocale);

    internal unsafe static int CRestoreWizard_GetSaveDir(CRestoreWizard* p, ATL.CStringW* strSaveDir)
    {
        CStringW_op_assign(strSaveDir, (ATL.CStringW*)((nint)p + 48));
        return 1;
    }

    internal unsafe static int CRestoreWizard_GetBackupDir(CRestoreWizard* p, ATL.CStringW* strBackupDir)
    {
        CStringW_op_assign(strBackupDir, (ATL.CStringW*)((nint)p + 52));
        return 1;
    }

    internal unsafe static int CRestoreWizard_GetSizeFinish(CRestoreWizard* p, uint* dwSizeFinish) => CProcessCore_GetSizeFinish(*(int*)((nint)p + 24), dwSizeFinish);

    internal unsafe static int CRestoreWizard_GetReportFile(CRestoreWizard* p, ATL.CStringW* strReportFile)
    {
        CStringW_op_assign(strReportFile, (ATL.CStringW*)((nint)p + 1051028));
        return 1;
    }

    /// <summary>
    /// Only a value of exactly 1 is recorded, and nothing here clears it. Once set, GetResult keeps
    /// reporting it.
    /// </summary>
    internal unsafe static int CRestoreWizard_SetCanceled(CRestoreWizard* p, int bCanceled)
    {
        if (bCanceled == 1)
            *(int*)((nint)p + 1051032) = 1;
        return 1;
    }

    internal unsafe static int CRestoreWizard_GetResult(CRestoreWizard* p, int* nResult)
    {
        *nResult = *(int*)((nint)p + 1051032);
        return 1;
    }

    internal unsafe static int cdt(CRestoreWizard* p) => *(int*)((nint)p + 12);

    /// <summary>
    /// Hands the wizard step 2 to ccv only when both application checks azr and azs return exactly
    /// 1. Otherwise it returns 0 and leaves the wizard as it was.
    /// </summary>
    internal unsafe static int cdw(CRestoreWizard* p)
    {
        CBkupUtilApp* app = (CBkupUtilApp*)*(int*)((nint)AfxGetModuleState() + 4);
        if (azr(app) == 1 && azs(app) == 1)
        {
            ccv(p, 2, 0u);
            return 1;
        }
        return 0;
    }

    internal unsafe static int CRestoreWizard_GetBackupSize(CRestoreWizard* p, uint* dwBackupSize) => CBkupUtilApp_GetBackupImageSizeKB((CBkupUtilApp*)*(int*)((nint)AfxGetModuleState() + 4), (tagUTIL_BACKUPINFO*)((nint)p + 370), dwBackupSize);

    /// <summary>
    /// The byte at offset 379 chooses the source: 128 reads the size at offset 485, any other value
    /// the one at 450.
    /// </summary>
    internal unsafe static int CRestoreWizard_GetDataSize(CRestoreWizard* p, uint* dwDataSize)
    {
        if (*(byte*)((nint)p + 379) == 128)
            *(int*)dwDataSize = *(int*)((nint)p + 485);
        else
            *(int*)dwDataSize = *(int*)((nint)p + 450);
        return 1;
    }

    internal static int cec() => 1;

    /// <summary>
    /// Returns the last UTF-16 unit of a zero-terminated string, or '\0' for a null or empty one.
    /// For "C:\" the scan stops after 3 units, so index 2, '\', is returned.
    /// </summary>
    [return: MarshalAs(UnmanagedType.U2)]
    internal unsafe static char GetLastChar(char* pszPath)
    {
        if (pszPath == null)
            return '\0';
        char* ptr = pszPath;
        if (*(ushort*)pszPath != (ushort)0)
        {
            do
            {
                ptr++;
            }while (*(ushort*)ptr != (ushort)0);
        }
        // The byte distance is halved to get the count of 2-byte characters.
        int length = (int)((nint)ptr - (nint)pszPath) >> 1;
        return (length <= 0) ? '\0' : (char)*(ushort*)(length * 2 + (nint)pszPath - 2);
    }

    /// <summary>
    /// Widens to 64 bits before scaling, so large sizes do not wrap. For example, 4,194,304 KB
    /// becomes 4,294,967,296 bytes, one more than the largest uint.
    /// </summary>
    internal unsafe static int FormatSizeKB(uint dwKiroByte, ATL.CStringW* strSpace, uint lcLocale, int nRounding) => FormatByteSize(dwKiroByte * 1024L, strSpace, 1, lcLocale, nRounding);

    /// <summary>
    /// Busy-waits for nWaitTime milliseconds and keeps the thread and its message loop occupied the
    /// whole time. Unsigned subtraction keeps the test right across a tick-count wrap-around.
    /// </summary>
    internal static void Wait(uint nWaitTime)
    {
        uint start = GetTickCount();
        while (GetTickCount() - start < nWaitTime)
            ;
    }

    /// <summary>
    /// Returns 1 when every character passes iswascii. A null pointer gives 0, while an empty
    /// string gives 1 because the loop never runs.
    /// </summary>
    internal unsafe static int IsAsciiString(char* lpszSrc)
    {
        if (lpszSrc == null)
            return 0;
        char* ptr = lpszSrc;
        if (*(ushort*)lpszSrc != (ushort)0)
        {
            do
            {
                ptr++;
            }while (*(ushort*)ptr != 0);
        }
        int length = (int)((nint)ptr - (nint)lpszSrc) >> 1;
        for (int i = 0; i < length; i++)
            if (iswascii(*(ushort*)(i * 2 + (nint)lpszSrc)) == 0)
                return 0;
        return 1;
    }

    internal static int IsAdministrator() => IsUserAnAdmin();

    /// <summary>
    /// The mode bit at offset 24 of the archive is set when loading. When storing, the element
    /// count at offset 8 is written first. When loading, the count is read and the array resized to
    /// it first. Either way, the elements at offset 4 are then handled with that count.
    /// </summary>
    internal unsafe static void CArray_Serialize(fq* p, CArchive* ar)
    {
        if ((*(int*)((nint)ar + 24) & 1) == 0)
            CArchive_WriteCount(ar, (uint)*(int*)((nint)p + 8));
        else
            CArray_SetSize(p, (int)CArchive_ReadCount(ar), -1);
        SerializeElements(ar, *(int*)((nint)p + 4), *(int*)((nint)p + 8));
    }
}
}
