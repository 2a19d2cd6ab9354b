// Stands in for Windows, MFC, ATL, the C runtime, the MTcp_* device library and the
// viewer's native screens, dialogs and wizards whose code is not in these files.
// The stand-ins return a success value and do nothing else, except: GetTickCount,
// memcpy_s, memmove_s, new/delete (zeroed memory below 2 GB), iswascii, ExitProcess,
// the AfxThrow* functions, ___CxxCallUnwindDelDtor, the CArchive count and byte reads
// and writes, AfxGetModuleState/AfxGetMainWnd, the view manager's current view, and
// CFrameWnd_OnClose, whose WM_QUIT ends the start's message loop.
using System;
using System.Collections.Generic;
using System.IO;
using System.Runtime.InteropServices;

namespace DRADEVIO.bt.psda.Plugin.HDDBK
{
    static internal unsafe partial class Module1
    {
        // Globals the code reads
        static internal int aez;

        static internal CConnectProgressDlg* m_pConnectProgressDlg;

        static internal CProcessCore* m_pProcessCore;

        // AfxGetModuleState's block: +4 holds the app pointer (the start writes it)
        static internal void* afxModuleState;

        // AfxGetMainWnd's window (the start sets it)
        static internal CWnd* afxMainWnd;

        // The Stream of each archive made by CArchive_new
        static internal Dictionary<IntPtr, Stream> archiveStreams = new Dictionary<IntPtr, Stream>();

        // Memory

        [DllImport("libc")]
        static extern IntPtr mmap(IntPtr addr, UIntPtr length, int prot, int flags, int fd, IntPtr offset);

        [DllImport("libc")]
        static extern int munmap(IntPtr addr, UIntPtr length);

        static internal unsafe void* @new(uint nSize)
        {
            // PROT_READ | PROT_WRITE; MAP_PRIVATE | MAP_ANONYMOUS | MAP_32BIT
            ulong length = nSize + 16ul;
            IntPtr block = mmap(IntPtr.Zero, (UIntPtr)length, 0x01 | 0x02, 0x02 | 0x20 | 0x40, -1, IntPtr.Zero);
            if (block == (IntPtr)(-1))
            {
                AfxThrowMemoryException();
            }
            *(ulong*)block = length;
            return (byte*)block + 16;
        }

        static internal unsafe void @delete(void* p)
        {
            if (p == null)
            {
                return;
            }
            byte* block = (byte*)p - 16;
            munmap((IntPtr)block, (UIntPtr)(*(ulong*)block));
        }

        static internal unsafe void ___CxxCallUnwindDelDtor(delegate*<void*, void> fn, void* p)
        {
            fn(p);
        }

        /// <summary>
        /// fn is never registered, so it never runs, unlike the C runtime's _atexit_m, which queues
        /// it to run on exit.
        /// </summary>
        static internal int _atexit_m(delegate*<void> fn)
        {
            return 0;
        }

        // C runtime

        static internal unsafe int memcpy_s(void* dest, uint destSize, void* src, uint count)
        {
            return memmove_s(dest, destSize, src, count);
        }

        /// <summary>
        /// Failures come back only as codes; the C runtime would call its invalid parameter handler
        /// first.
        /// </summary>
        static internal unsafe int memmove_s(void* dest, uint destSize, void* src, uint count)
        {
            // EINVAL, ERANGE
            if (dest == null || src == null)
            {
                return 22;
            }
            if (count > destSize)
            {
                return 34;
            }
            // Through a copy, so that overlapping ranges move as memmove moves them
            byte[] temp = new byte[count];
            Marshal.Copy((IntPtr)src, temp, 0, (int)count);
            Marshal.Copy(temp, 0, (IntPtr)dest, (int)count);
            return 0;
        }

        static internal int iswascii(ushort c)
        {
            return c < 0x80 ? 1 : 0;
        }

        // Windows

        static internal uint GetTickCount()
        {
            return (uint)Environment.TickCount;
        }

