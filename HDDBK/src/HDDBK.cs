using System;
using System.Runtime.InteropServices;

namespace DRADEVIO.bt.psda.Plugin.HDDBK
{
    /// <summary>
    /// The viewer's start, as its InitInstance would make it, and its main frame's message loop.
    /// </summary>
    static internal unsafe partial class Module1
    {
        /// <summary>
        /// CBkupUtilApp's size: up to and with its ProcessManager handle at 2102764.
        /// </summary>
        private const uint CBKUPUTILAPP_SIZE = 2102772u;

        /// <summary>
        /// Asks the main frame to close.
        /// </summary>
        internal const uint WM_APP_CLOSE = 4025u;

        /// <summary>
        /// Says that the host process (the device manager) has exited.
        /// </summary>
        internal const uint WM_APP_DEVICEMANAGER_EXITED = 4026u;

        private const int ERROR_ALREADY_EXISTS = 183;

        [StructLayout(LayoutKind.Sequential)]
        private struct MSG
        {
            public IntPtr hwnd;
            public uint message;
            public IntPtr wParam;
            public IntPtr lParam;
            public uint time;
            public int x;
            public int y;
        }

        [DllImport("user32.dll")]
        private static extern int GetMessageW(out MSG msg, IntPtr hwnd, uint wMsgFilterMin, uint wMsgFilterMax);

        /// <summary>
        /// The app's document, which CBkupUtilApp_OnWizardMessage hands the wizard events on to.
        /// </summary>
        static internal CBkupUtilDoc* m_pDocument;

        /// <summary>
        /// HDDBK.exe Backup|Restore: runs the viewer for the action until its main frame closes.
        /// </summary>
        static internal int Main(string[] args)
        {
            if (args.Length != 1)
            {
                Console.Error.WriteLine("usage: HDDBK.exe Backup|Restore");
                return 1;
            }
            V4Action v4Action = V4CommandHelper.StringToV4Action(args[0]);
            if (ProcessManager.CreateMutexW(v4Action) == null || Marshal.GetLastWin32Error() == ERROR_ALREADY_EXISTS)
            {
                Console.Error.WriteLine("HDDBK: a viewer for {0} is running already.", v4Action);
                return 1;
            }

            CBkupUtilApp* app = (CBkupUtilApp*)@new(CBKUPUTILAPP_SIZE);
            *(CBkupUtilApp**)((byte*)AfxGetModuleState() + 4) = app;
            ProcessManager processManager = new ProcessManager();
            gcroot_op_assign(gcroot_ctor((gcroot*)((byte*)app + 2102764)), processManager);
            CMainFrame* frame = (CMainFrame*)CMainFrame_new();
            *(IntPtr*)((byte*)frame + 32) = (IntPtr)1;
            afxMainWnd = (CWnd*)frame;
            m_pDocument = (CBkupUtilDoc*)CBkupUtilDoc_new();
            if (CBkupUtilDoc_OnWizardMessage(m_pDocument, 1u, 0u, 0) == 0)
            {
                return 1;
            }

            if (!processManager.Initialize(v4Action, *(IntPtr*)((byte*)frame + 32)))
            {
                Console.Error.WriteLine("HDDBK: the plug-in does not answer for {0}.", v4Action);
                return 1;
            }
            MSG msg;
            while (GetMessageW(out msg, IntPtr.Zero, 0u, 0u) != 0)
            {
                if (msg.message == WM_APP_CLOSE)
                {
                    CMainFrame_OnClose(frame);
                }
                else if (msg.message == WM_APP_DEVICEMANAGER_EXITED)
                {
                    CMainFrame_OnDeviceManagerExited(frame, (uint)msg.wParam, (int)msg.lParam);
                }
            }
            processManager.Dispose();
            return 0;
        }

        /// <summary>
        /// The app hands a wizard event on: it records it, then its document handles it.
        /// </summary>
        static internal int CBkupUtilApp_OnWizardMessage(CBkupUtilApp* p, uint dwEventID, uint wParam, int lParam)
        {
            CBkupUtilApp_SetWizardEvent(p, dwEventID, wParam, lParam);
            return CBkupUtilDoc_OnWizardMessage(m_pDocument, dwEventID, wParam, lParam);
        }
    }
}
