using System.Runtime.InteropServices;

namespace DRADEVIO.bt.psda.Plugin.HDDBK
{
internal unsafe partial class Module1
{
    internal unsafe static void bvn(CMainFrame* p, CWnd* pFocusWnd)
    {
        cpu((CFrameWnd*)p, pFocusWnd);
        cpg(*(int*)((nint)p + 32), 785u, (uint)(*(int*)((nint)pFocusWnd + 32)), 0, 1, 0);
    }

    internal unsafe static void bvo(CMainFrame* p)
    {
        CBkupUtilApp* app = (CBkupUtilApp*)*(int*)((nint)AfxGetModuleState() + 4);
        if (azg(app, 1024u, (uint)CBkupUtilApp_GetWizardEvent(app), 0) != 0)
        {
            bvv(p);
            azg(app, 2u, 0u, 0);
            KillTimer(*(int*)((nint)p + 32), 1u);
            if (DRADEVIO.bt.psda.Plugin.HDDBK.V4CommandHelper.GetActionState((DRADEVIO.bt.psda.Plugin.HDDBK.V4Action)0) != (DRADEVIO.bt.psda.Plugin.HDDBK.ActionState)0)
                CBkupUtilApp_DisableWindow(app, (DRADEVIO.bt.psda.Plugin.HDDBK.V4Action)0);
            if (DRADEVIO.bt.psda.Plugin.HDDBK.V4CommandHelper.GetActionState((DRADEVIO.bt.psda.Plugin.HDDBK.V4Action)1) != (DRADEVIO.bt.psda.Plugin.HDDBK.ActionState)0)
                CBkupUtilApp_DisableWindow(app, (DRADEVIO.bt.psda.Plugin.HDDBK.V4Action)1);
            cps((CFrameWnd*)p);
        }
    }

    internal unsafe static int bvp(CMainFrame* p)
    {
        CBkupUtilApp* app = (CBkupUtilApp*)*(int*)((nint)AfxGetModuleState() + 4);
        if (cpt((CFrameWnd*)p) == 0)
            return 0;
        return (azg(app, 512u, 0u, 0) == 1) ? 1 : 0;
    }

    internal unsafe static int bvq(CMainFrame* p, uint wParam, int lParam)
    {
        CBkupUtilApp* app = (CBkupUtilApp*)*(int*)((nint)AfxGetModuleState() + 4);
        if (wParam == 0 && azg(app, 512u, 0u, 0) != 1)
            return 1112363332;
        return 1;
    }

    internal unsafe static void bvr(CMainFrame* p) => cpr((CFrameWnd*)p);

    internal unsafe static int bvy(CMainFrame* p, uint wParam, int lParam)
    {
        CBkupUtilApp* app = (CBkupUtilApp*)*(int*)((nint)AfxGetModuleState() + 4);
        *(int*)((nint)p + 280) = (int)wParam;
        switch (lParam)
        {
            case 1:
                azw(app, (DRADEVIO.bt.psda.Plugin.HDDBK.V4Action)(int)wParam);
                break;

            case 2:
                bac(app, (DRADEVIO.bt.psda.Plugin.HDDBK.V4Action)(int)wParam);
                break;

            case 3:
                bab(app, (DRADEVIO.bt.psda.Plugin.HDDBK.V4Action)(int)wParam);
                break;
        }
        return 0;
    }

    internal unsafe static int bvz(CMainFrame* p, uint wParam, int lParam)
    {
        ExitProcess(0);
        return 0;
    }

    internal unsafe static int bwa(CMainFrame* p, uint wParam, int lParam)
    {
        azx(*(int*)((nint)AfxGetModuleState() + 4), (DRADEVIO.bt.psda.Plugin.HDDBK.V4Action)(*(int*)((nint)p + 280)));
        return 0;
    }

    internal unsafe static int bwb(CMainFrame* p, uint wParam, int lParam)
    {
        CBkupUtilApp* app = (CBkupUtilApp*)*(int*)((nint)AfxGetModuleState() + 4);
        if (baa(app) == 1)
            azy(app, (DRADEVIO.bt.psda.Plugin.HDDBK.V4Action)(*(int*)((nint)p + 280)));
        return 0;
    }

