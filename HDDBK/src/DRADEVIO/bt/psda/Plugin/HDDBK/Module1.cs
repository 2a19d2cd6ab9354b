/*
 * Lets native-style objects be driven from static functions that take a raw pointer to the object
 * first and reach its fields by fixed byte offsets. The backup document holds a view manager and a
 * backup and a restore wizard inside its own memory. It sets them up on event 1, tears them down
 * on event 2, and passes other wizard events to them or to the view manager. The application
 * object hands out pointers to its embedded managers, stores the current wizard flag, a
 * process-wide last error code and message-box state, and estimates backup image sizes. The backup
 * views bind dialog controls, make two labels bold and pass button clicks to the backup wizard
 * pointer they hold. The gcroot helpers keep a managed ProcessManager reachable from native memory
 * through a GCHandle.
 */
using System;
using System.Diagnostics;
using System.Runtime.InteropServices;
using System.Security.Permissions;
using System.Security;
namespace DRADEVIO.bt.psda.Plugin.HDDBK
{
    static internal unsafe partial class Module1
    {
        /// <summary>
        /// Turns an HRESULT into an exception. The out-of-memory code gets a memory exception and
        /// every other value an OLE exception. When the memory exception is thrown, the OLE throw
        /// below is never reached.
        /// </summary>
        static internal void MakeOleError(int hr)
        {
            // E_OUTOFMEMORY
            if (hr == -2147024882)
            {
                AfxThrowMemoryException();
            }
            AfxThrowOleException(hr);
        }

        /// <summary>
        /// A no-op, so objects that use this write nothing to the archive and read nothing back.
        /// </summary>
        static internal unsafe void CObject_Serialize(CObject* p, CArchive* ar)
        {
        }

        static internal unsafe void CObject_operator__delete(void* p)
        {
            // Frees memory from CObject_operator__new. CBkupUtilDoc_new also uses it to free a
            // block whose constructor failed.
            @delete(p);
        }

        static internal unsafe void* CObject_operator__new(uint nSize)
        {
            return @new(nSize);
        }

        /// <summary>
        /// AssertValid and Dump are both empty here, so they check nothing and print nothing.
        /// </summary>
        static internal unsafe void CObject_AssertValid(CObject* p)
        {
        }

        static internal unsafe void CObject_Dump(CObject* p, CDumpContext* dc)
        {
        }

        static internal unsafe void RegisterModuleCleanup()
        {
            // Passes ModuleCleanup as an unmanaged function pointer, so it runs when the module's
            // exit handlers run and not at any earlier point.
            _atexit_m((delegate*<void>)(&ModuleCleanup));
        }

        static internal unsafe void* CDocument_CDocumentAdapter_Instance(CDocument.CDocumentAdapter* p)
        {
            // Returns the pointer stored 8 bytes into the adapter, not the adapter itself.
            return *(void**)((byte*)p + 8);
        }

        /// <summary>
        /// These CDocument overrides are empty. Updating views, saving, closing, idle work and
        /// clearing contents do nothing for documents routed here.
        /// </summary>
        static internal unsafe void CDocument_UpdateAllViews(
            CDocument* p)
        {
        }

        static internal unsafe void CDocument_OnSaveDocument(
            CDocument* p)
        {
        }

        static internal unsafe void CDocument_OnCloseDocument(
            CDocument* p)
        {
        }

        static internal unsafe void CDocument_OnIdle(
            CDocument* p)
        {
        }

        static internal unsafe void CDocument_DeleteContents(
            CDocument* p)
        {
        }

        static internal unsafe void CDocument_AssertValid(
            CDocument* p)
        {
        }

        static internal unsafe int CDocument_IsModified(
            CDocument* p)
        {
            // Reads the modified flag at offset 72, the same int that CDocument_SetModifiedFlag
            // writes. It returns whatever int was stored, not a value forced to 0 or 1.
            return *(int*)((byte*)p + 72);
        }

        static internal unsafe void CDocument_SetModifiedFlag(
            CDocument* p,
            int bModified)
        {
            *(int*)((byte*)p + 72) = bModified;
        }

        static internal unsafe CObject* CBkupUtilDoc_new()
        {
            // Takes 2101352 bytes, enough for the embedded view manager, the backup wizard at
            // offset 244 and the restore wizard at offset 1050316.
            CBkupUtilDoc* p = (CBkupUtilDoc*)@new(2101352u);
            bool constructed = false;
            CBkupUtilDoc* doc;
            try
            {
                // When the allocation returns null, the constructor is skipped and null is
                // returned without throwing.
                doc = p != null ? CBkupUtilDoc_ctor(p) : null;
                constructed = true;
            }
            finally
            {
                // Only reached unconstructed when the constructor threw. The raw block is then
                // freed through CObject_operator__delete before the exception goes on, so a failed
                // construction leaks nothing.
                if (!constructed)
                {
                    ___CxxCallUnwindDelDtor((delegate*<void*, void>)(&CObject_operator__delete), p);
                }
            }
            return (CObject*)doc;
        }

        static internal unsafe CRuntimeClass* CBkupUtilDoc_GetThisClass()
        {
            return cjz();
        }

        static internal unsafe int CBkupUtilDoc_OnNewDocument(
            CBkupUtilDoc* p)
        {
            // Maps any nonzero result from the base handler to exactly 1.
            return CDocument_OnNewDocument((CDocument*)p) != 0 ? 1 : 0;
        }

        static internal unsafe AFX_MSGMAP* CBkupUtilDoc_GetMessageMap(
            CBkupUtilDoc* p)
        {
            // Ignores p and returns the class-wide message map.
            return CBkupUtilDoc_GetThisMessageMap();
        }