        static internal void ExitProcess(uint uExitCode)
        {
            Environment.Exit((int)uExitCode);
        }

        static internal int FreeLibrary(uint hModule)
        {
            return 1;
        }

        static internal int IsUserAnAdmin()
        {
            return 1;
        }

        static internal unsafe int EnableWindow(HWND__* hWnd, int bEnable)
        {
            return 1;
        }

        static internal unsafe HWND__* GetParent(int hWnd)
        {
            return null;
        }

        static internal int KillTimer(int hWnd, uint uIDEvent)
        {
            return 1;
        }

        static internal int UpdateWindow(int hWnd)
        {
            return 1;
        }

        /// <summary>
        /// Windows gives null only when the cursor can't be loaded; this stub and both LoadIconW
        /// stubs give it on every call.
        /// </summary>
        static internal unsafe HICON__* LoadCursorW(int hInstance, int lpCursorName)
        {
            return null;
        }

        static internal unsafe HICON__* SetCursor(HICON__* hCursor)
        {
            return null;
        }

        static internal unsafe HICON__* LoadIconW(int hInstance, int lpIconName)
        {
            return null;
        }

        static internal unsafe HICON__* LoadIconW(HINSTANCE__* hInstance, char* lpIconName)
        {
            return null;
        }

        static internal int SendMessageW(int hWnd, uint Msg, uint wParam, int lParam)
        {
            return 1;
        }

        static internal unsafe int SendMessageW(HWND__* hWnd, uint Msg, uint wParam, int lParam)
        {
            return 1;
        }

        static internal int PostMessageW(int hWnd, uint Msg, uint wParam, int lParam)
        {
            return 1;
        }

        static internal unsafe int PostMessageW(HWND__* hWnd, uint Msg, uint wParam, int lParam)
        {
            return 1;
        }

        static internal unsafe HINSTANCE__* ShellExecuteW(int hwnd, int lpOperation, char* lpFile, int lpParameters, int lpDirectory, int nShowCmd)
        {
            // success is a value greater than 32
            return (HINSTANCE__*)33;
        }

        // MFC

        static internal unsafe void* AfxGetModuleState()
        {
            // The first call makes a zeroed 16-byte block, which holds none of the other fields of
            // MFC's AFX_MODULE_STATE.
            if (afxModuleState == null)
            {
                afxModuleState = @new(16u);
            }
            return afxModuleState;
        }

        static internal unsafe CWnd* AfxGetMainWnd()
        {
            return afxMainWnd;
        }

        [DllImport("user32.dll")]
        static extern void PostQuitMessage(int nExitCode);

        // CFrameWnd::OnClose: the main frame's window goes, which ends the message loop
        static internal unsafe void CFrameWnd_OnClose(CFrameWnd* p)
        {
            PostQuitMessage(0);
        }

        static internal unsafe int AfxMessageBox(char* lpszText, uint nType, uint nIDHelp)
        {
            return 1;
        }

        static internal int AfxMessageBox(uint nIDPrompt, uint nType, uint nIDHelp)
        {
            return 1;
        }

        static internal void AfxThrowMemoryException()
        {
            throw new OutOfMemoryException();
        }

        static internal void AfxThrowInvalidArgException()
        {
            throw new ArgumentException();
        }

        static internal void AfxThrowArchiveException(int cause, int lpszArchiveName)
        {
            // cause and lpszArchiveName are dropped; MFC's CArchiveException keeps the cause in
            // m_cause.
            throw new IOException();
        }

        static internal void AfxThrowOleException(int sc)
        {
            // ThrowExceptionForHR returns without throwing when sc is zero or positive, so those
            // values reach the COMException below; MFC throws a COleException carrying sc.
            Marshal.ThrowExceptionForHR(sc);
            throw new COMException(null, sc);
        }

        static internal unsafe void DDX_Control(CDataExchange* pDX, int nIDC, CWnd* rControl)
        {
        }

        static internal unsafe void DDX_Text(CDataExchange* pDX, int nIDC, ATL.CStringW* value)
        {
        }