    internal unsafe static CObject* bwc()
    {
        CTopMenuView* memory = (CTopMenuView*)@new(512u);
        bool constructed = false;
        CTopMenuView* view;
        try
        {
            view = (memory != null) ? bwg(memory) : null;
            constructed = true;
        }
        finally
        {
            if (!constructed)
                ___CxxCallUnwindDelDtor((delegate*<void*, void>)&awg, memory);
        }
        return (CObject*)view;
    }

    internal unsafe static CRuntimeClass* bwd() => cgk();

    internal unsafe static void bwj(CTopMenuView* p, CDataExchange* pDX)
    {
        DDX_Control(pDX, 1005, (CWnd*)((nint)p + 196));
        DDX_Control(pDX, 1009, (CWnd*)((nint)p + 352));
    }

    internal unsafe static void bwk(CTopMenuView* p) => cgp((CBaseView*)p);

    internal unsafe static AFX_MSGMAP* bwl(CTopMenuView* p) => bwm();

    internal unsafe static int bwp(CTopMenuView* p, uint dwEventID, uint wParam, int lParam) => cgx((CBaseView*)p, dwEventID, wParam, lParam);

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

    internal unsafe static int bws(CTopMenuView* p)
    {
        bvt((CMainFrame*)AfxGetMainWnd(), (int*)((nint)p + 508));
        ckv(AfxGetMainWnd(), 5);
        UpdateWindow(*(int*)((nint)AfxGetMainWnd() + 32));
        clz(AfxGetMainWnd());
        return 1;
    }

    internal unsafe static AFX_MSGMAP* bww(CProcessCore* p) => bwx();

    internal unsafe static void bwy(CProcessCore* p, uint nIDEvent)
    {
        CBkupUtilApp* app = (CBkupUtilApp*)*(int*)((nint)AfxGetModuleState() + 4);
        if (bpt((CDevice*)*(int*)((nint)p + 120)) == 0)
            azg(app, 2048u, 0u, 0);
    }

    internal unsafe static int bxe(CProcessCore* p, an* aMediaInfo, int* nMediaNum)
    {
        if (*(int*)((nint)p + 140) == 0)
            return 0;
        return (bph(*(int*)((nint)p + 120), aMediaInfo, nMediaNum) != 0) ? 1 : 0;
    }

    internal unsafe static int bxm(CProcessCore* p, tagUTIL_DEVICEINFO* deviceInfo)
    {
        if (*(int*)((nint)p + 140) == 0)
            return 0;
        return (bpy(*(int*)((nint)p + 120), deviceInfo) != 0) ? 1 : 0;
    }

    internal unsafe static int bxr(tagMTCP_COMMSTATE* commstate)
    {
        bool flag = true;
        AfxGetMainWnd();
        CProcessCore* lastTickField = (CProcessCore*)((nint)aji + 1024);
        int lastTick = *(int*)lastTickField;
        uint lastTickValue = (uint)lastTick;
        if (GetTickCount() - lastTickValue >= 450)
        {
            *(int*)lastTickField = lastTick + 450;
            if (ahi != null)
            {
                int nextPos = SendMessageW(*(int*)((nint)ahi + 304), 1032u, 0u, 0) + 1;
                int maxPos = *(int*)((nint)aji + 1020);
                int newPos = (nextPos >= maxPos) ? maxPos : nextPos;
                SendMessageW(*(int*)((nint)ahi + 304), 1026u, (uint)newPos, 0);
            }
        }
        if (ahi != null)
            flag = brx(ahi) == 0;
        return flag ? 1 : 0;
    }

    internal unsafe static int bxs(int nStatus)
    {
        bool flag = true;
        AfxGetMainWnd();
        *(int*)((nint)aji + 160) = nStatus;
        if (ahi != null)
            flag = brx(ahi) == 0;
        return flag ? 1 : 0;
    }

    internal unsafe static int bxw(CBackupManager* p, tagUTIL_MFPINFO* mi, char* pszPassword, int bSavePassword, int* nErrSec)
    {
        if (bxc((CProcessCore*)p, mi, pszPassword, bSavePassword, nErrSec) == 0)
            return 0;
        if (boz(*(int*)((nint)p + 120)) == 0)
        {
            *nErrSec = 5;
            bxd((CProcessCore*)p);
            return 0;
        }
        if (bpb(*(int*)((nint)p + 120), (byte*)((nint)p + 992), 10) == 0)
        {
            *nErrSec = 6;
            bxd((CProcessCore*)p);
            return 0;
        }
        return 1;
    }

