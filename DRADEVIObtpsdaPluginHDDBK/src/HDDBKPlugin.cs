/*
 * Starts a viewer process for an action and carries commands both ways over named pipes.
 * ExecuteHDDBK opens the action's plug-in pipe server, then starts the viewer with the action id
 * as its argument. Viewer commands arrive on the server's receive thread in OnRecv. GetProcessID
 * is answered there, and every other valid command is raised through OnCommandRecv. Notifications
 * go the other way through a fresh PipeClient on the viewer's pipe. ExitAction stops the server
 * once the host sees that the viewer has ended. LastErrorMessage and LastErrorLevel report the
 * outcome of the last ExecuteHDDBK.
 */
using System.Collections.Generic;
using System.ComponentModel;
using System.Diagnostics;
using System.IO;
using DRADEVIO.bt.psda.Core.DataContainer.BeanDefine;

namespace DRADEVIO.bt.psda.Plugin.HDDBK
{
    /// <summary>
    /// Runs the viewer (HDDBK.exe, beside this assembly) for an action and talks to it: the
    /// action's pipe server takes the viewer's commands, and notifications go to the viewer's.
    /// </summary>
    public class HDDBKPlugin
    {
        private const string VIEWER_EXE = "HDDBK.exe";
        private const string ERROR_LEVEL = "Error";

        /// <summary>
        /// 登録済み機器一覧 (the host's device beans)
        /// </summary>
        private readonly List<Bean> m_DeviceList;
        /// <summary>
        /// This one helper builds every answer and is passed to OnCommandRecv handlers, so they
        /// answer through the same instance.
        /// </summary>
        private readonly V4CommandHelper m_V4CommandHelper = new V4CommandHelper();
        private readonly Dictionary<string, PipeServer> m_PipeServers = new Dictionary<string, PipeServer>();
        /// <summary>
        /// Keyed by the action id exactly as passed. "Backup" and "backup" are separate entries
        /// even though both parse to the same V4Action.
        /// </summary>
        private readonly Dictionary<string, Process> m_Processes = new Dictionary<string, Process>();
        private string m_LastErrorMessage = "";
        private string m_LastErrorLevel = "";

        /// <summary>
        /// Raised for every command of the viewer but GetProcessID, which the plug-in answers.
        /// </summary>
        public event OnCommandRecvEventHandler OnCommandRecv;

        public HDDBKPlugin(List<Bean> deviceList)
        {
            m_DeviceList = deviceList;
        }

        public string LastErrorMessage
        {
            get { return m_LastErrorMessage; }
        }

        public string LastErrorLevel
        {
            get { return m_LastErrorLevel; }
        }

        public bool ExecuteHDDBK(string actionId)
        {
            // A live viewer for the action refuses a second start before any pipe is created.
            if (IsAlive(actionId))
            {
                SetLastError(Message.ExecuteErr_HDDBK_Executing);
                return false;
            }
            // Enum.Parse ignores case and throws ArgumentException for an id that names no action.
            V4Action v4Action = V4CommandHelper.StringToV4Action(actionId);
            // The server listens before the viewer exists, so the pipe is already open when the
            // viewer starts.
            PipeServer pipeServer = new PipeServer(V4CommandHelper.GetPipeName(v4Action, false));
            pipeServer.OnRecv += OnRecv;
            pipeServer.StartRecvThread();
            string viewer = Path.Combine(Path.GetDirectoryName(typeof(HDDBKPlugin).Assembly.Location), VIEWER_EXE);
            try
            {
                // This overwrites the entry of an earlier viewer for the same id, which IsAlive
                // has just shown to be exited.
                m_Processes[actionId] = Process.Start(new ProcessStartInfo(viewer, actionId) { UseShellExecute = false });
            }
            catch (Win32Exception ex)
            {
                Trace.WriteLine(ex);
                // A viewer that failed to start must not leave its pipe server running.
                pipeServer.StopRecvThread();
                SetLastError(Message.ExecuteErr_CreateProcess);
                return false;
            }
            // The server is recorded only after a successful start, so ExitAction finds nothing
            // after a failed one.
            m_PipeServers[actionId] = pipeServer;
            SetLastError("");
            return true;
        }