        static internal unsafe int CBkupUtilDoc_OnWizardMessage(
            CBkupUtilDoc* p,
            uint dwEventID,
            uint wParam,
            int lParam)
        {
            // All three parts live inside the document itself. The backup wizard takes the 1050072
            // bytes between offsets 244 and 1050316, and the restore wizard starts after it.
            CViewManager* viewManager = (CViewManager*)((byte*)p + 216);
            CBackupWizard* backupWizard = (CBackupWizard*)((byte*)p + 244);
            CRestoreWizard* restoreWizard = (CRestoreWizard*)((byte*)p + 1050316);
            // Cases that break, and event IDs not listed, end by forwarding to the view manager.
            // Only the early returns skip that step.
            switch (dwEventID)
            {
                case 1u:
                    // A failed Initialize returns 0 at once and the view manager never sees event
                    // 1. On success the event still goes on to the view manager.
                    if (CBkupUtilDoc_Initialize(p) == 0)
                    {
                        return 0;
                    }
                    break;
                case 2u:
                    CBkupUtilDoc_Terminate(p);
                    break;
                case 4u:
                    // The wParam values 131072 and 262144 are the backup and restore flags that
                    // CBkupUtilApp_SetWizardEvent stores, so wParam picks which wizard handles the
                    // event. Any other wParam goes straight to the view manager.
                    if (wParam == 131072u)
                    {
                        if (beq(backupWizard) == 0)
                        {
                            return 0;
                        }
                    }
                    else if (wParam == 262144u)
                    {
                        if (ccp(restoreWizard) == 0)
                        {
                            return 0;
                        }
                    }
                    break;
                case 8u:
                    if (wParam == 131072u)
                    {
                        // Passes lParam through with a zero third argument.
                        // CBackupView_OnButtonCancel makes the same call with 1 in place of
                        // lParam.
                        bey(backupWizard, lParam, 0u);
                    }
                    else if (wParam == 262144u)
                    {
                        ccv(restoreWizard, lParam, 0u);
                    }
                    break;
                case 32u:
                    // The view manager's change-view result is returned directly. Event 32 is
                    // therefore never also forwarded through CViewManager_OnWizardMessage.
                    return CViewManager_OnChangeView(viewManager, 32u, wParam, lParam);
                case 1024u:
                    if (wParam == 131072u)
                    {
                        UTIL_VIEWID viewId = CViewManager_GetCurrentViewID(viewManager);
                        // On the main view or the last backup page, quitting needs no confirmation
                        // and the handler answers 1 at once.
                        if (viewId == UTIL_VIEWID.VIEWID_MAIN || viewId == UTIL_VIEWID.VIEWID_BACKUP7)
                        {
                            return 1;
                        }
                        // Only a ConfirmQuit answer of exactly 1 quits the wizard and returns 1.
                        // Any other answer returns 0 and the wizard keeps running.
                        if (CBackupWizard_ConfirmQuit(backupWizard, 2101u) == 1)
                        {
                            CBackupWizard_Quit(backupWizard, 1);
                            return 1;
                        }
                        return 0;
                    }
                    if (wParam == 262144u)
                    {
                        UTIL_VIEWID viewId = CViewManager_GetCurrentViewID(viewManager);
                        // Mirrors the backup branch. The main view and the last restore page quit
                        // without asking, and other pages ask with prompt 2201.
                        if (viewId == UTIL_VIEWID.VIEWID_MAIN || viewId == UTIL_VIEWID.VIEWID_RESTORE5)
                        {
                            return 1;
                        }
                        if (CRestoreWizard_ConfirmQuit(restoreWizard, 2201u) == 1)
                        {
                            CRestoreWizard_Quit(restoreWizard, 1);
                            return 1;
                        }
                        return 0;
                    }
                    break;
            }
            return CViewManager_OnWizardMessage(viewManager, dwEventID, wParam, lParam);
        }

        static internal unsafe int CBkupUtilDoc_Initialize(
            CBkupUtilDoc* p)
        {
            // The main window is treated as the frame, and its active view becomes the view
            // manager's first view under VIEWID_MAIN.
            CMainFrame* mainFrame = (CMainFrame*)AfxGetMainWnd();
            CViewManager* viewManager = (CViewManager*)((byte*)p + 216);
            // The view manager must be set up first, because both wizards receive its pointer
            // during their own initialization.
            CViewManager_Initialize(viewManager, CFrameWnd_GetActiveView((CFrameWnd*)mainFrame), UTIL_VIEWID.VIEWID_MAIN);
            // If the backup wizard fails, the restore wizard is never initialized and the document
            // reports 0.
            if (CBackupWizard_Initialize((CBackupWizard*)((byte*)p + 244), (CDocument*)p, viewManager) == 0)
            {
                return 0;
            }
            return CRestoreWizard_Initialize((CRestoreWizard*)((byte*)p + 1050316), (CDocument*)p, viewManager) != 0 ? 1 : 0;
        }

        static internal unsafe int CBkupUtilDoc_Terminate(
            CBkupUtilDoc* p)
        {
            CViewManager* viewManager = (CViewManager*)((byte*)p + 216);
            // Switches back to the main view before either wizard is torn down, so no wizard page
            // stays current while its wizard terminates. This method always returns 1.
            if (CViewManager_GetCurrentViewID(viewManager) != UTIL_VIEWID.VIEWID_MAIN)
            {
                CViewManager_ChangeView(viewManager, UTIL_VIEWID.VIEWID_MAIN, 0);
            }
            CBackupWizard_Terminate((CBackupWizard*)((byte*)p + 244));
            CRestoreWizard_Terminate((CRestoreWizard*)((byte*)p + 1050316));
            return 1;
        }

        static internal unsafe int CWinApp_SupportsRestartManager(CWinApp* p)
        {
            // These six flag readers test single bits of the int at offset 172. Each returns the
            // masked bit itself, so this one gives 1 but the autosave-at-restart reader gives 4
            // when its bit is set. Callers should test for nonzero, not compare with 1.
            return *(int*)((byte*)p + 172) & 1;
        }

        static internal unsafe int CWinApp_SupportsApplicationRecovery(CWinApp* p)
        {
            return *(int*)((byte*)p + 172) & 2;
        }

        static internal unsafe int CWinApp_SupportsAutosaveAtRestart(CWinApp* p)
        {
            return *(int*)((byte*)p + 172) & 4;
        }