    internal unsafe static int bxx(CBackupManager* p)
    {
        if (*(int*)((nint)p + 140) == 0)
            return 0;
        if (bpd(*(int*)((nint)p + 120), (byte*)((nint)p + 992), 10) == 0)
        {
            bxd((CProcessCore*)p);
            return 0;
        }
        return bxd((CProcessCore*)p);
    }

    internal unsafe static int bxy(CBackupManager* p, int nID)
    {
        if (nID < 0)
            return 0;
        if (*(int*)((nint)p + 140) == 0)
            return 0;
        return (bpf(*(int*)((nint)p + 120), nID, (byte*)((nint)p + 992), 10) != 0) ? 1 : 0;
    }

    internal unsafe static int byf(CRestoreManager* p, tagUTIL_MFPINFO* mi, char* pszPassword, int bSavePassword, int* nErrSec)
    {
        if (bxc((CProcessCore*)p, mi, pszPassword, bSavePassword, nErrSec) == 0)
            return 0;
        if (bpa(*(int*)((nint)p + 120)) == 0)
        {
            *nErrSec = 5;
            bxd((CProcessCore*)p);
            return 0;
        }
        if (bpc(*(int*)((nint)p + 120), (byte*)((nint)p + 992), 10) == 0)
        {
            *nErrSec = 6;
            bxd((CProcessCore*)p);
            return 0;
        }
        return 1;
    }

    internal unsafe static int byg(CRestoreManager* p)
    {
        if (*(int*)((nint)p + 140) == 0)
            return 0;
        if (bpe(*(int*)((nint)p + 120), (byte*)((nint)p + 992), 10) == 0)
        {
            bxd((CProcessCore*)p);
            return 0;
        }
        return bxd((CProcessCore*)p);
    }

    internal unsafe static int byh(CRestoreManager* p, int nID)
    {
        if (nID < 0)
            return 0;
        if (*(int*)((nint)p + 140) == 0)
            return 0;
        return (bpg(*(int*)((nint)p + 120), nID, (byte*)((nint)p + 992), 10) != 0) ? 1 : 0;
    }

    internal unsafe static void byo(CProtectOffDlg* p, CDataExchange* pDX)
    {
        DDX_Control(pDX, 1036, (CWnd*)((nint)p + 164));
        DDX_Text(pDX, 1036, (ATL.ah*)((nint)p + 280));
    }

    internal unsafe static AFX_MSGMAP* byp(CProtectOffDlg* p) => byq();

    internal unsafe static int byr(CProtectOffDlg* p)
    {
        cox((CDialog*)p);
        if (*(int*)((nint)p + 160) == 1)
            cmw((CWnd*)p, 524288u, 0u, 0u);
        return 1;
    }

    internal unsafe static void byt(CProtectOffDlg* p)
    {
        int num = *(int*)((nint)p + 160);
        if (num != 1 && (num != 0 || CBkupUtilApp_AfxMessageBox(2016u, 36u, uint.MaxValue) == 6))
            cpw((CDialog*)p);
    }

    internal unsafe static void byu(CProtectOffDlg* p, sbyte* pszPasswd)
    {
        bmn((CAutoProtectInfo*)*(int*)((nint)p + 156), pszPasswd);
    }

    internal unsafe static void byv(CProtectOffDlg* p)
    {
        bmi(*(int*)((nint)p + 156));
        coy((CDialog*)p);
    }

    internal unsafe static int byz(CReportFile* p)
    {
        *(int*)((nint)p + 88) = 1;
        return 1;
    }

    internal unsafe static int bze(CReportFile* p, int nResult)
    {
        if (*(int*)((nint)p + 32) == 0)
            return 0;
        *(int*)((nint)p + 44) = nResult;
        return bzk(p);
    }

    internal unsafe static int bzl(CReportFile* p) => *(int*)((nint)p + 32);

    internal unsafe static AFX_MSGMAP* bzq(CRestoreView* p) => bzr();

    internal unsafe static void bzs(CRestoreView* p) => ccx(*(int*)((nint)p + 196));

    internal unsafe static void bzt(CRestoreView* p) => ccw((CRestoreWizard*)*(int*)((nint)p + 196));

