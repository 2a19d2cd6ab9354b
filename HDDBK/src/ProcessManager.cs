/*
 * Bridges this host to a separate device manager process and to the host's main window. Outgoing
 * requests follow one pattern: build an XMLCommandParser, let m_V4CommandHelper initialize it
 * (optionally for a V4Action), set the command name, execute it over m_PipeClient, then read typed
 * values back from Arguments. Incoming notifications arrive on m_PipeServer through OnRecv, which
 * answers each one on that pipe. Exit notifications and failed notifications can close the main
 * window, but only while no Backup or Restore is in progress. m_bInitialize must be true before
 * CallOnExit is used, and disposing clears it again.
 */
using System;
using System.Collections.Generic;
using System.Diagnostics;
using System.Runtime.InteropServices;
using System.Text;
using DRADEVIO.bt.psda.Plugin.HDDBK;

public partial class ProcessManager : IDisposable
{
	[DllImport("user32.dll", CharSet = CharSet.Unicode, SetLastError = true)]
	protected static extern bool PostMessageW(IntPtr hwnd, uint umsg, IntPtr wparam, IntPtr lparam);

	[DllImport("user32.dll", CharSet = CharSet.Unicode, SetLastError = true)]
	protected static extern IntPtr SendMessageW(IntPtr hwnd, uint umsg, IntPtr wparam, IntPtr lparam);

	[DllImport("kernel32.dll", CharSet = CharSet.Unicode, SetLastError = true)]
	protected static extern IntPtr CreateMutexW(IntPtr pSecurityDesc, int bInitialOwner, string pszMutexName);

	[DllImport("kernel32.dll", SetLastError = true)]
	protected static extern IntPtr GlobalLock(IntPtr hMem);

	[DllImport("kernel32.dll", SetLastError = true)]
	protected static extern bool GlobalUnlock(IntPtr hMem);

	[DllImport("kernel32.dll", SetLastError = true)]
	protected static extern IntPtr GlobalFree(IntPtr hMem);

	[DllImport("kernel32.dll", SetLastError = true)]
	protected static extern int GetLastError();

	public ProcessManager()
	{
		this.m_bInitialize = false;
		this.m_hMainWnd = IntPtr.Zero;
	}

	private void ReleaseResources()
	{
		// Stopping the receive thread ends delivery to OnRecv; clearing the flag afterwards makes
		// a later CallOnExit throw.
		this.m_PipeServer.StopRecvThread();
		this.m_bInitialize = false;
	}

	[return: MarshalAs(UnmanagedType.U1)]
	public unsafe bool GetDeviceManagerProcessID(int* nProcessID)
	{
		XMLCommandParser xmlCommandParser = new XMLCommandParser();
		this.m_V4CommandHelper.InitXmlCommandParser(xmlCommandParser);
		xmlCommandParser.CommandName = "GetProcessID";
		if (!this.m_V4CommandHelper.ExecuteCommand(this.m_PipeClient, xmlCommandParser))
		{
			return false;
		}
		*nProcessID = (int)xmlCommandParser.Arguments["ProcessID"];
		return true;
	}

	[return: MarshalAs(UnmanagedType.U1)]
	public unsafe bool GetDeviceCount(V4Action v4Action, int* nDeviceCount)
	{
		XMLCommandParser xmlCommandParser = new XMLCommandParser();
		this.m_V4CommandHelper.InitXmlCommandParser(xmlCommandParser, v4Action);
		xmlCommandParser.CommandName = "GetDeviceCount";
		// The Result flag is checked only after the command succeeds, because short-circuit
		// evaluation skips it otherwise. On any failure *nDeviceCount is left unchanged.
		if (!this.m_V4CommandHelper.ExecuteCommand(this.m_PipeClient, xmlCommandParser) || !(bool)xmlCommandParser.Arguments["Result"])
		{
			return false;
		}
		*nDeviceCount = (int)xmlCommandParser.Arguments["DeviceCount"];
		return true;
	}

	[return: MarshalAs(UnmanagedType.U1)]
	public unsafe bool CallOnDeviceInfoChanged(V4Action v4Action, sbyte* pszKey, sbyte* pszAdminPass, int bAdminPassSaved)
	{
		// Null pointers are rejected before any command is built, so nothing is sent over the
		// pipe.
		if (pszKey == null)
		{
			return false;
		}
		if (pszAdminPass == null)
		{
			return false;
		}
		XMLCommandParser xmlCommandParser = new XMLCommandParser();
		this.m_V4CommandHelper.InitXmlCommandParser(xmlCommandParser, v4Action);
		xmlCommandParser.CommandName = "OnDeviceInfoChanged";
		xmlCommandParser.Arguments.Add("Key", Marshal.PtrToStringAnsi((IntPtr)pszKey));
		xmlCommandParser.Arguments.Add("AdministratorPassword", Marshal.PtrToStringAnsi((IntPtr)pszAdminPass));
		// The native int flag becomes a bool, so any nonzero value counts as saved.
		xmlCommandParser.Arguments.Add("IsAdminPasswordSaved", bAdminPassSaved != 0);
		return this.m_V4CommandHelper.ExecuteCommand(this.m_PipeClient, xmlCommandParser) && (bool)xmlCommandParser.Arguments["Result"];
	}

