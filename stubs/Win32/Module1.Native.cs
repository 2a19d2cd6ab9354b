// Stands in for the MFC and ATL members and the viewer's native screens, dialogs and
// wizards (CBkupUtilApp, the wizards, views, dialogs, CProcessCore, CMfpInfoList ...)
// whose code is not in these files, under the names the code calls them by.
// Each returns a success value and does nothing else; the constructors-in-place
// return their argument, and cmn and ckd are new and delete.
namespace DRADEVIO.bt.psda.Plugin.HDDBK
{
    static internal unsafe partial class Module1
    {
        static internal unsafe void awg(void* p)
        {
        }

        static internal void awn()
        {
        }

        static internal unsafe CBkupUtilDoc* axr(CBkupUtilDoc* p)
        {
            return p;
        }

        static internal unsafe AFX_MSGMAP* axw()
        {
            return null;
        }

        static internal unsafe AFX_MSGMAP* ayw()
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

        static internal void azu(int p, uint A_1, uint A_2)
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

        static internal unsafe AFX_MSGMAP* bbd()
        {
            return null;
        }

        static internal unsafe AFX_MSGMAP* bbr()
        {
            return null;
        }

        static internal unsafe AFX_MSGMAP* bcb()
        {
            return null;
        }

        static internal unsafe AFX_MSGMAP* bcl()
        {
            return null;
        }

        static internal unsafe AFX_MSGMAP* bcv()
        {
            return null;
        }

        static internal unsafe AFX_MSGMAP* bdf()
        {
            return null;
        }

        static internal unsafe AFX_MSGMAP* bdo()
        {
            return null;
        }

        static internal unsafe AFX_MSGMAP* bdz()
        {
            return null;
        }

        static internal unsafe void bei(an* p, int nNewSize, int nGrowBy)
        {
        }

        static internal unsafe void bej(CArchive* ar, void* pElements, int nCount)
        {
        }

        static internal unsafe int beo(CBackupWizard* p, CDocument* A_1, CViewManager* A_2)
        {
            return 1;
        }

        static internal unsafe void bep(CBackupWizard* p)
        {
        }

        static internal unsafe int beq(CBackupWizard* p)
        {
            return 1;
        }

        static internal unsafe void bex(CBackupWizard* p, int A_1)
        {
        }

        static internal unsafe void bey(CBackupWizard* p, int A_1, uint A_2)
        {
        }

        static internal unsafe void bez(CBackupWizard* p)
        {
        }

        static internal unsafe void bfa(CBackupWizard* p)
        {
        }

        static internal unsafe int bfc(CBackupWizard* p, uint A_1)
        {
            return 1;
        }

        static internal unsafe void bfd(CBackupWizard* p)
        {
        }

        static internal void bfy(uint p, int A_1)
        {
        }

        static internal unsafe void bgb(CBackupWizard* p)
        {
        }

        static internal unsafe void bhz(CMediaListCtrl* p)
        {
        }

        static internal unsafe void bix(CBoldText* p, int A_1)
        {
        }

        static internal unsafe void bjq(CBaseDialog* p)
        {
        }

        static internal unsafe int bln(CMfpInfoList* p, int A_1)
        {
            return 1;
        }

        static internal unsafe int blp(int p, int nIndex, tagUTIL_MFPINFOEX* pInfoEx)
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

        static internal unsafe void blu(CMfpInfoList* p, CMfpInfoList* A_1)
        {
        }

        static internal unsafe void blw(CMfpInfoList* p, int A_1)
        {
        }

        static internal void bmi(int p)
        {
        }

        static internal unsafe int bmj(CAutoProtectInfo* p)
        {
            return 1;
        }

        static internal unsafe void bnx(CAppData* p)
        {
        }

        static internal unsafe void boo(aj* p, int nNewSize, int nGrowBy)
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

        static internal unsafe int bpb(int p, byte* A_1, int A_2)
        {
            return 1;
        }

        static internal unsafe int bpc(int p, byte* A_1, int A_2)
        {
            return 1;
        }

        static internal unsafe int bpd(int p, byte* A_1, int A_2)
        {
            return 1;
        }

        static internal unsafe int bpe(int p, byte* A_1, int A_2)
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

