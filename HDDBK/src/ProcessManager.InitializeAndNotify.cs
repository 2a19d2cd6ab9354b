using System;
using System.Diagnostics;
using System.Runtime.InteropServices;
using DRADEVIO.bt.psda.Plugin.HDDBK;

public partial class ProcessManager
{
	/// <summary>
	/// Connects the viewer of the action to the plug-in: the client for the viewer's commands, the
	/// host process (the device manager) found through the plug-in and watched so that the viewer
	/// ends with it, and the server for the plug-in's notifications, which go to hMainWnd.
	/// </summary>
	[return: MarshalAs(UnmanagedType.U1)]
	public unsafe bool Initialize(V4Action v4Action, IntPtr hMainWnd)
	{
		this.m_V4CommandHelper = new V4CommandHelper();
		this.m_PipeClient = new PipeClient(V4CommandHelper.GetPipeName(v4Action, false));
		int nProcessID = 0;
		if (!this.GetDeviceManagerProcessID(&nProcessID))
		{
			return false;
		}
		this.m_DeviceManagerProcess = Process.GetProcessById(nProcessID);
		this.m_DeviceManagerProcess.EnableRaisingEvents = true;
		this.m_DeviceManagerProcess.Exited += this.OnDeviceManagerExited;
		this.m_hMainWnd = hMainWnd;
		this.m_PipeServer = new PipeServer(V4CommandHelper.GetPipeName(v4Action, true));
		this.m_PipeServer.OnRecv += this.OnRecv;
		this.m_PipeServer.StartRecvThread();
		this.m_bInitialize = true;
		return true;
	}

	/// <summary>
	/// Handles a notification of the plug-in; non-zero when the viewer is to close. A close request
	/// closes the main frame; a quit confirmation asks the document, as the frame's close does.
	/// </summary>
	protected unsafe int NotifyMessage(XMLCommandParser xmlCommandParser)
	{
		switch ((NotificationID)(int)xmlCommandParser.Arguments["NotificationID"])
		{
			case NotificationID.ForceExit:
				ProcessManager.PostMessageW(this.m_hMainWnd, Module1.WM_APP_CLOSE, IntPtr.Zero, IntPtr.Zero);
				return 1;
			case NotificationID.ConfirmQuit:
				CBkupUtilApp* app = (CBkupUtilApp*)Module1.AfxGetApp();
				return Module1.CBkupUtilApp_OnWizardMessage(app, 1024U, (uint)Module1.CBkupUtilApp_GetWizardEvent(app), 0) != 0 ? 1 : 0;
			default:
				return 0;
		}
	}
}