	[return: MarshalAs(UnmanagedType.U1)]
	public bool CallOnExit(V4Action v4Action)
	{
		if (!this.m_bInitialize)
		{
			throw new InvalidOperationException();
		}
		int result = 0;
		// Returns false without touching the window if the notification cannot be delivered.
		if (!this.m_V4CommandHelper.SendNotifyCommand(this.m_PipeClient, v4Action, NotificationID.ApplicationExit, ref result))
		{
			return false;
		}
		// The close message is posted whenever the notification was delivered and no backup or
		// restore is running, even when the returned code is nonzero.
		if (!this.IsActionExecuted())
		{
			ProcessManager.PostMessageW(this.m_hMainWnd, Module1.WM_APP_CLOSE, IntPtr.Zero, IntPtr.Zero);
		}
		return result == 0;
	}

	public static unsafe void* CreateMutexW(V4Action v4Action)
	{
		// The name is copied into unmanaged memory and read back into a managed string for the
		// native call. That memory is freed right after, whatever the call's outcome.
		IntPtr hMutexName = Marshal.StringToHGlobalUni(V4CommandHelper.GetMutexName(v4Action));
		// bInitialOwner is 0, so the calling thread does not acquire the mutex on creation.
		IntPtr hMutex = ProcessManager.CreateMutexW(IntPtr.Zero, 0, Marshal.PtrToStringUni(ProcessManager.GlobalLock(hMutexName)));
		ProcessManager.GlobalUnlock(hMutexName);
		ProcessManager.GlobalFree(hMutexName);
		if (hMutex == IntPtr.Zero)
		{
			return null;
		}
		ProcessManager.GetLastError();
		return hMutex.ToPointer();
	}

	/// <summary>
	/// Returns 0 and leaves strHashVal unchanged for a null pointer; otherwise returns 1. Each hash
	/// byte becomes two uppercase hex digits, so bytes 0x0A, 0xFF give "0AFF".
	/// </summary>
	public static unsafe int GetHashVal(char* pszPassword, ref string strHashVal)
	{
		if (pszPassword == null)
		{
			return 0;
		}
		byte[] hashByte = V4CommandHelper.GetHashByte(Marshal.PtrToStringUni((IntPtr)pszPassword));
		StringBuilder stringBuilder = new StringBuilder();
		foreach (byte b in hashByte)
		{
			stringBuilder.Append(b.ToString("X2"));
		}
		IntPtr hHashVal = Marshal.StringToHGlobalUni(stringBuilder.ToString());
		strHashVal = Marshal.PtrToStringUni(ProcessManager.GlobalLock(hHashVal));
		ProcessManager.GlobalUnlock(hHashVal);
		ProcessManager.GlobalFree(hHashVal);
		return 1;
	}

	protected void OnRecv(object sender, RecvEventArgs args)
	{
		// Any malformed or unexpected message throws before a response is sent.
		if (sender == null || args == null)
		{
			throw new ArgumentNullException();
		}
		XMLCommandParser xmlCommandParser = new XMLCommandParser();
		if (!xmlCommandParser.ReadFromXML(args.DataStream))
		{
			throw new ArgumentException();
		}
		if (!this.m_V4CommandHelper.IsRightCommand(xmlCommandParser))
		{
			throw new ArgumentException();
		}
		if (xmlCommandParser.CommandName.CompareTo("OnNotifyMessage") != 0)
		{
			throw new ArgumentException();
		}
		int result = this.NotifyMessage(xmlCommandParser);
		// The reply is sent before the window may be closed, so the sender still receives its
		// result.
		this.m_V4CommandHelper.SendResponse(this.m_PipeServer, xmlCommandParser, result);
		// A nonzero result from NotifyMessage closes the main window unless a backup or restore is
		// running.
		if (result != 0 && !this.IsActionExecuted())
		{
			ProcessManager.PostMessageW(this.m_hMainWnd, Module1.WM_APP_CLOSE, IntPtr.Zero, IntPtr.Zero);
		}
	}

	protected void OnDeviceManagerExited(object sender, EventArgs args)
	{
		if (sender == null || args == null)
		{
			throw new ArgumentNullException();
		}
		// SendMessageW blocks until the main window has handled the message, unlike the
		// PostMessageW calls above.
		ProcessManager.SendMessageW(this.m_hMainWnd, Module1.WM_APP_DEVICEMANAGER_EXITED, IntPtr.Zero, IntPtr.Zero);
	}

	[return: MarshalAs(UnmanagedType.U1)]
	protected bool IsActionExecuted()
	{
		// Only the Backup and Restore states are checked. Any state other than None for either one
		// counts as running.
		List<ActionState> list = new List<ActionState>
		{
			V4CommandHelper.GetActionState(V4Action.Backup),
			V4CommandHelper.GetActionState(V4Action.Restore)
		};
		foreach (ActionState actionState in list)
		{
			if (actionState != ActionState.None)
			{
				return true;
			}
		}
		return false;
	}

	protected virtual void Dispose([MarshalAs(UnmanagedType.U1)] bool disposing)
	{
		// Resources are released only on the explicit Dispose path.
		if (disposing)
		{
			this.ReleaseResources();
		}
	}

	public void Dispose()
	{
		this.Dispose(true);
		GC.SuppressFinalize(this);
	}

	protected PipeServer m_PipeServer;

	protected PipeClient m_PipeClient;

	protected Process m_DeviceManagerProcess;

	protected V4CommandHelper m_V4CommandHelper;

	/// <summary>
	/// Gates CallOnExit; it is false after construction and after ReleaseResources.
	/// </summary>
	protected bool m_bInitialize;

	/// <summary>
	/// Starts as IntPtr.Zero in the constructor and is the target of every window message posted or
	/// sent here.
	/// </summary>
	protected IntPtr m_hMainWnd;
}