        static internal unsafe int CWinApp_SupportsAutosaveAtInterval(CWinApp* p)
        {
            return *(int*)((byte*)p + 172) & 8;
        }

        static internal unsafe int CWinApp_ReopenPreviousFilesAtRestart(CWinApp* p)
        {
            return *(int*)((byte*)p + 172) & 16;
        }

        static internal unsafe int CWinApp_RestoreAutosavedFilesAtRestart(CWinApp* p)
        {
            return *(int*)((byte*)p + 172) & 32;
        }

        static internal unsafe uint CWinApp_GetApplicationRestartFlags(
            CWinApp* p)
        {
            // These three return fixed values whatever state the application object holds: no
            // restart flags, no recovery parameter, and a ping interval of 5000.
            return 0u;
        }

        static internal unsafe void* CWinApp_GetApplicationRecoveryParameter(
            CWinApp* p)
        {
            return null;
        }

        static internal unsafe uint CWinApp_GetApplicationRecoveryPingInterval(
            CWinApp* p)
        {
            return 5000u;
        }

        static internal unsafe CWinApp* AfxGetApp()
        {
            // Reads the application pointer 4 bytes into the current module state.
            return *(CWinApp**)((byte*)AfxGetModuleState() + 4);
        }

        static internal unsafe int CBkupUtilApp_PreTranslateMessage(CBkupUtilApp* p, tagMSG* pMsg)
        {
            // The base result is taken first and returned unchanged. The wizard notification below
            // cannot change whether the message counts as handled.
            int result = CWinThread_PreTranslateMessage((CWinThread*)p, pMsg);
            // Reads the 32-bit value at offset 4 of the message structure and compares it with a
            // fixed set of six message codes.
            uint message = *(uint*)((byte*)pMsg + 4);
            switch (message)
            {
                case 256u:
                case 260u:
                case 513u:
                case 515u:
                case 516u:
                case 518u:
                    // Forwards event 128 with the message code as wParam and 0 as lParam, so the
                    // wizards see these messages before normal dispatch.
                    CBkupUtilApp_OnWizardMessage(p, 128u, message, 0);
                    break;
            }
            return result;
        }

        static internal unsafe AFX_MSGMAP* CBkupUtilApp_GetMessageMap(CBkupUtilApp* p)
        {
            return CBkupUtilApp_GetThisMessageMap();
        }

        static internal unsafe int CBkupUtilApp_GetAppData(CBkupUtilApp* p, CAppData** ppAppData)
        {
            // Every accessor of this kind fails with 0 on a null out-pointer. Otherwise it stores
            // a pointer into the application object's own memory, and the app object owns that
            // memory. The pointer stays valid only while the app object lives and must not be
            // freed by the caller.
            if (ppAppData == null)
            {
                return 0;
            }
            *ppAppData = (CAppData*)((byte*)p + 212);
            return 1;
        }

        static internal unsafe int CBkupUtilApp_GetBackupManager(CBkupUtilApp* p, CBackupManager** ppBackupManager)
        {
            if (ppBackupManager == null)
            {
                return 0;
            }
            *ppBackupManager = (CBackupManager*)((byte*)p + 416);
            return 1;
        }

        static internal unsafe int CBkupUtilApp_GetRestoreManager(CBkupUtilApp* p, CRestoreManager** ppRestoreManager)
        {
            if (ppRestoreManager == null)
            {
                return 0;
            }
            *ppRestoreManager = (CRestoreManager*)((byte*)p + 1444);
            return 1;
        }

        static internal unsafe int CBkupUtilApp_GetDeviceManager(CBkupUtilApp* p, CDeviceManager** ppDeviceManager)
        {
            if (ppDeviceManager == null)
            {
                return 0;
            }
            *ppDeviceManager = (CDeviceManager*)((byte*)p + 2472);
            return 1;
        }

        static internal unsafe int CBkupUtilApp_GetLocalStorage(CBkupUtilApp* p, CLocalStorage** ppLocalStorage)
        {
            if (ppLocalStorage == null)
            {
                return 0;
            }
            *ppLocalStorage = (CLocalStorage*)((byte*)p + 2488);
            return 1;
        }

        static internal unsafe int CBkupUtilApp_GetReportFile(CBkupUtilApp* p, CReportFile** ppReportFile)
        {
            if (ppReportFile == null)
            {
                return 0;
            }
            *ppReportFile = (CReportFile*)((byte*)p + 1052632);
            return 1;
        }

        static internal unsafe int CBkupUtilApp_SetBackupWizard(CBkupUtilApp* p, CBackupWizard* pBackupWizard)
        {
            // A null wizard is rejected with 0 and the stored pointer at offset 2102728 keeps its
            // old value. The restore setter below follows the same rule at offset 2102732.
            if (pBackupWizard == null)
            {
                return 0;
            }
            *(CBackupWizard**)((byte*)p + 2102728) = pBackupWizard;
            return 1;
        }

        static internal unsafe int CBkupUtilApp_SetRestoreWizard(CBkupUtilApp* p, CRestoreWizard* pRestoreWizard)
        {
            if (pRestoreWizard == null)
            {
                return 0;
            }
            *(CRestoreWizard**)((byte*)p + 2102732) = pRestoreWizard;
            return 1;
        }

        static internal unsafe int CBkupUtilApp_SetWizardEvent(CBkupUtilApp* p, uint dwEventID, uint wParam, int lParam)
        {
            // Only event 32, the same change-view event the document routes to its view manager,
            // updates the stored flag. Other events succeed and do nothing.
            if (dwEventID != 32u)
            {
                return 1;
            }
            // Entering the main view stores 65536, the first backup page stores 131072 and the
            // first restore page stores 262144. Any other view keeps the previous flag, so the
            // flag stays set while the user is deeper inside a wizard.
            switch (wParam)
            {
                case (uint)UTIL_VIEWID.VIEWID_MAIN:
                    *(int*)((byte*)p + 2102744) = 65536;
                    break;
                case (uint)UTIL_VIEWID.VIEWID_BACKUP1:
                    *(int*)((byte*)p + 2102744) = 131072;
                    break;
                case (uint)UTIL_VIEWID.VIEWID_RESTORE1:
                    *(int*)((byte*)p + 2102744) = 262144;
                    break;
            }
            return 1;
        }