        static internal unsafe int bph(int p, an* aMediaInfo, int* nMediaNum)
        {
            return 1;
        }

        static internal unsafe int bpy(int p, tagUTIL_DEVICEINFO* deviceInfo)
        {
            return 1;
        }

        static internal unsafe AFX_MSGMAP* brs()
        {
            return null;
        }

        static internal unsafe AFX_MSGMAP* bse()
        {
            return null;
        }

        static internal unsafe AFX_MSGMAP* bsn()
        {
            return null;
        }

        static internal unsafe int bsx(char* lpSec, char* lpEntry, char* A_2)
        {
            return 1;
        }

        static internal unsafe void bul(al* p, int nNewSize, int nGrowBy)
        {
        }

        static internal unsafe void buq(ak* p, int nNewSize, int nGrowBy)
        {
        }

        static internal unsafe CMainFrame* bvb(CMainFrame* p)
        {
            return p;
        }

        static internal unsafe AFX_MSGMAP* bvi()
        {
            return null;
        }

        static internal unsafe void bvt(CMainFrame* p, int* A_1)
        {
        }

        static internal unsafe void bvv(CMainFrame* p)
        {
        }

        static internal unsafe CTopMenuView* bwg(CTopMenuView* p)
        {
            return p;
        }

        static internal unsafe AFX_MSGMAP* bwm()
        {
            return null;
        }

        static internal unsafe void bwn(CTopMenuView* p)
        {
        }

        static internal unsafe void bwo(CTopMenuView* p)
        {
        }

        static internal unsafe AFX_MSGMAP* bwx()
        {
            return null;
        }

        static internal unsafe int bxc(CProcessCore* p, tagUTIL_MFPINFO* mi, char* pszPassword, int bSavePassword, int* nErrSec)
        {
            return 1;
        }

        static internal unsafe int bxd(CProcessCore* p)
        {
            return 1;
        }

        static internal unsafe int bxl(int p, uint* dwSizeFinish)
        {
            return 1;
        }

        static internal unsafe AFX_MSGMAP* byq()
        {
            return null;
        }

        static internal unsafe int bzk(CReportFile* p)
        {
            return 1;
        }

        static internal unsafe AFX_MSGMAP* bzr()
        {
            return null;
        }

        static internal unsafe AFX_MSGMAP* caf()
        {
            return null;
        }

        static internal unsafe AFX_MSGMAP* cap()
        {
            return null;
        }

        static internal unsafe AFX_MSGMAP* cba()
        {
            return null;
        }

        static internal unsafe AFX_MSGMAP* cbj()
        {
            return null;
        }

        static internal unsafe AFX_MSGMAP* cbu()
        {
            return null;
        }

        static internal unsafe AFX_MSGMAP* cce()
        {
            return null;
        }

        static internal unsafe int ccn(CRestoreWizard* p, CDocument* A_1, CViewManager* A_2)
        {
            return 1;
        }

        static internal unsafe void cco(CRestoreWizard* p)
        {
        }

        static internal unsafe int ccp(CRestoreWizard* p)
        {
            return 1;
        }

        static internal unsafe int ccq(CRestoreWizard* p, int A_1)
        {
            return 1;
        }

        static internal unsafe int ccr(CRestoreWizard* p, int A_1)
        {
            return 1;
        }

        static internal unsafe int ccs(CRestoreWizard* p, int A_1)
        {
            return 1;
        }

        static internal unsafe int cct(CRestoreWizard* p, int A_1)
        {
            return 1;
        }

        static internal void ccu(int p, int A_1)
        {
        }

        static internal unsafe void ccu(CRestoreWizard* p, int A_1)
        {
        }

        static internal void ccv(int p, int A_1, uint A_2)
        {
        }

        static internal unsafe void ccv(CRestoreWizard* p, int A_1, uint A_2)
        {
        }

        static internal void ccx(int p)
        {
        }

        static internal unsafe int ccz(CRestoreWizard* p, uint A_1)
        {
            return 1;
        }

        static internal unsafe int cet(long A_0, ATL.ah* strSpace, int A_2, uint lcLocale, int nRounding)
        {
            return 1;
        }