    internal unsafe static void bzu(CRestoreView* p)
    {
        if (CBkupUtilApp_AfxMessageBox(2200u, 292u, uint.MaxValue) != 6)
            cdw((CRestoreWizard*)*(int*)((nint)p + 196));
        else
            ccv(*(int*)((nint)p + 196), 1, 0u);
    }

    internal unsafe static void bzv(CRestoreView* p)
    {
        cgu((CBaseView*)p);
        cdw((CRestoreWizard*)*(int*)((nint)p + 196));
    }

    internal unsafe static int bzx(CRestoreView* p, CRestoreWizard* pRestoreWizard)
    {
        if (pRestoreWizard == null)
            return 0;
        *(int*)((nint)p + 196) = (int)pRestoreWizard;
        return 1;
    }

    internal unsafe static int bzy(CRestoreView* p, uint dwEventID, uint wParam, int lParam) => cgx((CBaseView*)p, dwEventID, wParam, lParam);

    internal unsafe static void cac(CRestoreView1* p, CDataExchange* pDX)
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

    internal unsafe static void cad(CRestoreView1* p)
    {
        cgp((CBaseView*)p);
        bix((CBoldText*)((nint)p + 680), 1);
        bix((CBoldText*)((nint)p + 960), 1);
        cgy((CBaseView*)p, (CEdit*)((nint)p + 212));
        cgy((CBaseView*)p, (CEdit*)((nint)p + 328));
        cgy((CBaseView*)p, (CEdit*)((nint)p + 1332));
    }

    internal unsafe static AFX_MSGMAP* cae(CRestoreView1* p) => caf();

    internal unsafe static void cam(CRestoreView2* p, CDataExchange* pDX)
    {
        DDX_Control(pDX, 1003, (CWnd*)((nint)p + 348));
        DDX_Control(pDX, 1081, (CWnd*)((nint)p + 580));
        DDX_Control(pDX, 1004, (CWnd*)((nint)p + 700));
        DDX_Control(pDX, 1069, (CWnd*)((nint)p + 816));
        DDX_Control(pDX, 1071, (CWnd*)((nint)p + 956));
        DDX_Control(pDX, 1160, (CWnd*)((nint)p + 1096));
        DDX_Control(pDX, 1161, (CWnd*)((nint)p + 464));
        DDX_Control(pDX, 1063, (CWnd*)((nint)p + 232));
        DDX_Text(pDX, 1004, (ATL.ah*)((nint)p + 1236));
        DDV_MaxChars(pDX, (ATL.ah*)((nint)p + 1236), 64);
        DDX_Control(pDX, 1076, (CWnd*)((nint)p + 1240));
        DDX_Control(pDX, 1037, (CWnd*)((nint)p + 1356));
        DDX_Text(pDX, 1037, (ATL.ah*)((nint)p + 1472));
        DDV_MaxChars(pDX, (ATL.ah*)((nint)p + 1472), 64);
    }

    internal unsafe static void can(CRestoreView2* p)
    {
        cgp((CBaseView*)p);
        bix((CBoldText*)((nint)p + 816), 1);
        bix((CBoldText*)((nint)p + 1096), 1);
    }

    internal unsafe static AFX_MSGMAP* cao(CRestoreView2* p) => cap();

    internal unsafe static void cat(CRestoreView2* p)
    {
        bool flag = SendMessageW(*(int*)((nint)p + 264), 240u, 0u, 0) == 1;
        cly((CWnd*)((nint)p + 1240), flag ? 1 : 0);
        cly((CWnd*)((nint)p + 1356), flag ? 1 : 0);
    }

    internal unsafe static void cax(CRestoreView3* p, CDataExchange* pDX)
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

    internal unsafe static void cay(CRestoreView3* p)
    {
        cgp((CBaseView*)p);
        bix((CBoldText*)((nint)p + 668), 1);
        bix((CBoldText*)((nint)p + 948), 1);
        cgy((CBaseView*)p, (CEdit*)((nint)p + 316));
        cgy((CBaseView*)p, (CEdit*)((nint)p + 1320));
    }

    internal unsafe static AFX_MSGMAP* caz(CRestoreView3* p) => cba();

    internal unsafe static void cbb(CRestoreView3* p) => ccw((CRestoreWizard*)*(int*)((nint)p + 196));

    internal unsafe static void cbg(CRestoreView4* p, CDataExchange* pDX)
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