        static internal unsafe int CBkupUtilApp_GetWizardEvent(CBkupUtilApp* p)
        {
            // Returns the flag stored by CBkupUtilApp_SetWizardEvent, which is 0 or whatever the
            // constructor left there until a listed view is entered.
            return *(int*)((byte*)p + 2102744);
        }

        static internal unsafe int CBkupUtilApp_GetLastErrorCode(uint* dwCode)
        {
            *dwCode = m_dwLastErrorCode;
            return 1;
        }

        static internal int CBkupUtilApp_SetLastErrorCode(uint dwCode)
        {
            m_dwLastErrorCode = dwCode;
            return 1;
        }

        static internal unsafe int CBkupUtilApp_SetLastErrorCode(uint dwBaseCode, uint dwLibBaseCode, uint dwLibErrCode, int* pErrType)
        {
            // Moves a library error code onto this program's own base using unsigned arithmetic.
            // For example, base 5000, library base 26000 and library error 26035 give 5035. The
            // code is stored even when pErrType is null.
            m_dwLastErrorCode = dwBaseCode - dwLibBaseCode + dwLibErrCode;
            if (pErrType != null)
            {
                // Sorts the library error into a type: 0 for no error, 3 for 26035 to 26037, 2 for
                // 26016 or 26050, and 1 for all others. For example, 26035 gives type 3.
                if (dwLibErrCode == 0u)
                {
                    *pErrType = 0;
                }
                else if (dwLibErrCode >= 26035u && dwLibErrCode <= 26037u)
                {
                    *pErrType = 3;
                }
                else if (dwLibErrCode == 26016u || dwLibErrCode == 26050u)
                {
                    *pErrType = 2;
                }
                else
                {
                    *pErrType = 1;
                }
            }
            return 1;
        }

        static internal int CBkupUtilApp_SetLastFileErrorCode(uint dwBaseCode, uint dwFileErrCode)
        {
            uint code = dwBaseCode;
            // Only file error codes from 0 to 14 are added to the base. For example, base 3000 and
            // error 5 store 3005, while error 20 stores 3000 alone.
            if (dwFileErrCode <= 14u)
            {
                code = dwBaseCode + dwFileErrCode;
            }
            m_dwLastErrorCode = code;
            return 1;
        }

        static internal unsafe int CBkupUtilApp_AfxMessageBox(char* lpszText, uint nType, uint nIDHelp)
        {
            CBkupUtilApp* app = (CBkupUtilApp*)AfxGetApp();
            // A message box is shown only when the int at offset 2102740 is exactly 1. Otherwise
            // nothing is shown and -1 is returned, a value no button result uses.
            if (*(int*)((byte*)app + 2102740) == 1)
            {
                *(int*)((byte*)app + 2102756) = 1;
                int result = AfxMessageBox(lpszText, nType, nIDHelp);
                *(int*)((byte*)app + 2102756) = 0;
                return result;
            }
            return -1;
        }

        static internal unsafe int CBkupUtilApp_AfxMessageBox(uint nIDPrompt, uint nType, uint nIDHelp)
        {
            CBkupUtilApp* app = (CBkupUtilApp*)AfxGetApp();
            if (*(int*)((byte*)app + 2102740) == 1)
            {
                *(int*)((byte*)app + 2102756) = 1;
                int result = AfxMessageBox(nIDPrompt, nType, nIDHelp);
                *(int*)((byte*)app + 2102756) = 0;
                return result;
            }
            return -1;
        }

        static internal unsafe int CBkupUtilApp_GetWasModalOrTaskModal(
            CBkupUtilApp* p)
        {
            // Maps the stored int at offset 2102752 to 0 or 1.
            return *(int*)((byte*)p + 2102752) == 0 ? 0 : 1;
        }

        static internal unsafe int CBkupUtilApp_ResetWasModalOrTaskModal(
            CBkupUtilApp* p)
        {
            // Returns the raw earlier value, not one forced to 0 or 1, and always leaves the field
            // at 0.
            int previous = *(int*)((byte*)p + 2102752);
            *(int*)((byte*)p + 2102752) = 0;
            return previous;
        }

        static internal int CBkupUtilApp_GetModulesStateFlag()
        {
            return m_nModulesStateFlag;
        }

        static internal unsafe int CBkupUtilApp_GetClosed(
            CBkupUtilApp* p)
        {
            return *(int*)((byte*)p + 2102748);
        }

        static internal unsafe int CBkupUtilApp_EnableWindow(
            CBkupUtilApp* p,
            V4Action v4Action)
        {
            // Casting to uint means only the enum values 0 and 1 pass, because negative values
            // become large numbers. Every action returns 1, whether or not ckw was called.
            if ((uint)v4Action <= 1u)
            {
                ckw(AfxGetMainWnd());
            }
            return 1;
        }

        static internal unsafe int CBkupUtilApp_DisableWindow(
            CBkupUtilApp* p,
            V4Action v4Action)
        {
            // Reads the ProcessManager held by the gcroot at offset 2102764 and calls CallOnExit
            // on it with the action. The gcroot must have been constructed and assigned first.
            gcroot_op_member_access((gcroot*)((byte*)p + 2102764)).CallOnExit(v4Action);
            return 1;
        }