        static internal unsafe void cgb(fq* p, int nNewSize, int nGrowBy)
        {
        }

        static internal unsafe void cgd(CArchive* ar, int pElements, int nCount)
        {
        }

        static internal unsafe CRuntimeClass* cgk()
        {
            return null;
        }

        static internal unsafe void cgp(CBaseView* p)
        {
        }

        static internal unsafe void cgu(CBaseView* p)
        {
        }

        static internal unsafe int cgx(CBaseView* p, uint dwEventID, uint wParam, int lParam)
        {
            return 1;
        }

        static internal unsafe void cgy(CBaseView* p, CEdit* A_1)
        {
        }

        static internal unsafe int chg(CViewManager* p, uint dwEventID, uint wParam, int lParam)
        {
            return 1;
        }

        static internal unsafe int chh(CViewManager* p, uint dwEventID, uint wParam, int lParam)
        {
            return 1;
        }

        static internal unsafe CRuntimeClass* cjz()
        {
            return null;
        }

        static internal unsafe int ckb(CDocument* p)
        {
            return 1;
        }

        // delete, on a pointer kept in an int
        static internal unsafe void ckd(int p)
        {
            @delete((void*)p);
        }

        static internal unsafe CWnd* ckf(CFrameWnd* p)
        {
            return null;
        }

        static internal unsafe void ckj(ATL.dv* p, sbyte* A_1)
        {
        }

        static internal unsafe char* ckk(ATL.ai* p)
        {
            return null;
        }

        static internal unsafe void ckn(ATL.ah* p, ATL.ah* A_1)
        {
        }

        static internal unsafe void ckn(ATL.ah* p, char* A_1)
        {
        }

        static internal unsafe void ckv(CWnd* p, int A_1)
        {
        }

        static internal unsafe void ckw(CWnd* p)
        {
        }

        static internal unsafe int ckx(CWinThread* p, tagMSG* pMsg)
        {
            return 1;
        }

        static internal unsafe int cll(ATL.ai* p)
        {
            return 1;
        }

        static internal unsafe void cly(CWnd* p, int A_1)
        {
        }

        static internal unsafe void clz(CWnd* p)
        {
        }

        static internal unsafe void cma(CWnd* p, int A_1)
        {
        }

        static internal unsafe int cmb(CWnd* p)
        {
            return 1;
        }

        static internal unsafe int cmc(CWnd* p, tagVARIANT varChild, IDispatch** ppdispChild)
        {
            return 0;
        }

        static internal unsafe int cmd(CWnd* p, tagVARIANT varChild, char** pszName)
        {
            return 0;
        }

        static internal unsafe int cme(CWnd* p, tagVARIANT varChild, int* pxLeft, int* pyTop, int* pcxWidth, int* pcyHeight)
        {
            return 0;
        }

        static internal unsafe int cmf(CWnd* p, int xLeft, int yTop, tagVARIANT* pvarChild)
        {
            return 0;
        }

        static internal unsafe void cmg(CWnd* p)
        {
        }

        // new
        static internal unsafe void* cmn(uint nSize)
        {
            return @new(nSize);
        }

        static internal unsafe void cmw(CWnd* p, uint A_1, uint A_2, uint A_3)
        {
        }

        static internal unsafe CWnd* cmx(HWND__* A_0)
        {
            return null;
        }

        static internal unsafe void cnb(CWnd* p)
        {
        }

        static internal unsafe int cov(CWnd* p)
        {
            return 1;
        }

        static internal unsafe void cox(CDialog* p)
        {
        }

        static internal unsafe void coy(CDialog* p)
        {
        }

        static internal void coz(int A_0, int A_1)
        {
        }

        static internal void cpg(int A_0, uint message, uint wParam, int lParam, int A_4, int A_5)
        {
        }

        static internal unsafe int cpk(CWnd* p, uint message, uint wParam, int lParam)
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

        static internal unsafe int cpt(CFrameWnd* p)
        {
            return 1;
        }

        static internal unsafe void cpu(CFrameWnd* p, CWnd* A_1)
        {
        }

        static internal unsafe int cpv(CFrameWnd* p)
        {
            return 1;
        }

        static internal unsafe void cpw(CDialog* p)
        {
        }
    }
}