        /// <summary>
        /// The registered device with this Key, or null.
        /// </summary>
        public Bean GetDeviceInfo(string key)
        {
            return m_DeviceList.Find(device => device.GetValueAsString("Key") == key);
        }

        public bool IsAlive(string actionId)
        {
            Process process;
            // False for an id that was never started; true until that viewer's process exits.
            return m_Processes.TryGetValue(actionId, out process) && !process.HasExited;
        }

        public void NotifyChangeAppContext(string actionId)
        {
            int result = 0;
            SendNotify(actionId, NotificationID.ChangeAppContext, ref result);
        }

        public void NotifyActivateWindow(string actionId)
        {
            int result = 0;
            SendNotify(actionId, NotificationID.ActivateWindow, ref result);
        }

        /// <summary>
        /// True when the viewer answers that it may quit.
        /// </summary>
        public bool ConfirmQuit(string actionId)
        {
            int result = 0;
            // False also when no answer came, because SendNotify then returns false and result is
            // not read.
            return SendNotify(actionId, NotificationID.ConfirmQuit, ref result) && result != 0;
        }

        public void ForceExit(string actionId)
        {
            int result = 0;
            SendNotify(actionId, NotificationID.ForceExit, ref result);
        }

        /// <summary>
        /// Ends the action's pipe server once its viewer has exited.
        /// </summary>
        public void ExitAction(string actionId)
        {
            PipeServer pipeServer;
            if (m_PipeServers.TryGetValue(actionId, out pipeServer))
            {
                m_PipeServers.Remove(actionId);
                pipeServer.StopRecvThread();
            }
        }

        private bool SendNotify(string actionId, NotificationID notificationID, ref int result)
        {
            V4Action v4Action = V4CommandHelper.StringToV4Action(actionId);
            // A new client each time, pointed at the viewer's pipe (bViewer true) rather than the
            // plug-in's own.
            PipeClient pipeClient = new PipeClient(V4CommandHelper.GetPipeName(v4Action, true));
            return m_V4CommandHelper.SendNotifyCommand(pipeClient, v4Action, notificationID, ref result);
        }

        /// <summary>
        /// Runs on the pipe server's receive thread. Whatever is sent with SendData before this
        /// returns is the connection's answer.
        /// </summary>
        private void OnRecv(object sender, RecvEventArgs args)
        {
            XMLCommandParser xmlCommandParser = new XMLCommandParser();
            // A command that is not XML, or whose Version is not 4, is dropped unanswered, and the
            // client reads null.
            if (!xmlCommandParser.ReadFromXML(args.DataStream) || !m_V4CommandHelper.IsRightCommand(xmlCommandParser))
            {
                return;
            }
            if (xmlCommandParser.CommandName == "GetProcessID")
            {
                // Answered with the id of the process hosting the plug-in, not the viewer's.
                xmlCommandParser.Arguments.Add("ProcessID", Process.GetCurrentProcess().Id);
                m_V4CommandHelper.SendResponse((PipeServer)sender, xmlCommandParser, true);
                return;
            }
            // A local copy keeps a handler removed on another thread from leaving a null to call.
            OnCommandRecvEventHandler handler = OnCommandRecv;
            if (handler != null)
            {
                handler(this, new CommandRecvEventArgs(m_V4CommandHelper, xmlCommandParser, (PipeServer)sender));
            }
        }

        private void SetLastError(string message)
        {
            m_LastErrorMessage = message;
            // An empty message clears the level too, which is how a successful start resets both.
            m_LastErrorLevel = message.Length == 0 ? "" : ERROR_LEVEL;
        }
    }
}