        static internal unsafe int CBkupUtilApp_GetBackupImageSizeKB(CBkupUtilApp* p, tagUTIL_BACKUPINFO* pBackupInfo, uint* dwBackupSize)
        {
            *dwBackupSize = 0;
            if (pBackupInfo == null)
            {
                return 0;
            }
            ulong size;
            // A byte of 128 at offset 9 selects the first layout, which reads its fields at
            // unaligned offsets 115 and 119. Any other value selects the second layout at offsets
            // 80 and 84.
            if (*((byte*)pBackupInfo + 9) == 128)
            {
                uint sizeKB = *(uint*)((byte*)pBackupInfo + 115);
                uint entryCount = *(uint*)((byte*)pBackupInfo + 119);
                // Example with 2048 KB and 10 entries. The size term is 2097152 bytes; 2097152
                // divided by 1049088 is 1, times 16 gives 16. Next come 10 times 624 plus 1049406,
                // which is 1055646, and 10 times 144, which is 1440. The total is 3154254 bytes.
                size = (ulong)(sizeKB * 1024ul / 1049088u * 16u) + (ulong)(entryCount * 624u + 1049406u) + sizeKB * 1024ul + entryCount * 144u;
            }
            else
            {
                uint entryCount = *(uint*)((byte*)pBackupInfo + 84);
                // Rounds entries up to whole blocks of 1000: 2500 entries give 3 blocks, 2000 give
                // 2 and 0 give 0.
                uint blockCount = entryCount / 1000u + (entryCount % 1000u == 0u ? 0u : 1u);
                // Example with 500 KB and 2500 entries: 512000 plus 1054 from the 3 blocks plus
                // 40000 plus 432 gives 553486 bytes. With 0 entries only the data bytes plus 814
                // remain.
                size = *(uint*)((byte*)pBackupInfo + 80) * 1024ul + (blockCount * 80u + 814u) + entryCount * 16u + blockCount * 144u;
            }
            *dwBackupSize = (uint)(size >> 10);
            return 1;
        }

        [SecuritySafeCritical]
        [DebuggerStepThrough]
        static internal unsafe gcroot* gcroot_ctor(gcroot* p)
        {
            // Allocates a normal handle with no target and stores it in the first pointer-sized
            // slot of the gcroot. This must run before any assign, read or free.
            IntPtr handle = (IntPtr)GCHandle.Alloc(null);
            *(IntPtr*)p = handle;
            return p;
        }

        [SecurityCritical]
        [DebuggerStepThrough]
        static internal unsafe void gcroot_dtor(gcroot* p)
        {
            // Frees the handle and zeroes the slot. A second call would cast IntPtr.Zero to a
            // GCHandle, and that throws InvalidOperationException.
            GCHandle handle = (GCHandle)(*(IntPtr*)p);
            handle.Free();
            *(IntPtr*)p = IntPtr.Zero;
        }

        [DebuggerStepThrough]
        [SecurityCritical]
        static internal unsafe gcroot* gcroot_op_assign(gcroot* p, ProcessManager obj)
        {
            GCHandle handle = (GCHandle)(*(IntPtr*)p);
            // Replaces the handle's target in place, and no new handle is allocated. The handle
            // keeps obj reachable by the garbage collector until the target changes or the handle
            // is freed.
            handle.Target = obj;
            return p;
        }

        [SecuritySafeCritical]
        static internal unsafe ProcessManager gcroot_op_cast_ProcessManager(gcroot* p)
        {
            GCHandle handle = (GCHandle)(*(IntPtr*)p);
            // Gives null for an empty handle and throws InvalidCastException if the target is not
            // a ProcessManager. gcroot_op_member_access below does the same.
            return (ProcessManager)handle.Target;
        }

        [SecuritySafeCritical]
        static internal unsafe ProcessManager gcroot_op_member_access(gcroot* p)
        {
            GCHandle handle = (GCHandle)(*(IntPtr*)p);
            return (ProcessManager)handle.Target;
        }

        static internal unsafe void CentraDialog_OnOK(CObject* p)
        {
        }

        static internal unsafe void CBaseView_OnKeyDown(CWnd* p, uint nChar, uint nRepCnt, uint nFlags)
        {
            // Key presses get only the window's default handling, with no view-specific action.
            CWnd_Default(p);
        }

        static internal unsafe void CBaseView_DoDataExchange(CWnd* p, CDataExchange* pDX)
        {
        }

        static internal unsafe void CBaseView_DisableWindow(CWnd* p)
        {
            // The window handle sits at offset 32 of a CWnd; the radio handlers also read this
            // offset. The Win32 call enables or disables the whole view window.
            EnableWindow(*(HWND__**)((byte*)p + 32), 0);
        }

        static internal unsafe void CBaseView_EnableWindow(CWnd* p)
        {
            EnableWindow(*(HWND__**)((byte*)p + 32), 1);
        }

        static internal unsafe int CFormView_get_accChild(CFormView* p, tagVARIANT varChild, IDispatch** ppdispChild)
        {
            return CWnd_GetAccessibleChild((CWnd*)p, varChild, ppdispChild);
        }

        static internal unsafe int CFormView_get_accChildCount(CFormView* p, int* pcountChildren)
        {
            *pcountChildren = CWnd_GetAccessibleChildCount((CWnd*)p);
            return 0;
        }

        static internal unsafe int CFormView_get_accName(CFormView* p, tagVARIANT varChild, char** pszName)
        {
            return CWnd_GetAccessibleName((CWnd*)p, varChild, pszName);
        }

        static internal unsafe int CFormView_accLocation(CFormView* p, int* pxLeft, int* pyTop, int* pcxWidth, int* pcyHeight, tagVARIANT varChild)
        {
            return CWnd_AccessibleLocation((CWnd*)p, varChild, pxLeft, pyTop, pcxWidth, pcyHeight);
        }

        static internal unsafe int CFormView_accHitTest(CFormView* p, int xLeft, int yTop, tagVARIANT* pvarChild)
        {
            return CWnd_AccessibleHitTest((CWnd*)p, xLeft, yTop, pvarChild);
        }

        static internal unsafe AFX_MSGMAP* CBackupView_GetMessageMap(CBackupView* p)
        {
            return CBackupView_GetThisMessageMap();
        }

        static internal unsafe void CBackupView_OnButtonBack(CBackupView* p)
        {
            // Back and Next pass straight to the wizard at offset 196. They dereference that
            // pointer without a check, so CBackupView_SetBackupWizard must have run first.
            CBackupWizard_Back(*(CBackupWizard**)((byte*)p + 196));
        }