    internal unsafe static void cbh(CRestoreView4* p)
    {
        cgp((CBaseView*)p);
        bix((CBoldText*)((nint)p + 680), 1);
        bix((CBoldText*)((nint)p + 960), 1);
        cgy((CBaseView*)p, (CEdit*)((nint)p + 328));
        cgy((CBaseView*)p, (CEdit*)((nint)p + 1912));
    }

    internal unsafe static AFX_MSGMAP* cbi(CRestoreView4* p) => cbj();

    internal unsafe static void cbr(CRestoreView5* p)
    {
        cgp((CBaseView*)p);
        *(int*)((nint)p + 200) = (int)LoadIconW(0, 32516);
        *(int*)((nint)p + 204) = (int)LoadIconW(0, 32513);
        bix((CBoldText*)((nint)p + 676), 1);
        bix((CBoldText*)((nint)p + 956), 1);
        cgy((CBaseView*)p, (CEdit*)((nint)p + 208));
        cgy((CBaseView*)p, (CEdit*)((nint)p + 324));
        cgy((CBaseView*)p, (CEdit*)((nint)p + 1328));
    }

    internal unsafe static void cbs(CRestoreView5* p, CDataExchange* pDX)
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

    internal unsafe static AFX_MSGMAP* cbt(CRestoreView5* p) => cbu();

    internal unsafe static void cbv(CRestoreView5* p) => cda((CRestoreWizard*)*(int*)((nint)p + 196));

    internal unsafe static void cbw(CRestoreView5* p)
    {
        ccu(*(int*)((nint)p + 196), 0);
        PostMessageW(*(int*)((nint)AfxGetMainWnd() + 32), 16u, 0u, 0);
    }

    internal unsafe static void cbx(CRestoreView5* p)
    {
    }

    internal unsafe static void ccc(CRstrPassDlg* p, CDataExchange* pDX)
    {
        DDX_Control(pDX, 1054, (CWnd*)((nint)p + 156));
        DDX_Control(pDX, 1036, (CWnd*)((nint)p + 272));
        DDX_Text(pDX, 1036, (ATL.ah*)((nint)p + 388));
    }

    internal unsafe static AFX_MSGMAP* ccd(CRstrPassDlg* p) => cce();

    internal unsafe static int ccf(CRstrPassDlg* p)
    {
        cox((CDialog*)p);
        HICON__* hIcon = LoadIconW(0, 32516);
        *(int*)((nint)p + 152) = (int)hIcon;
        SendMessageW(*(int*)((nint)p + 188), 368u, (uint)hIcon, 0);
        clz((CWnd*)((nint)p + 272));
        return 0;
    }

    internal unsafe static void ccg(CRstrPassDlg* p)
    {
        cma((CWnd*)p, 1);
        if (cll((ATL.ai*)((nint)p + 388)) <= 0)
        {
            CBkupUtilApp_SetLastErrorCode(306u);
            CBkupUtilApp_AfxMessageBox(2213u, 64u, uint.MaxValue);
            clz((CWnd*)((nint)p + 272));
        }
        else
            coy((CDialog*)p);
    }

    internal unsafe static int cch(CRstrPassDlg* p, tagHELPINFO* pHelpInfo)
    {
        cci(p);
        return 1;
    }

    internal unsafe static void cci(CRstrPassDlg* p) => azu(*(int*)((nint)AfxGetModuleState() + 4), 15u, 131246u);

    internal unsafe static int ccj(CRstrPassDlg* p, ATL.ah* strPassword)
    {
        ckn(strPassword, (ATL.ah*)((nint)p + 388));
        return 1;
    }

    internal unsafe static int ccw(CRestoreWizard* p)
    {
        int result;
        switch ((int)chf(*(int*)((nint)p + 28)) - 59656)
        {
            case 0:
                result = ccq(p, 1);
                break;

            case 1:
                result = ccr(p, 1);
                break;

            case 2:
                result = ccs(p, 1);
                break;

            case 3:
                result = cct(p, 1);
                break;

            default:
                return 0;
        }
        return (result != 0) ? 1 : 0;
    }

