/*
 * Gives typed access to native objects whose fields sit at fixed byte offsets, with every field
 * and pointer kept in a 4-byte slot. It covers the auto-protect timeout and password, the
 * application's settings and lists, and array helpers that shrink, trim and serialize fixed-size
 * records as raw bytes. It also wraps the device's connection calls, binds several dialogs'
 * controls and tracks their cancel state, and creates the main frame and forwards its messages.
 * Window events reach the wizard through the app pointer that Main stores in the module state at
 * offset 4: CBkupUtilApp_OnWizardMessage records each event and hands it on to the document. A
 * timeout check depends on CAutoProtectInfo_StartTimer having stamped a start tick first.
 */
namespace DRADEVIO.bt.psda.Plugin.HDDBK {
internal partial class Module1 {
    /// <summary>
    /// Takes the timeout in minutes and stores it as an index from 0 to 7, which
    /// CAutoProtectInfo_IsTimedOut turns back into milliseconds; for example 30 becomes index 2,
    /// later read as 1,800,000 ms. Only the eight listed values are accepted; any other returns 0
    /// and leaves the stored index unchanged.
    /// </summary>
    internal static unsafe int CAutoProtectInfo_SetTimeout(CAutoProtectInfo* p, int nTimeout) {
        int result = 1;
        // The int at offset 8 must be exactly 1, otherwise nothing is stored and 0 is returned;
        // CAutoProtectInfo_SetNewPasswd keeps the same rule.
        if (*(int*)((nint)p + 8) != 1) {
            return 0;
        }
        switch (nTimeout) {
            case 1:
                *(int*)((nint)p + 12) = 0;
                break;
            case 10:
                *(int*)((nint)p + 12) = 1;
                break;
            case 30:
                *(int*)((nint)p + 12) = 2;
                break;
            case 60:
                *(int*)((nint)p + 12) = 3;
                break;
            case 120:
                *(int*)((nint)p + 12) = 4;
                break;
            case 180:
                *(int*)((nint)p + 12) = 5;
                break;
            case 240:
                *(int*)((nint)p + 12) = 6;
                break;
            case 300:
                *(int*)((nint)p + 12) = 7;
                break;
            default:
                result = 0;
                break;
        }
        return result;
}
    /// <summary>
    /// Stamps the start tick that CAutoProtectInfo_IsTimedOut measures from; GetTickCount counts
    /// milliseconds since boot in 32 bits, so it wraps after about 49.7 days.
    /// </summary>
    internal static unsafe int CAutoProtectInfo_StartTimer(CAutoProtectInfo* p) {
        *(int*)((nint)p + 16) = (int)GetTickCount();
        return 1;
    }
    /// <summary>
    /// Returns 1 once the time since the stamped start reaches the chosen timeout, and 0 while it
    /// has not or while protection is off.
    /// </summary>
    internal static unsafe int CAutoProtectInfo_IsTimedOut(CAutoProtectInfo* p) {
        uint timeoutMs = 0u;
        if (CAutoProtectInfo_IsEnabled(p) == 0) {
            return 0;
        }
        // An index outside 0..7 leaves timeoutMs at 0, so any elapsed time then counts as timed
        // out.
        switch (*(int*)((nint)p + 12)) {
            case 0:
                timeoutMs = 60000u;
                break;
            case 1:
                timeoutMs = 600000u;
                break;
            case 2:
                timeoutMs = 1800000u;
                break;
            case 3:
                timeoutMs = 3600000u;
                break;
            case 4:
                timeoutMs = 7200000u;
                break;
            case 5:
                timeoutMs = 10800000u;
                break;
            case 6:
                timeoutMs = 14400000u;
                break;
            case 7:
                timeoutMs = 18000000u;
                break;
        }
        uint now = GetTickCount();
        uint start = (uint)(*(int*)((nint)p + 16));
        // A start larger than now means the tick counter wrapped: the elapsed time is rebuilt from
        // both ends and the start is zeroed so the subtraction below yields it. For example start
        // 4,294,967,000 and now 500 give 295 + 500 = 795 ms.
        if (start > now) {
            now = uint.MaxValue - start + now;
            *(int*)((nint)p + 16) = 0;
        }
        return (uint)((int)now - *(int*)((nint)p + 16)) < timeoutMs ? 0 : 1;
}
    internal static unsafe int CAutoProtectInfo_SetNewPasswd(CAutoProtectInfo* p, sbyte* pszNewPasswd) {
        if (*(int*)((nint)p + 8) != 1) {
            return 0;
        }
        if (pszNewPasswd == null) {
            return 0;
        }
        // The new password replaces the string held at offset 4; a null pointer is refused before
        // the assignment.
        CStringA_op_assign((ATL.CStringA*)((nint)p + 4), pszNewPasswd);
        return 1;
}
    /// <summary>
    /// Releases the module handle held at offset 12 at most once, since the slot is zeroed after
    /// freeing and a zero slot is skipped.
    /// </summary>
    internal static unsafe int CAppData_FreeLibrary(CAppData* p) {
        uint hModule = (uint)(*(int*)((nint)p + 12));
        if (hModule != 0u) {
            FreeLibrary(hModule);
            *(int*)((nint)p + 12) = 0;
        }
        return 1;
}
    /// <summary>
    /// Hands out the address of the list embedded at offset 64, not a copy, so changes made through
    /// it alter the app data; the overload below copies the list instead.
    /// </summary>
    internal static unsafe int CAppData_GetMfpList(CAppData* p, CMfpInfoList** ppMfpList) {
        if (ppMfpList == null) {
            return 0;
        }
        *(int*)ppMfpList = (int)((nint)p + 64);
        return 1;
}
    internal static unsafe int CAppData_GetMfpList(CAppData* p, CMfpInfoList* objMfpList) {
        CMfpInfoList_Copy(objMfpList, (CMfpInfoList*)((nint)p + 64));
        return 1;
}
    /// <summary>
    /// Like the other list getters, writes the address of the embedded search list at offset 96 and
    /// returns 0 only for a null out pointer.
    /// </summary>
    internal static unsafe int CAppData_GetSrchList(CAppData* p, CSearchMIBList** ppSrchList) {
        if (ppSrchList == null) {
            return 0;
        }
        *(int*)ppSrchList = (int)((nint)p + 96);
        return 1;
}
    internal static unsafe int CAppData_GetUnitList(CAppData* p, CDevUnitList** ppUnitList) {
        if (ppUnitList == null) {
            return 0;
        }
        *(int*)ppUnitList = (int)((nint)p + 140);
        return 1;
}
    /// <summary>
    /// These string getters copy the value at their offset into the caller's string and always
    /// return 1; the matching setters refuse a null source and return 0.
    /// </summary>
    internal static unsafe int CAppData_GetFileName(CAppData* p, ATL.CStringW* strFileName) {
        CStringW_op_assign(strFileName, (ATL.CStringW*)((nint)p + 16));
        return 1;
}
    internal static unsafe int CAppData_GetRes(CAppData* p, ATL.CStringW* strRes) {
        CStringW_op_assign(strRes, (ATL.CStringW*)((nint)p + 28));
        return 1;
}
    internal static unsafe int CAppData_GetPlugin(CAppData* p, ATL.CStringW* strPlugin) {
        CStringW_op_assign(strPlugin, (ATL.CStringW*)((nint)p + 24));
        return 1;
}
    internal static unsafe int CAppData_SetDocFolderDir(CAppData* p, char* pszDocFolderDir) {
        if (pszDocFolderDir == null) {
            return 0;
        }
        CStringW_op_assign((ATL.CStringW*)((nint)p + 188), pszDocFolderDir);
        return 1;
}
    internal static unsafe int CAppData_GetDocFolderDir(CAppData* p, ATL.CStringW* strDocFolderDir) {
        CStringW_op_assign(strDocFolderDir, (ATL.CStringW*)((nint)p + 188));
        return 1;
}
    internal static unsafe int CAppData_SetLastBackupDir(CAppData* p, char* pszLastBackupDir) {
        if (pszLastBackupDir == null) {
            return 0;
        }
        CStringW_op_assign((ATL.CStringW*)((nint)p + 36), pszLastBackupDir);
        return 1;
}
    internal static unsafe int CAppData_GetLastBackupDir(CAppData* p, ATL.CStringW* strLastBackupDir) {
        CStringW_op_assign(strLastBackupDir, (ATL.CStringW*)((nint)p + 36));
        return 1;
}
    internal static unsafe int CAppData_GetReportDir(CAppData* p, ATL.CStringW* strReportDir) {
        CStringW_op_assign(strReportDir, (ATL.CStringW*)((nint)p + 32));
        return 1;
}
    /// <summary>
    /// Copies the verify flag at offset 52 into the caller's int; the out pointer is not checked
    /// for null.
    /// </summary>
    internal static unsafe int CAppData_GetVerify(CAppData* p, int* bVerify) {
        *bVerify = *(int*)((nint)p + 52);
        return 1;
}
    internal static unsafe int CAppData_SetEncrypt(CAppData* p, int bEncrypt) {
        *(int*)((nint)p + 56) = bEncrypt;
        return 1;
}
    internal static unsafe int CAppData_GetEncrypt(CAppData* p, int* bEncrypt) {
        *bEncrypt = *(int*)((nint)p + 56);
        return 1;
}
    /// <summary>
    /// Calls bnx only when the int at offset 60 is 1, and returns 1 in both cases.
    /// </summary>
    internal static unsafe int bnw(CAppData* p) {
        if (*(int*)((nint)p + 60) != 1) {
            return 1;
        }
        bnx(p);
        return 1;
}
    internal static unsafe int CAppData_SetLocale(CAppData* p, char* pszLocale) {
        if (pszLocale == null) {
            return 0;
        }
        // The name is parsed into a CultureInfo and only its numeric LCID is kept at offset 200,
        // where CAppData_GetLocale reads it back; a name .NET does not know makes the constructor
        // throw CultureNotFoundException instead of returning 0.
        System.Globalization.CultureInfo culture = new System.Globalization.CultureInfo(new string(pszLocale));
        *(int*)((nint)p + 200) = culture.LCID;
        return 1;
}
    /// <summary>
    /// Works on the list embedded at offset 64, calling blt only when bln returns 2 or more after
    /// bls has taken the new info.
    /// </summary>
    internal static unsafe int CAppData_UpdateMfpList(CAppData* p, tagUTIL_MFPINFOEX* pInfoEx) {
        CMfpInfoList* mfpList = (CMfpInfoList*)((nint)p + 64);
        blr(mfpList, 0);
        bls(mfpList, pInfoEx);
        if (bln(mfpList, 0) >= 2) {
            blt(mfpList, 0);
        }
        blw(mfpList, 0);
        return 1;
}
    internal static unsafe int bog(CAppData* p) {
        return *(int*)((nint)p + 196);
}
    internal static unsafe int CAppData_GetLocale(CAppData* p, uint* lcLocale) {
        *(int*)lcLocale = *(int*)((nint)p + 200);
        return 1;
}
    /// <summary>
    /// Shrinks the buffer so its capacity at offset 12 equals the element count at offset 8, with
    /// 956 bytes per element. For example, 3 elements in room for 8 get a new 2,868-byte block, the
    /// old block is freed and the capacity becomes 3. A count of 0 leaves the data pointer null.
    /// </summary>
    internal static unsafe void CArray_FreeExtra(CArray_tagUTIL_MFPINFOEX* p) {
        tagUTIL_MFPINFOEX* newData;
        int count = *(int*)((nint)p + 8);
        if (count != *(int*)((nint)p + 12)) {
            newData = null;
            if (count != 0) {
                newData = (tagUTIL_MFPINFOEX*)operator__new_array((uint)(count * 956));
                uint byteCount = (uint)(*(int*)((nint)p + 8) * 956);
                void* source = (void*)(*(int*)((nint)p + 4));
                // The copy's error code decides the outcome: 12 raises a memory exception, 0 and
                // 80 carry on, and any other value raises an invalid-argument exception.
                int error = memcpy_s((void*)newData, byteCount, source, byteCount);
                if (error == 12) {
                    AfxThrowMemoryException();
                } else if (error != 0 && error != 80) {
                    AfxThrowInvalidArgException();
                }
            }
            operator__delete_array(*(int*)((nint)p + 4));
            *(int*)((nint)p + 4) = (int)newData;
            *(int*)((nint)p + 12) = *(int*)((nint)p + 8);
        }
}
    /// <summary>
    /// Removes nCount records starting at nIndex by sliding the tail down, while the buffer keeps
    /// its capacity. For example size 5, index 1 and count 2 give end 3, so 2 records (1,912 bytes)
    /// move from slot 3 to slot 1 and the size becomes 3.
    /// </summary>
    internal static unsafe void CArray_RemoveAt(CArray_tagUTIL_MFPINFOEX* p, int nIndex, int nCount) {
        int end = nIndex + nCount;
        if (nIndex >= 0 && nCount >= 0) {
            int size = *(int*)((nint)p + 8);
            // The end must not pass the size, and the two end checks catch an nIndex + nCount that
            // overflowed to a smaller value; failing any check throws an invalid-argument
            // exception.
            if (end <= size && end >= nIndex && end >= nCount) {
                int moveCount = size - end;
                if (moveCount != 0) {
                    int data = *(int*)((nint)p + 4);
                    void* source = (void*)(end * 956 + data);
                    void* destination = (void*)(nIndex * 956 + data);
                    uint byteCount = (uint)(moveCount * 956);
                    int error = memmove_s(destination, byteCount, source, byteCount);
                    if (error == 12) {
                        AfxThrowMemoryException();
                    } else if (error != 0 && error != 80) {
                        AfxThrowInvalidArgException();
                    }
                }
                *(int*)((nint)p + 8) = *(int*)((nint)p + 8) - nCount;
                return;
            }
        }
        AfxThrowInvalidArgException();
}
    internal static unsafe void CArray_Serialize(CArray_tagUTIL_MFPINFOEX* p, CArchive* ar) {
        // Bit 1 of the archive's flags at offset 24 marks loading. When it is clear, the count is
        // written first; otherwise the count is read and the array resized to it before the
        // records are read into the new buffer.
        if ((*(int*)((nint)ar + 24) & 1) == 0) {
            CArchive_WriteCount(ar, (uint)(*(int*)((nint)p + 8)));
        } else {
            uint count = CArchive_ReadCount(ar);
            CArray_SetSize(p, (int)count, -1);
        }
        SerializeElements(ar, (tagUTIL_MFPINFOEX*)(*(int*)((nint)p + 4)), *(int*)((nint)p + 8));
}
    /// <summary>
    /// Moves the records as raw bytes, 956 per record, in chunks of at most 2,246,321 records, so
    /// each byte count stays at or below 2,147,482,876 and under 2^31.
    /// </summary>
    internal static unsafe void SerializeElements(CArchive* ar, tagUTIL_MFPINFOEX* pElements, int nCount) {
        // A null buffer is accepted only when there is nothing to move.
        if (nCount != 0 && pElements == null) {
            AfxThrowInvalidArgException();
        }
        uint remaining = (uint)nCount;
        tagUTIL_MFPINFOEX* cursor = pElements;
        if ((*(int*)((nint)ar + 24) & 1) == 0) {
            if (remaining > 0u) {
                do {
                    uint chunk = remaining >= 2246321u ? 2246321u : remaining;
                    uint byteCount = chunk * 956u;
                    CArchive_Write(ar, (void*)cursor, byteCount);
                    remaining = remaining - chunk;
                    cursor = (tagUTIL_MFPINFOEX*)((nint)cursor + (nint)byteCount);
                } while (remaining > 0u);
            }
        } else {
            if (remaining > 0u) {
                do {
                    uint chunk = remaining >= 2246321u ? 2246321u : remaining;
                    uint byteCount = chunk * 956u;
                    // A short read throws an archive exception with cause 3, so a truncated
                    // archive stops the load with an exception instead of returning normally.
                    if (CArchive_Read(ar, (void*)cursor, byteCount) != byteCount) {
                        AfxThrowArchiveException(3, 0);
                        break;
                    }
                    remaining = remaining - chunk;
                    cursor = (tagUTIL_MFPINFOEX*)((nint)cursor + (nint)byteCount);
                } while (remaining > 0u);
            }
        }
}
    /// <summary>
    /// Stores the transfer mode and port before MTcp_Initialize runs, so both stay set even when it
    /// fails and error code 501 is recorded.
    /// </summary>
    internal static unsafe int CDevice_Initialize(CDevice* p, int nTransMode, int nPortNo) {
        *(int*)((nint)p + 8) = nTransMode;
        *(int*)((nint)p + 12) = nPortNo;
        if (MTcp_Initialize(nTransMode) != 1) {
            CBkupUtilApp_SetLastErrorCode(501u);
            return 0;
        }
        return 1;
}
    internal static unsafe int CDevice_Uninitialize(CDevice* p) {
        // Calls boy(p, 1, 0) before the transport is shut down; a failed shutdown records error
        // code 502.
        boy(p, 1, 0);
        if (MTcp_Uninitialize() != 1) {
            CBkupUtilApp_SetLastErrorCode(502u);
            return 0;
        }
        return 1;
}
    /// <summary>
    /// Reads the connection handle at offset 4. An unusable handle returns 0 without recording an
    /// error, while a failed keep-alive records 2400 and 26000 together with the transport's own
    /// last error.
    /// </summary>
    internal static unsafe int CDevice_KeepConnection(CDevice* p) {
        if (MTcp_IsEnabledHandle(*(int*)((nint)p + 4)) != 1) {
            return 0;
        }
        if (MTcp_KeepConnection(*(int*)((nint)p + 4)) != 1) {
            uint lastError = (uint)MTcp_GetLastError(*(int*)((nint)p + 4));
            CBkupUtilApp_SetLastErrorCode(2400u, 26000u, lastError, null);
            return 0;
        }
        return 1;
}
    internal static unsafe void CDevice_SetTrace(CDevice* p, int bTrace) {
        *(int*)((nint)p + 28) = bTrace;
}
    /// <summary>
    /// Only the major version counts: 3.9 is rejected and 4.0 is accepted, whatever the minor
    /// version is.
    /// </summary>
    internal static unsafe int CDeviceManager_IsSupportedVersion(CDeviceManager* p, int nMajorVer, int nMinorVer) {
        return nMajorVer >= 4 ? 1 : 0;
}
    /// <summary>
    /// Keeps the caller's pointer rather than a copy, so the list must stay valid for as long as
    /// the manager uses it.
    /// </summary>
    internal static unsafe int CDeviceManager_SetUnitList(CDeviceManager* p, CDevUnitList* pUnitList) {
        if (pUnitList == null) {
            return 0;
        }
        *(int*)((nint)p + 8) = (int)pUnitList;
        return 1;
}
    internal static unsafe int CDeviceManager_SetSrchMIBList(CDeviceManager* p, CSearchMIBList* pSrchMIBList) {
        if (pSrchMIBList == null) {
            return 0;
        }
        *(int*)((nint)p + 12) = (int)pSrchMIBList;
        return 1;
}
    internal static unsafe void CConnectProgressDlg_DoDataExchange(CConnectProgressDlg* p, CDataExchange* pDX) {
        DDX_Control(pDX, 2, (CWnd*)((nint)p + 156));
        DDX_Control(pDX, 1004, (CWnd*)((nint)p + 272));
}
    internal static unsafe AFX_MSGMAP* CConnectProgressDlg_GetMessageMap(CConnectProgressDlg* p) {
        return CConnectProgressDlg_GetThisMessageMap();
}
    /// <summary>
    /// Disables the parent window while this dialog is up, so input goes only to the progress
    /// dialog; CConnectProgressDlg_DestroyWindow enables the parent again, so the two calls must
    /// stay paired.
    /// </summary>
    internal static unsafe int CConnectProgressDlg_OnInitDialog(CConnectProgressDlg* p) {
        CDialog_OnInitDialog((CDialog*)p);
        CWnd_EnableWindow(CWnd_FromHandle(GetParent(*(int*)((nint)p + 32))), 0);
        CWnd_EnableWindow((CWnd*)p, 1);
        return 1;
}
    internal static unsafe int CConnectProgressDlg_DestroyWindow(CConnectProgressDlg* p) {
        CWnd_EnableWindow(CWnd_FromHandle(GetParent(*(int*)((nint)p + 32))), 1);
        return CWnd_DestroyWindow((CWnd*)p);
}
    /// <summary>
    /// Clears the cancel flag at offset 388 before calling cnb, so a cancel from an earlier run is
    /// not reported again by CConnectProgressDlg_IsCanceled.
    /// </summary>
    internal static unsafe void brv(CConnectProgressDlg* p) {
        *(int*)((nint)p + 388) = 0;
        cnb((CWnd*)p);
}
    /// <summary>
    /// Changes the cursor and disables the button bound to control 2, so cancel can be pressed only
    /// once. It then raises the flag that CConnectProgressDlg_IsCanceled returns and passes the
    /// cancel on to whichever wizard was registered.
    /// </summary>
    internal static unsafe void CConnectProgressDlg_OnCancel(CConnectProgressDlg* p) {
        SetCursor(LoadCursorW(0, 32514));
        CWnd_EnableWindow((CWnd*)((nint)p + 156), 0);
        *(int*)((nint)p + 388) = 1;
        uint restoreWizard;
        uint backupWizard = (uint)(*(int*)((nint)p + 392));
        // A wizard pointer of 0 means none was registered through the setters below, so that
        // wizard is not told.
        if (backupWizard != 0u) {
            CBackupWizard_SetCanceled(backupWizard, 1);
        }
        restoreWizard = (uint)(*(int*)((nint)p + 396));
        if (restoreWizard != 0u) {
            CRestoreWizard_SetCanceled((CRestoreWizard*)restoreWizard, 1);
        }
}
    /// <summary>
    /// Pumps pending messages first, so that a click on cancel during a long operation is handled
    /// before the flag at offset 388 is read.
    /// </summary>
    internal static unsafe int CConnectProgressDlg_IsCanceled(CConnectProgressDlg* p) {
        CBaseDialog_PumpMessages((CBaseDialog*)p);
        return *(int*)((nint)p + 388);
}
    internal static unsafe int CConnectProgressDlg_SetBackupWizard(CConnectProgressDlg* p, CBackupWizard* pObj) {
        *(int*)((nint)p + 392) = (int)pObj;
        return 1;
}
    internal static unsafe int CConnectProgressDlg_SetRestoreWizard(CConnectProgressDlg* p, CRestoreWizard* pObj) {
        *(int*)((nint)p + 396) = (int)pObj;
        return 1;
}
    /// <summary>
    /// Edit controls 1036 and 1037 are both capped at 64 characters when data is saved, and check
    /// box 1063 is read into the int at offset 292.
    /// </summary>
    internal static unsafe void CMfpPassDlg_DoDataExchange(CMfpPassDlg* p, CDataExchange* pDX) {
        DDX_Text(pDX, 1085, (ATL.CStringW*)((nint)p + 156));
        DDX_Text(pDX, 1065, (ATL.CStringW*)((nint)p + 160));
        DDX_Text(pDX, 1004, (ATL.CStringW*)((nint)p + 164));
        DDX_Control(pDX, 1036, (CWnd*)((nint)p + 168));
        DDX_Check(pDX, 1063, (int*)((nint)p + 292));
        ATL.CStringW* strEdit1037;
        ATL.CStringW* strEdit1036 = (ATL.CStringW*)((nint)p + 284);
        DDX_Text(pDX, 1036, strEdit1036);
        DDV_MaxChars(pDX, strEdit1036, 64);
        DDX_Text(pDX, 1003, (ATL.CStringW*)((nint)p + 288));
        DDX_Control(pDX, 1063, (CWnd*)((nint)p + 296));
        DDX_Control(pDX, 1076, (CWnd*)((nint)p + 412));
        DDX_Control(pDX, 1037, (CWnd*)((nint)p + 528));
        strEdit1037 = (ATL.CStringW*)((nint)p + 644);
        DDX_Text(pDX, 1037, strEdit1037);
        DDV_MaxChars(pDX, strEdit1037, 64);
}
    internal static unsafe AFX_MSGMAP* CMfpPassDlg_GetMessageMap(CMfpPassDlg* p) {
        return CMfpPassDlg_GetThisMessageMap();
}
    internal static unsafe void CMfpPassDlg_OnRadioLocalPC(CMfpPassDlg* p) {
        // The handle at offset 328 belongs to the check box control at offset 296, whose window
        // handle sits 32 bytes into it, just as the dialog's own handle sits at offset 32. A reply
        // of 1 enables controls 1076 and 1037; anything else disables them.
        if (SendMessageW(*(int*)((nint)p + 328), 240u, 0u, 0) == 1) {
            CWnd_EnableWindow((CWnd*)((nint)p + 412), 1);
            CWnd_EnableWindow((CWnd*)((nint)p + 528), 1);
        } else {
            CWnd_EnableWindow((CWnd*)((nint)p + 412), 0);
            CWnd_EnableWindow((CWnd*)((nint)p + 528), 0);
        }
}
    internal static unsafe void CGetBoxInfoProgressDlg_DoDataExchange(CGetBoxInfoProgressDlg* p, CDataExchange* pDX) {
        DDX_Control(pDX, 1171, (CWnd*)((nint)p + 156));
}
    internal static unsafe AFX_MSGMAP* CGetBoxInfoProgressDlg_GetMessageMap(CGetBoxInfoProgressDlg* p) {
        return CGetBoxInfoProgressDlg_GetThisMessageMap();
}
    /// <summary>
    /// Re-enables the parent window, then sends two messages to control 1171, whose handle sits at
    /// offset 188, before the dialog is destroyed.
    /// </summary>
    internal static unsafe int CGetBoxInfoProgressDlg_DestroyWindow(CGetBoxInfoProgressDlg* p) {
        CWnd_EnableWindow(CWnd_FromHandle(GetParent(*(int*)((nint)p + 32))), 1);
        SendMessageW(*(int*)((nint)p + 188), 1126u, 0u, 0);
        SendMessageW(*(int*)((nint)p + 188), 1127u, 0u, 0);
        return CWnd_DestroyWindow((CWnd*)p);
}
    internal static unsafe int CGetBoxInfoProgressDlg_SetBackupWizard(CGetBoxInfoProgressDlg* p, CBackupWizard* pObj) {
        *(int*)((nint)p + 272) = (int)pObj;
        return 1;
}
    /// <summary>
    /// A null section or entry only triggers bta, which calls coz(8088, 0) when aez is 1; the write
    /// then goes on with the string's buffer in either case.
    /// </summary>
    internal static unsafe int WriteProfileString(char* lpSec, char* lpEntry, ATL.CStringW* strValue) {
        if (lpSec == null || lpEntry == null) {
            bta();
        }
        return WriteProfileString(lpSec, lpEntry, CSimpleStringT_GetString((ATL.CSimpleStringT*)strValue));
}
    internal static unsafe void bta() {
        if (aez == 1) {
            coz(8088, 0);
        }
}
    internal static unsafe void btb(CException* p) {
}
    /// <summary>
    /// The int at offset 1050096 marks that the buffers exist; it is cleared at the end, so a
    /// second call returns 1 at once without freeing anything again.
    /// </summary>
    internal static unsafe int CLocalStorage_FreeBuffers(CLocalStorage* p) {
        if (*(int*)((nint)p + 1050096) == 0) {
            return 1;
        }
        operator__delete_array(*(int*)((nint)p + 1050132));
        *(int*)((nint)p + 1050132) = 0;
        operator__delete_array(*(int*)((nint)p + 1050136));
        *(int*)((nint)p + 1050136) = 0;
        operator__delete_array(*(int*)((nint)p + 1050140));
        *(int*)((nint)p + 1050096) = 0;
        return 1;
}
    internal static unsafe int CLocalStorage_SetVerify(CLocalStorage* p, int bVerify) {
        *(int*)((nint)p + 1050120) = bVerify;
        return 1;
}
    internal static unsafe void CArray_Serialize(CArray_tagUTIL_BKUPFILEINFO* p, CArchive* ar) {
        if ((*(int*)((nint)ar + 24) & 1) == 0) {
            CArchive_WriteCount(ar, (uint)(*(int*)((nint)p + 8)));
        } else {
            uint count = CArchive_ReadCount(ar);
            CArray_SetSize(p, (int)count, -1);
        }
        SerializeElements(ar, (tagUTIL_BKUPFILEINFO*)(*(int*)((nint)p + 4)), *(int*)((nint)p + 8));
}
    internal static unsafe void CArray_Serialize(CArray_tagUTIL_PARTFILEINFO* p, CArchive* ar) {
        if ((*(int*)((nint)ar + 24) & 1) == 0) {
            CArchive_WriteCount(ar, (uint)(*(int*)((nint)p + 8)));
        } else {
            uint count = CArchive_ReadCount(ar);
            CArray_SetSize(p, (int)count, -1);
        }
        SerializeElements(ar, (tagUTIL_PARTFILEINFO*)(*(int*)((nint)p + 4)), *(int*)((nint)p + 8));
}
    /// <summary>
    /// Returns a pointer into the buffer at 80 bytes per record, so index 2 gives the data pointer
    /// plus 160; an index below 0, or at or past the count, throws.
    /// </summary>
    internal static unsafe tagUTIL_BKUPFILEINFO* CArray_ElementAt(CArray_tagUTIL_BKUPFILEINFO* p, int nIndex) {
        if (nIndex >= 0 && nIndex < *(int*)((nint)p + 8)) {
            return (tagUTIL_BKUPFILEINFO*)(nIndex * 80 + *(int*)((nint)p + 4));
        }
        AfxThrowInvalidArgException();
        return null;
}
    /// <summary>
    /// Uses the same chunked raw transfer as the 956-byte version: 80-byte records in chunks of at
    /// most 26,843,545, which is at most 2,147,483,600 bytes per call.
    /// </summary>
    internal static unsafe void SerializeElements(CArchive* ar, tagUTIL_BKUPFILEINFO* pElements, int nCount) {
        if (nCount != 0 && pElements == null) {
            AfxThrowInvalidArgException();
        }
        uint remaining = (uint)nCount;
        tagUTIL_BKUPFILEINFO* cursor = pElements;
        if ((*(int*)((nint)ar + 24) & 1) == 0) {
            if (remaining > 0u) {
                do {
                    uint chunk = remaining >= 26843545u ? 26843545u : remaining;
                    uint byteCount = chunk * 80u;
                    CArchive_Write(ar, (void*)cursor, byteCount);
                    remaining = remaining - chunk;
                    cursor = (tagUTIL_BKUPFILEINFO*)((nint)cursor + (nint)byteCount);
                } while (remaining > 0u);
            }
        } else {
            if (remaining > 0u) {
                do {
                    uint chunk = remaining >= 26843545u ? 26843545u : remaining;
                    uint byteCount = chunk * 80u;
                    if (CArchive_Read(ar, (void*)cursor, byteCount) != byteCount) {
                        AfxThrowArchiveException(3, 0);
                        break;
                    }
                    remaining = remaining - chunk;
                    cursor = (tagUTIL_BKUPFILEINFO*)((nint)cursor + (nint)byteCount);
                } while (remaining > 0u);
            }
        }
}
    /// <summary>
    /// Here the records are 277 bytes, moved in chunks of at most 7,752,648, which is at most
    /// 2,147,483,496 bytes per call, still under 2^31.
    /// </summary>
    internal static unsafe void SerializeElements(CArchive* ar, tagUTIL_PARTFILEINFO* pElements, int nCount) {
        if (nCount != 0 && pElements == null) {
            AfxThrowInvalidArgException();
        }
        uint remaining = (uint)nCount;
        tagUTIL_PARTFILEINFO* cursor = pElements;
        if ((*(int*)((nint)ar + 24) & 1) == 0) {
            if (remaining > 0u) {
                do {
                    uint chunk = remaining >= 7752648u ? 7752648u : remaining;
                    uint byteCount = chunk * 277u;
                    CArchive_Write(ar, (void*)cursor, byteCount);
                    remaining = remaining - chunk;
                    cursor = (tagUTIL_PARTFILEINFO*)((nint)cursor + (nint)byteCount);
                } while (remaining > 0u);
            }
        } else {
            if (remaining > 0u) {
                do {
                    uint chunk = remaining >= 7752648u ? 7752648u : remaining;
                    uint byteCount = chunk * 277u;
                    if (CArchive_Read(ar, (void*)cursor, byteCount) != byteCount) {
                        AfxThrowArchiveException(3, 0);
                        break;
                    }
                    remaining = remaining - chunk;
                    cursor = (tagUTIL_PARTFILEINFO*)((nint)cursor + (nint)byteCount);
                } while (remaining > 0u);
            }
        }
}
    internal static unsafe uint buw(CFrameWnd* p) {
        return (uint)(*(int*)((nint)p + 200));
}
    /// <summary>
    /// Allocates 288 bytes and runs the constructor; if the constructor throws, constructed stays
    /// false and the finally block frees the block while the exception goes on. A null allocation
    /// returns null without constructing anything.
    /// </summary>
    internal static unsafe CObject* CMainFrame_new() {
        CMainFrame* frame = (CMainFrame*)@new(288u);
        bool constructed = false;
        CMainFrame* result;
        try {
            if (frame != null) {
                result = CMainFrame_ctor(frame);
            } else {
                result = null;
            }
            constructed = true;
        } finally {
            if (!constructed) {
                ___CxxCallUnwindDelDtor((delegate*<void*, void>)(&operator__delete), (void*)frame);
            }
        }
        return (CObject*)result;
}
    internal static unsafe CRuntimeClass* CMainFrame_GetThisClass() {
        return cpm();
}
    internal static unsafe int CMainFrame_WindowProc(CMainFrame* p, uint message, uint wParam, int lParam) {
        // The app pointer is the one Main stored in the module state at offset 4, so this relies
        // on Main having run first.
        CBkupUtilApp* app = (CBkupUtilApp*)(*(int*)((nint)AfxGetModuleState() + 4));
        // These six message numbers are passed to the wizard as event 128, with the message number
        // as wParam. This happens before normal processing, which still sees every message.
        if (message == 3u || message == 5u || message == 78u || message == 273u || message == 287u || message == 288u) {
            CBkupUtilApp_OnWizardMessage(app, 128u, message, 0);
        }
        return CWnd_WindowProc((CWnd*)p, message, wParam, lParam);
}
    internal static unsafe AFX_MSGMAP* CMainFrame_GetMessageMap(CMainFrame* p) {
        return CMainFrame_GetThisMessageMap();
}
    /// <summary>
    /// Every timer tick becomes wizard event 256, whatever its ID, before default handling runs.
    /// </summary>
    internal static unsafe void CMainFrame_OnTimer(CMainFrame* p, uint nIDEvent) {
        CBkupUtilApp_OnWizardMessage((CBkupUtilApp*)(*(int*)((nint)AfxGetModuleState() + 4)), 256u, 0u, 0);
        CWnd_Default((CWnd*)p);
}
    internal static unsafe int CMainFrame_OnQueryNewPalette(CMainFrame* p) {
        // Passes message 783 to all descendant windows before the frame's own palette handling.
        CWnd_SendMessageToDescendants(*(int*)((nint)p + 32), 783u, 0u, 0, 1, 0);
        return CFrameWnd_OnQueryNewPalette((CFrameWnd*)p);
}
}
}