        static internal unsafe void CBackupView_OnButtonNext(CBackupView* p)
        {
            CBackupWizard_Next(*(CBackupWizard**)((byte*)p + 196));
        }

        static internal unsafe void CBackupView_OnButtonCancel(CBackupView* p)
        {
            // MB_YESNO | MB_ICONQUESTION | MB_DEFBUTTON2; 6 is IDYES
            if (CBkupUtilApp_AfxMessageBox(2100u, 292u, uint.MaxValue) != 6)
            {
                bgb(*(CBackupWizard**)((byte*)p + 196));
            }
            else
            {
                bey(*(CBackupWizard**)((byte*)p + 196), 1, 0u);
            }
        }

        static internal unsafe void CBackupView_OnButtonClose(CBackupView* p)
        {
            // cgu runs on the view before bgb is called on its wizard.
            cgu((CBaseView*)p);
            bgb(*(CBackupWizard**)((byte*)p + 196));
        }

        static internal unsafe int CBackupView_SetBackupWizard(CBackupView* p, CBackupWizard* pBackupWizard)
        {
            if (pBackupWizard == null)
            {
                // A null wizard is rejected and the pointer at offset 196 keeps its old value.
                return 0;
            }
            *(CBackupWizard**)((byte*)p + 196) = pBackupWizard;
            return 1;
        }

        static internal unsafe int CBackupView_OnWizardMessage(CBackupView* p, uint dwEventID, uint wParam, int lParam)
        {
            return CBaseView_OnWizardMessage((CBaseView*)p, dwEventID, wParam, lParam);
        }

        static internal unsafe void CBackupView1_DoDataExchange(CBackupView1* p, CDataExchange* pDX)
        {
            // Each DDX_Control binds a dialog control ID to a control object at the given offset
            // in the view. Later handlers reach these controls by the same offsets.
            DDX_Control(pDX, 1063, (CWnd*)((byte*)p + 464));
            DDX_Control(pDX, 1003, (CWnd*)((byte*)p + 232));
            DDX_Control(pDX, 1081, (CWnd*)((byte*)p + 580));
            DDX_Control(pDX, 1071, (CWnd*)((byte*)p + 700));
            DDX_Control(pDX, 1069, (CWnd*)((byte*)p + 840));
            DDX_Control(pDX, 1160, (CWnd*)((byte*)p + 980));
            DDX_Control(pDX, 1036, (CWnd*)((byte*)p + 1120));
            DDX_Control(pDX, 1161, (CWnd*)((byte*)p + 348));
            // The text is exchanged with the string at offset 1236, and DDV_MaxChars then limits
            // it to 64 characters. The same is done for ID 1037 below.
            DDX_Text(pDX, 1036, (ATL.CStringW*)((byte*)p + 1236));
            DDV_MaxChars(pDX, (ATL.CStringW*)((byte*)p + 1236), 64);
            DDX_Control(pDX, 1076, (CWnd*)((byte*)p + 1240));
            DDX_Control(pDX, 1037, (CWnd*)((byte*)p + 1356));
            DDX_Text(pDX, 1037, (ATL.CStringW*)((byte*)p + 1472));
            DDV_MaxChars(pDX, (ATL.CStringW*)((byte*)p + 1472), 64);
        }

        static internal unsafe void CBackupView1_OnInitialUpdate(CBackupView1* p)
        {
            CBaseView_OnInitialUpdate((CBaseView*)p);
            // Offsets 840 and 980 hold the controls bound to IDs 1069 and 1160. Every backup view
            // from 1 to 7 makes these same two IDs bold.
            CBoldText_SetBold((CBoldText*)((byte*)p + 840), 1);
            CBoldText_SetBold((CBoldText*)((byte*)p + 980), 1);
        }

        static internal unsafe AFX_MSGMAP* CBackupView1_GetMessageMap(CBackupView1* p)
        {
            return CBackupView1_GetThisMessageMap();
        }

        static internal unsafe void CBackupView1_OnRadioLocalPC(CBackupView1* p)
        {
            // BM_GETCHECK
            if (SendMessageW(*(HWND__**)((byte*)p + 496), 240u, 0u, 0) == 1)
            {
                CWnd_EnableWindow((CWnd*)((byte*)p + 1240), 1);
                CWnd_EnableWindow((CWnd*)((byte*)p + 1356), 1);
            }
            else
            {
                CWnd_EnableWindow((CWnd*)((byte*)p + 1240), 0);
                CWnd_EnableWindow((CWnd*)((byte*)p + 1356), 0);
            }
        }

        static internal unsafe void CBackupView2_OnInitialUpdate(CBackupView2* p)
        {
            CBaseView_OnInitialUpdate((CBaseView*)p);
            // bhz runs on the media list at offset 876, which is bound to ID 1019.
            bhz((CMediaListCtrl*)((byte*)p + 876));
            CBoldText_SetBold((CBoldText*)((byte*)p + 596), 1);
            CBoldText_SetBold((CBoldText*)((byte*)p + 736), 1);
            // BM_SETCHECK
            SendMessageW(*(HWND__**)((byte*)p + 1268), 241u, 1u, 0);
        }

        static internal unsafe void CBackupView2_DoDataExchange(CBackupView2* p, CDataExchange* pDX)
        {
            DDX_Control(pDX, 1085, (CWnd*)((byte*)p + 220));
            DDX_Control(pDX, 1081, (CWnd*)((byte*)p + 336));
            DDX_Control(pDX, 1071, (CWnd*)((byte*)p + 456));
            DDX_Control(pDX, 1069, (CWnd*)((byte*)p + 596));
            DDX_Control(pDX, 1160, (CWnd*)((byte*)p + 736));
            DDX_Control(pDX, 1019, (CWnd*)((byte*)p + 876));
            DDX_Control(pDX, 1164, (CWnd*)((byte*)p + 1120));
            DDX_Control(pDX, 1165, (CWnd*)((byte*)p + 1236));
        }

        static internal unsafe AFX_MSGMAP* CBackupView2_GetMessageMap(CBackupView2* p)
        {
            return CBackupView2_GetThisMessageMap();
        }