        static internal unsafe void DDX_Check(CDataExchange* pDX, int nIDC, int* value)
        {
        }

        static internal unsafe void DDV_MaxChars(CDataExchange* pDX, ATL.CStringW* value, int nChars)
        {
        }

        // CArchive over a Stream

        static internal unsafe CArchive* CArchive_new(Stream stream, int bLoading)
        {
            CArchive* ar = (CArchive*)@new(28u);
            *(int*)((nint)ar + 24) = bLoading != 0 ? 1 : 0;
            archiveStreams[(IntPtr)ar] = stream;
            return ar;
        }

        static internal unsafe void CArchive_delete(CArchive* ar)
        {
            archiveStreams.Remove((IntPtr)ar);
            @delete(ar);
        }

        // WriteCount
        static internal unsafe void CArchive_WriteCount(CArchive* ar, uint dwCount)
        {
            ushort wCount = dwCount < 65535u ? (ushort)dwCount : (ushort)65535;
            CArchive_Write(ar, &wCount, 2u);
            if (wCount == 65535)
            {
                CArchive_Write(ar, &dwCount, 4u);
            }
        }

        // ReadCount
        static internal unsafe uint CArchive_ReadCount(CArchive* ar)
        {
            ushort wCount;
            if (CArchive_Read(ar, &wCount, 2u) != 2u)
            {
                AfxThrowArchiveException(3, 0);
            }
            if (wCount != 65535)
            {
                return wCount;
            }
            uint dwCount;
            if (CArchive_Read(ar, &dwCount, 4u) != 4u)
            {
                AfxThrowArchiveException(3, 0);
            }
            return dwCount;
        }

        // Write
        static internal unsafe void CArchive_Write(CArchive* ar, void* lpBuf, uint nMax)
        {
            byte[] buffer = new byte[nMax];
            Marshal.Copy((IntPtr)lpBuf, buffer, 0, (int)nMax);
            archiveStreams[(IntPtr)ar].Write(buffer, 0, (int)nMax);
        }

        // Read
        static internal unsafe uint CArchive_Read(CArchive* ar, void* lpBuf, uint nMax)
        {
            // Reads straight from the stream, without CArchive's own buffer, and loops because
            // Stream.Read may return fewer bytes than asked.
            Stream stream = archiveStreams[(IntPtr)ar];
            byte[] buffer = new byte[nMax];
            int nRead = 0;
            while (nRead < (int)nMax)
            {
                int n = stream.Read(buffer, nRead, (int)nMax - nRead);
                if (n == 0)
                {
                    break;
                }
                nRead += n;
            }
            Marshal.Copy(buffer, 0, (IntPtr)lpBuf, nRead);
            return (uint)nRead;
        }

        // The view manager's current view (an int at +0)

        static internal unsafe void CViewManager_Initialize(CViewManager* p, CWnd* pView, UTIL_VIEWID viewId)
        {
            *(int*)p = (int)viewId;
        }

        static internal unsafe void CViewManager_ChangeView(CViewManager* p, UTIL_VIEWID viewId, int lParam)
        {
            *(int*)p = (int)viewId;
        }

        static internal unsafe UTIL_VIEWID CViewManager_GetCurrentViewID(CViewManager* p)
        {
            return (UTIL_VIEWID)(*(int*)p);
        }

        static internal unsafe UTIL_VIEWID CViewManager_GetCurrentViewID(int p)
        {
            return CViewManager_GetCurrentViewID((CViewManager*)p);
        }

        // The MTcp_* device library

        static internal int MTcp_Initialize(int nTransMode)
        {
            return 1;
        }

        static internal int MTcp_Uninitialize()
        {
            return 1;
        }

        static internal int MTcp_IsEnabledHandle(int hHandle)
        {
            return 1;
        }

        static internal int MTcp_KeepConnection(int hHandle)
        {
            return 1;
        }

        static internal int MTcp_GetLastError(int hHandle)
        {
            return 0;
        }
    }
}