    internal unsafe static int cda(CRestoreWizard* p)
    {
        HINSTANCE__* hInstance = ShellExecuteW(0, 0, ckk((ATL.ai*)((nint)p + 1051028)), 0, 0, 1);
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

    internal unsafe static int cdb(CRestoreWizard* p, CMfpInfoList* objMfpInfoList)
    {
        bng((CAppData*)*(int*)((nint)p + 16), objMfpInfoList);
        return 1;
    }

    internal unsafe static int cdc(CRestoreWizard* p, int nTargetIndex)
    {
        return (blp(*(int*)((nint)p + 20), nTargetIndex, (tagUTIL_MFPINFOEX*)((nint)p + 1050060)) != 0) ? 1 : 0;
    }

    internal unsafe static int cdg(CRestoreWizard* p, ATL.ah* strPassword)
    {
        ckn(strPassword, (ATL.ah*)((nint)p + 1051016));
        return 1;
    }

    internal unsafe static int cdi(CRestoreWizard* p) => *(int*)((nint)p + 370);

    internal unsafe static int cdj(CRestoreWizard* p) => *(int*)((nint)p + 1051024);

    internal unsafe static int cdk(CRestoreWizard* p, ATL.ah* strPassConfirm)
    {
        ckn(strPassConfirm, (ATL.ah*)((nint)p + 1051020));
        return 1;
    }

    internal unsafe static int cdl(CRestoreWizard* p, uint* lcLocale) => boh((CAppData*)*(int*)((nint)p + 16), lcLocale);

    internal unsafe static int cdm(CRestoreWizard* p, ATL.ah* strSaveDir)
    {
        ckn(strSaveDir, (ATL.ah*)((nint)p + 48));
        return 1;
    }

    internal unsafe static int cdo(CRestoreWizard* p, ATL.ah* strBackupDir)
    {
        ckn(strBackupDir, (ATL.ah*)((nint)p + 52));
        return 1;
    }

    internal unsafe static int cdp(CRestoreWizard* p, uint* dwSizeFinish) => bxl(*(int*)((nint)p + 24), dwSizeFinish);

    internal unsafe static int cdq(CRestoreWizard* p, ATL.ah* strReportFile)
    {
        ckn(strReportFile, (ATL.ah*)((nint)p + 1051028));
        return 1;
    }

    internal unsafe static int cdr(CRestoreWizard* p, int bCanceled)
    {
        if (bCanceled == 1)
            *(int*)((nint)p + 1051032) = 1;
        return 1;
    }

    internal unsafe static int cds(CRestoreWizard* p, int* nResult)
    {
        *nResult = *(int*)((nint)p + 1051032);
        return 1;
    }

    internal unsafe static int cdt(CRestoreWizard* p) => *(int*)((nint)p + 12);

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

    internal unsafe static int cdy(CRestoreWizard* p, uint* dwBackupSize) => CBkupUtilApp_GetBackupImageSizeKB((CBkupUtilApp*)*(int*)((nint)AfxGetModuleState() + 4), (tagUTIL_BACKUPINFO*)((nint)p + 370), dwBackupSize);

    internal unsafe static int cdz(CRestoreWizard* p, uint* dwDataSize)
    {
        if (*(byte*)((nint)p + 379) == 128)
            *(int*)dwDataSize = *(int*)((nint)p + 485);
        else
            *(int*)dwDataSize = *(int*)((nint)p + 450);
        return 1;
    }

    internal static int cec() => 1;

    [return: MarshalAs(UnmanagedType.U2)]
    internal unsafe static char cek(char* pszPath)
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
        int num = (int)((nint)ptr - (nint)pszPath) >> 1;
        return (num <= 0) ? '\0' : (char)*(ushort*)(num * 2 + (nint)pszPath - 2);
    }

    internal unsafe static int cev(uint dwKiroByte, ATL.ah* strSpace, uint lcLocale, int nRounding) => cet(dwKiroByte * 1024L, strSpace, 1, lcLocale, nRounding);

    internal static void cey(uint nWaitTime)
    {
        uint start = GetTickCount();
        while (GetTickCount() - start < nWaitTime)
            ;
    }

    internal unsafe static int cfj(char* lpszSrc)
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

    internal static int cfq() => IsUserAnAdmin();

    internal unsafe static void cfy(fq* p, CArchive* A_0)
    {
        if ((*(int*)((nint)A_0 + 24) & 1) == 0)
            cls(A_0, (uint)*(int*)((nint)p + 8));
        else
            cgb(p, (int)clr(A_0), -1);
        cgd(A_0, *(int*)((nint)p + 4), *(int*)((nint)p + 8));
    }
}
}