        static internal unsafe void CBackupView2_OnRadioThisDevice(CBackupView2* p)
        {
            // BM_GETCHECK
            if (SendMessageW(*(HWND__**)((byte*)p + 1152), 240u, 0u, 0) == 1)
            {
                CWnd_EnableWindow((CWnd*)((byte*)p + 876), 0);
            }
            else
            {
                CWnd_EnableWindow((CWnd*)((byte*)p + 876), 1);
            }
        }

        static internal unsafe void CBackupView3_DoDataExchange(CBackupView3* p, CDataExchange* pDX)
        {
            DDX_Control(pDX, 1085, (CWnd*)((byte*)p + 200));
            DDX_Control(pDX, 1081, (CWnd*)((byte*)p + 316));
            DDX_Control(pDX, 1004, (CWnd*)((byte*)p + 436));
            DDX_Control(pDX, 1069, (CWnd*)((byte*)p + 552));
            DDX_Control(pDX, 1071, (CWnd*)((byte*)p + 692));
            DDX_Control(pDX, 1160, (CWnd*)((byte*)p + 832));
            DDX_Control(pDX, 1003, (CWnd*)((byte*)p + 972));
            // Two strings, at offsets 1088 and 1092, take the text of IDs 1003 and 1004.
            DDX_Text(pDX, 1003, (ATL.CStringW*)((byte*)p + 1088));
            DDX_Text(pDX, 1004, (ATL.CStringW*)((byte*)p + 1092));
            DDX_Control(pDX, 1166, (CWnd*)((byte*)p + 1096));
        }

        static internal unsafe void CBackupView3_OnInitialUpdate(CBackupView3* p)
        {
            CBaseView_OnInitialUpdate((CBaseView*)p);
            CBoldText_SetBold((CBoldText*)((byte*)p + 552), 1);
            CBoldText_SetBold((CBoldText*)((byte*)p + 832), 1);
        }

        static internal unsafe AFX_MSGMAP* CBackupView3_GetMessageMap(CBackupView3* p)
        {
            return CBackupView3_GetThisMessageMap();
        }

        static internal unsafe void CBackupView4_DoDataExchange(CBackupView4* p, CDataExchange* pDX)
        {
            DDX_Control(pDX, 1011, (CWnd*)((byte*)p + 200));
            DDX_Control(pDX, 1085, (CWnd*)((byte*)p + 316));
            DDX_Control(pDX, 1081, (CWnd*)((byte*)p + 432));
            DDX_Control(pDX, 1063, (CWnd*)((byte*)p + 552));
            DDX_Control(pDX, 1075, (CWnd*)((byte*)p + 668));
            DDX_Control(pDX, 1076, (CWnd*)((byte*)p + 784));
            DDX_Control(pDX, 1036, (CWnd*)((byte*)p + 900));
            DDX_Control(pDX, 1065, (CWnd*)((byte*)p + 1016));
            DDX_Control(pDX, 1069, (CWnd*)((byte*)p + 1132));
            DDX_Control(pDX, 1071, (CWnd*)((byte*)p + 1272));
            DDX_Control(pDX, 1160, (CWnd*)((byte*)p + 1412));
            // Text for IDs 1065 and 1036 goes to the strings at offsets 1552 and 1556.
            DDX_Text(pDX, 1065, (ATL.CStringW*)((byte*)p + 1552));
            DDX_Text(pDX, 1036, (ATL.CStringW*)((byte*)p + 1556));
        }

        static internal unsafe void CBackupView4_OnInitialUpdate(CBackupView4* p)
        {
            CBaseView_OnInitialUpdate((CBaseView*)p);
            CBoldText_SetBold((CBoldText*)((byte*)p + 1132), 1);
            CBoldText_SetBold((CBoldText*)((byte*)p + 1412), 1);
        }

        static internal unsafe AFX_MSGMAP* CBackupView4_GetMessageMap(CBackupView4* p)
        {
            return CBackupView4_GetThisMessageMap();
        }

        static internal unsafe void CBackupView5_DoDataExchange(CBackupView5* p, CDataExchange* pDX)
        {
            DDX_Control(pDX, 1085, (CWnd*)((byte*)p + 200));
            DDX_Control(pDX, 1006, (CWnd*)((byte*)p + 316));
            DDX_Control(pDX, 1081, (CWnd*)((byte*)p + 432));
            DDX_Control(pDX, 1013, (CWnd*)((byte*)p + 552));
            DDX_Control(pDX, 1071, (CWnd*)((byte*)p + 668));
            DDX_Control(pDX, 1069, (CWnd*)((byte*)p + 808));
            DDX_Control(pDX, 1160, (CWnd*)((byte*)p + 948));
            DDX_Control(pDX, 1061, (CWnd*)((byte*)p + 1088));
            DDX_Control(pDX, 1062, (CWnd*)((byte*)p + 1224));
            DDX_Control(pDX, 1044, (CWnd*)((byte*)p + 1360));
            DDX_Control(pDX, 1042, (CWnd*)((byte*)p + 1496));
            DDX_Control(pDX, 1043, (CWnd*)((byte*)p + 1612));
            DDX_Control(pDX, 1041, (CWnd*)((byte*)p + 1728));
            DDX_Control(pDX, 1003, (CWnd*)((byte*)p + 1844));
            DDX_Control(pDX, 1170, (CWnd*)((byte*)p + 1960));
        }

        static internal unsafe void CBackupView5_OnInitialUpdate(CBackupView5* p)
        {
            CBaseView_OnInitialUpdate((CBaseView*)p);
            CBoldText_SetBold((CBoldText*)((byte*)p + 808), 1);
            CBoldText_SetBold((CBoldText*)((byte*)p + 948), 1);
            // cgy runs on the edit controls bound to IDs 1006 and 1003. CBackupView6 does the same
            // for its own offsets 332 and 1568.
            cgy((CBaseView*)p, (CEdit*)((byte*)p + 316));
            cgy((CBaseView*)p, (CEdit*)((byte*)p + 1844));
        }

        static internal unsafe AFX_MSGMAP* CBackupView5_GetMessageMap(CBackupView5* p)
        {
            return CBackupView5_GetThisMessageMap();
        }

        static internal unsafe void CBackupView6_DoDataExchange(CBackupView6* p, CDataExchange* pDX)
        {
            DDX_Control(pDX, 1085, (CWnd*)((byte*)p + 216));
            DDX_Control(pDX, 1006, (CWnd*)((byte*)p + 332));
            // ID 2 is bound here like any other control, to the object at offset 448.
            DDX_Control(pDX, 2, (CWnd*)((byte*)p + 448));
            DDX_Control(pDX, 1081, (CWnd*)((byte*)p + 564));
            DDX_Control(pDX, 1069, (CWnd*)((byte*)p + 684));
            DDX_Control(pDX, 1160, (CWnd*)((byte*)p + 964));
            DDX_Control(pDX, 1071, (CWnd*)((byte*)p + 824));
            DDX_Control(pDX, 1046, (CWnd*)((byte*)p + 1104));
            DDX_Control(pDX, 1170, (CWnd*)((byte*)p + 1220));
            DDX_Control(pDX, 1048, (CWnd*)((byte*)p + 1336));
            DDX_Control(pDX, 1049, (CWnd*)((byte*)p + 1452));
            DDX_Control(pDX, 1003, (CWnd*)((byte*)p + 1568));
            DDX_Control(pDX, 1060, (CWnd*)((byte*)p + 1684));
            DDX_Control(pDX, 1045, (CWnd*)((byte*)p + 1800));
        }

        static internal unsafe void CBackupView6_OnInitialUpdate(CBackupView6* p)
        {
            CBaseView_OnInitialUpdate((CBaseView*)p);
            CBoldText_SetBold((CBoldText*)((byte*)p + 684), 1);
            CBoldText_SetBold((CBoldText*)((byte*)p + 964), 1);
            cgy((CBaseView*)p, (CEdit*)((byte*)p + 332));
            cgy((CBaseView*)p, (CEdit*)((byte*)p + 1568));
        }

        static internal unsafe AFX_MSGMAP* CBackupView6_GetMessageMap(CBackupView6* p)
        {
            return CBackupView6_GetThisMessageMap();
        }

        static internal unsafe void CBackupView7_OnInitialUpdate(CBackupView7* p)
        {
            CBaseView_OnInitialUpdate((CBaseView*)p);
            // IDI_INFORMATION and IDI_ERROR
            *(HICON__**)((byte*)p + 200) = LoadIconW(null, (char*)32516);
            *(HICON__**)((byte*)p + 204) = LoadIconW(null, (char*)32513);
            CBoldText_SetBold((CBoldText*)((byte*)p + 560), 1);
            CBoldText_SetBold((CBoldText*)((byte*)p + 840), 1);
            // cgy runs on the controls bound to IDs 1006, 1003 and 1077.
            cgy((CBaseView*)p, (CEdit*)((byte*)p + 208));
            cgy((CBaseView*)p, (CEdit*)((byte*)p + 1212));
            cgy((CBaseView*)p, (CEdit*)((byte*)p + 1328));
        }

        static internal unsafe void CBackupView7_DoDataExchange(CBackupView7* p, CDataExchange* pDX)
        {
            DDX_Control(pDX, 1006, (CWnd*)((byte*)p + 208));
            DDX_Control(pDX, 1015, (CWnd*)((byte*)p + 324));
            DDX_Control(pDX, 1081, (CWnd*)((byte*)p + 440));
            DDX_Control(pDX, 1069, (CWnd*)((byte*)p + 560));
            DDX_Control(pDX, 1071, (CWnd*)((byte*)p + 700));
            DDX_Control(pDX, 1160, (CWnd*)((byte*)p + 840));
            DDX_Control(pDX, 1170, (CWnd*)((byte*)p + 980));
            DDX_Control(pDX, 1053, (CWnd*)((byte*)p + 1096));
            DDX_Control(pDX, 1003, (CWnd*)((byte*)p + 1212));
            DDX_Control(pDX, 1077, (CWnd*)((byte*)p + 1328));
            DDX_Control(pDX, 1054, (CWnd*)((byte*)p + 1444));
        }

        static internal unsafe AFX_MSGMAP* CBackupView7_GetMessageMap(CBackupView7* p)
        {
            return CBackupView7_GetThisMessageMap();
        }

        static internal unsafe void CBackupView7_OnButtonCancel(CBackupView7* p)
        {
            // On this last page the Cancel handler opens the report file instead of cancelling the
            // wizard.
            CBackupWizard_OpenReportFile(*(CBackupWizard**)((byte*)p + 196));
        }

        static internal unsafe void CBackupView7_OnButtonDone(CBackupView7* p)
        {
            // The wizard quits with 0 first. The close message is then posted, not sent, so the
            // main window handles it only after this handler returns.
            CBackupWizard_Quit(*(CBackupWizard**)((byte*)p + 196), 0);
            // WM_CLOSE
            PostMessageW(*(HWND__**)((byte*)AfxGetMainWnd() + 32), 16u, 0u, 0);
        }

        static internal unsafe void CBackupView7_OnShowWindow(CBackupView7* p)
        {
        }

        static internal unsafe void CArray_Serialize(an* p, CArchive* ar)
        {
            // Bit 1 of the int at offset 24 sets the direction. When it is clear the element count
            // at offset 8 is written, and when it is set the count is read and the array resized
            // to it; -1 leaves the grow-by value as it was.
            if ((*(int*)((byte*)ar + 24) & 1) == 0)
            {
                CArchive_WriteCount(ar, *(uint*)((byte*)p + 8));
            }
            else
            {
                uint count = CArchive_ReadCount(ar);
                CArray_SetSize(p, (int)count, -1);
            }
            // Runs after any resize, so in both directions it serializes exactly the number of
            // elements the array now holds, starting from the data pointer at offset 4.
            SerializeElements(ar, *(void**)((byte*)p + 4), *(int*)((byte*)p + 8));
        }
    }
}
