/*
 * Runs one HDDBK action for the host. Execute takes an edit lock on every target device,
 * subscribes to the plugin's command event and starts the action through the plugin, undoing all
 * of that if the start fails. While the action runs, OnCommandRecv answers commands for this
 * action ID, returning device and context data and passing access and device-change notices on to
 * the host events. The exit notice fires OnExit, releases the locks, replies and unsubscribes.
 * Target keys come from TargetDeviceList or OnDevInfoChanged, and Init must supply the context and
 * access beans first.
 */
using System;
using System.Collections.Specialized;
using System.Text;
using System.Windows.Forms;
using DRADEVIO.bt.psda.Core.DataContainer.BeanDefine;
using DRADEVIO.bt.psda.Core.PluginAppInterface.pluginInterface;
using DRADEVIO.bt.psda.Core.PluginAppInterface.pluginEvent;
using System.Diagnostics;

namespace DRADEVIO.bt.psda.Plugin.HDDBK
{
    /// <summary>
    /// このクラスに定義されたプロパティおよびメソッドは
    /// HDDBK ActionPluginの働きを制御します。
    /// </summary>
    public class HDDBKAction : IAction, IDisposable
	{
		#region 変数宣言
		/// <summary>
		/// pluginへのインスタンス
		/// </summary>
		protected HDDBKPlugin m_Plugin;

		/// <summary>
		/// プラグインID
		/// </summary>
		protected string m_sPluginId;
		/// <summary>
		/// 拡張ID
		/// </summary>
		protected string m_sExtensionId;
		/// <summary>
		/// Action ID
		/// </summary>
		protected string m_sActionId;

		/// <summary>
		/// target device list
		/// </summary>
		protected StringCollection m_TargetDeviceList;

		/// <summary>
		/// Application実行情報
		/// </summary>
		protected Bean m_AppContext;

		/// <summary>
		/// Action種別毎のdevice access情報
		/// </summary>
		protected Bean m_accessInfoBean;
		#endregion

		#region コンストラクタ
		/// <summary>
        /// <see cref="HDDBKAction"/> の新しいインスタンスを初期化します。
		/// </summary>
		/// <param name="Plugin">関連づけるプラグインオブジェクト</param>
        public HDDBKAction(HDDBKPlugin Plugin)
		{
            // Pluginへのインスタンス
			this.m_Plugin = Plugin;
		}

		#endregion

		#region 各処理実装
		#region コマンドのイベントハンドラ
		/// <summary>
		/// コマンドイベントハンドラ
		/// </summary>
		/// <param name="sender"></param>
		/// <param name="args"></param>
		public void OnCommandRecv(object sender, CommandRecvEventArgs args)
		{
			// The action ID is converted so IsRightCommand can skip commands meant for other
			// actions on the plugin's shared command event; those return without any reply.
			V4Action v4action = V4CommandHelper.StringToV4Action(ActionId);
			HybridDictionary argList = null;

            // 自分のActionに関わるコマンドかどうかをチェックする
            if (!(args.V4CommandHelper.IsRightCommand(args.XMLCommandParser, v4action)))
			{
				return;
			}

			// Each handled case sends its own reply and returns; an unknown command name throws.
			switch (args.XMLCommandParser.CommandName)
			{
				case "OnNotifyMessage":
					int NotifyID = (int)args.XMLCommandParser.Arguments["NotificationID"];
					// Only the application-exit notification is accepted; any other ID throws
					// before OnExit fires or any lock is released.
					if(NotifyID != (int)NotificationID.ApplicationExit)
					{
						throw new System.ApplicationException();
					}

					// OnExit通知
					{
						DeviceAccessEventArgs ExitArgs = new DeviceAccessEventArgs(m_accessInfoBean);
						if (OnExit != null)
						{
							OnExit(this, ExitArgs);
						}
					}

					// Editの排他ロック解除
					if (OnDeviceInfoEditLock != null)
					{
						// IsLockTarget() was not called post PsdaCore, so use m_TargetDeviceList here
						foreach (string Key in m_TargetDeviceList)
	    				{
						    // Passing true releases the lock taken in Execute; a refused release
						    // throws, leaving later keys unreleased and sending no reply.
						    EditLockEventArgs Args = new EditLockEventArgs(Key, this.PluginId, this.ExtensionId, this.ActionId, true);
						    OnDeviceInfoEditLock(this, Args);

						    if (!Args.Result)
						    {
							    throw new System.ApplicationException();
						    }
					    }
                    }

					// The reply goes out only after the exit notice and every release succeed; the
					// handler is then removed and the plugin is told this action has ended.
					args.V4CommandHelper.SendResponse(args.PipeServer, args.XMLCommandParser, 0);

					// A new delegate removes the earlier subscription because delegates with the
					// same target and method compare equal.
					m_Plugin.OnCommandRecv -= new OnCommandRecvEventHandler(this.OnCommandRecv);
					m_Plugin.ExitAction(ActionId);
					return;

				case "GetDeviceCount":
					// Counts all target keys, including any added by OnDevInfoChanged after
					// Execute.
					args.XMLCommandParser.Arguments.Add("DeviceCount", m_TargetDeviceList.Count);
					args.V4CommandHelper.SendResponse(args.PipeServer,args.XMLCommandParser, true);
					return;

				case "GetDeviceInfo":
					int index = (int)args.XMLCommandParser.Arguments["DeviceIndex"];
					
					// DeviceIndex is zero-based: with 3 targets, 0 to 2 are answered, while 3 or
					// -1 get a false reply.
					if (index < 0 || index >= m_TargetDeviceList.Count)
					{
						// invalid parameter
						args.V4CommandHelper.SendResponse(args.PipeServer, args.XMLCommandParser, false);
						return;
					}

					// The plugin resolves the key to its device bean; a key it does not know also
					// gets a false reply.
					Bean Bean = m_Plugin.GetDeviceInfo(m_TargetDeviceList[index]);
					if (Bean == null)
					{
						// no such device
						args.V4CommandHelper.SendResponse(args.PipeServer, args.XMLCommandParser, false);
						return;
					}

					// Result values are added into the request's own argument table, which is then
					// handed to SendResponse.
					argList = args.XMLCommandParser.Arguments;

					argList.Add("Key", Bean.GetValueAsString("Key"));
					argList.Add("RegistrationName", Bean.GetValueAsString("RegistrationName"));
					argList.Add("sysObjectID", Bean.GetValueAsString("sysObjectID"));
					argList.Add("sysName", Bean.GetValueAsString("sysName"));
					argList.Add("ModelName", Bean.GetValueAsString("ModelName"));
					argList.Add("HostAddress", Bean.GetValueAsString("HostAddress"));
					// The MAC address is sent upper-cased.
					argList.Add("MacAddress", Bean.GetValueAsString("MacAddress").ToUpper());
					argList.Add("AdministratorPassword", Bean.GetValueAsString("AdministratorPassword"));
					// The reply key AdminPasswordSaved is filled from the bean field
					// IsAdminPasswordSaved.
					argList.Add("AdminPasswordSaved", Bean.GetValueAsBoolean("IsAdminPasswordSaved"));
					argList.Add("TcpSocketPort", Bean.GetValueAsInteger("TcpSocketPort"));
					argList.Add("TcpSocketSslPort", Bean.GetValueAsInteger("TcpSocketSslPort"));
					argList.Add("RegistrationDateTime", Bean.GetValueAsDateTime("RegistrationDateTime"));
					argList.Add("IsLMUTargetDevice", Bean.GetValueAsBoolean("IsLMUTargetDevice"));

					args.V4CommandHelper.SendResponse(args.PipeServer,args.XMLCommandParser, true);
					return;

				case "GetAppContext":
					argList = args.XMLCommandParser.Arguments;
					// Only the three auto-protect settings are returned, read from whichever
					// context ChangeAppContext last installed.
					argList.Add("AutoprotectEnable", m_AppContext.GetValueAsBoolean("AutoprotectEnable"));
					argList.Add("AutoprotectPassword", m_AppContext.GetValueAsString("AutoprotectPassword"));
					argList.Add("AutoprotectTimeout", m_AppContext.GetValueAsInteger("AutoprotectTimeout"));

					args.V4CommandHelper.SendResponse(args.PipeServer, args.XMLCommandParser, true);
					return;

                case "OnAccessStart":
                    argList = args.XMLCommandParser.Arguments;

                    // One shared access bean is rewritten for each start and end, so handlers see
                    // only the latest access.
                    m_accessInfoBean.SetValue("Key", argList["Key"]);
                    m_accessInfoBean.SetValue("actionid", ActionId);
                    m_accessInfoBean.SetValue("StartDatetime", argList["StartDatetime"]);
                    // End time and status are blanked so a start record carries nothing over from
                    // the previous access's end.
                    m_accessInfoBean.SetValue("EndDatetime", "");
                    m_accessInfoBean.SetValue("Status", "");

                    // OnAccess通知
                    if (OnAccess != null)
                    {
                        DeviceAccessEventArgs ConnectArgs1 = new DeviceAccessEventArgs(m_accessInfoBean);

                        OnAccess(this, ConnectArgs1);
                    }

                    // デバッグメッセージ表示
                    string SDatetime = m_accessInfoBean.GetValueAsString("StartDatetime");

                    StringBuilder builder = new StringBuilder();
                    builder.AppendFormat("OnAccess_Start 実行 [{0}]", SDatetime);
                    // The start time goes to the trace output.
                    System.Diagnostics.Trace.WriteLine(builder.ToString());

                    // Start and end replies carry no result flag, unlike the query cases.
                    args.V4CommandHelper.SendResponse(args.PipeServer, args.XMLCommandParser);
                    return;

                case "OnAccessEnd":
				    argList = args.XMLCommandParser.Arguments;
					
				    // The cast requires the Status argument to hold a boxed int.
				    int nStatus = (int)argList["Status"];
				    string Description1 = GetDescription1(nStatus);
				    string Description2 = GetDescription2(nStatus);

                    m_accessInfoBean.SetValue("Key", argList["Key"]);
                    m_accessInfoBean.SetValue("actionid", ActionId);
                    m_accessInfoBean.SetValue("EndDatetime", argList["EndDatetime"]);
                    m_accessInfoBean.SetValue("Status", nStatus);
                    m_accessInfoBean.SetValue("Description1", Description1);
                    m_accessInfoBean.SetValue("Description2", Description2);

				    // OnAccess通知
                    if (OnAccess != null)
                    {
					    DeviceAccessEventArgs ConnectArgs1 = new DeviceAccessEventArgs(m_accessInfoBean);
					    // IsEnd marks this notice as the end of the access rather than its start.
					    ConnectArgs1.IsEnd = true;
                        OnAccess(this, ConnectArgs1);
                    }

					// デバッグメッセージ表示
                    string EDatetime = m_accessInfoBean.GetValueAsString("EndDatetime");

                    StringBuilder builder1 = new StringBuilder();
                    builder1.AppendFormat("OnAccess_End 実行 [{0}]", EDatetime);
                    System.Diagnostics.Trace.WriteLine(builder1.ToString());
                    
                    args.V4CommandHelper.SendResponse(args.PipeServer, args.XMLCommandParser);
                    return;

				case "OnDeviceInfoChanged":
					// Names of the two fields changed here, passed to handlers so they know which
					// values to take from the bean.
					StringCollection strCol = new StringCollection();
					strCol.Add("AdministratorPassword");
					strCol.Add("IsAdminPasswordSaved");
					argList = args.XMLCommandParser.Arguments;

					Bean deviceInfoBean = m_Plugin.GetDeviceInfo((string)argList["Key"]);
					if (deviceInfoBean == null)
					{
						// no such device
						args.V4CommandHelper.SendResponse(args.PipeServer, args.XMLCommandParser, false);
						return;
					}

					// The password values are written into the returned bean before checking for a
					// handler, so they are set even when the reply is false.
					deviceInfoBean.SetValue("AdministratorPassword", argList["AdministratorPassword"]);
					deviceInfoBean.SetValue("IsAdminPasswordSaved", argList["IsAdminPasswordSaved"]);

					if (OnDeviceInfoChanged == null)
					{
						args.V4CommandHelper.SendResponse(args.PipeServer, args.XMLCommandParser, false);
						return;
					}

                    {
                        DeviceInfoChangedEventArgs Dargs = new DeviceInfoChangedEventArgs(deviceInfoBean, strCol);
                        OnDeviceInfoChanged(this, Dargs);

                        // The reply carries the Result a handler left in the event arguments.
                        args.V4CommandHelper.SendResponse(args.PipeServer, args.XMLCommandParser, Dargs.Result);
                    }
					return;

				default:
					throw new System.ApplicationException();
			}
		}
		#endregion
		#region Action状態Description生成
		/// <summary>
		/// アクション状態を返す
		/// </summary>
		/// <param name="nStatus">アクション結果（戻り値）</param>
		/// <returns></returns>
		public string GetDescription1(int nStatus)
		{
            // Returns an empty string for every status, so OnAccessEnd stores empty descriptions.
            return "";

		}
		public string GetDescription2(int nStatus)
		{
            return "";
        }
		#endregion
		#region PluginInterface実装 IAction

		#region OnDevInfoChanged
		public void OnDevInfoChanged(System.Object sender, DevInfoChangedEventArgs args)
		{
			// A linear scan keeps keys unique: with A and B listed, B changes nothing and C is
			// appended. TargetDeviceList must already be set, as the field starts null.
			for(int i = 0; i < m_TargetDeviceList.Count; i++)
			{
				if(m_TargetDeviceList[i] == args.Key)
					return;
			}

			m_TargetDeviceList.Add(args.Key);
		}
		#endregion

		#region Init
		/// <summary>
		/// IActionの実装
		/// アプリケーション立ち上げの前に必要な処理（プロセス間IPCの初期化など）を記述
		/// </summary>
		/// <param name="AppContext">アプリケーションコンテキスト情報</param>
		/// <param name="accessInfoBean">アクションが記録するデバイスのアクセス情報スキーマ</param>
		/// <returns></returns>
		public bool Init(Bean AppContext, Bean accessInfoBean)
		{
			// Both beans are kept by reference and used later by command handling, so a null one
			// is rejected here.
			if ( ( AppContext == null ) || ( accessInfoBean == null ) )
			{
				throw new System.ArgumentNullException();
			}

			//　保持しているApplication実行情報の参照
			this.m_AppContext = AppContext;
			//　保持しているアクションごとのデバイスアクセス情報の参照
			this.m_accessInfoBean = accessInfoBean;

			//　ターゲットデバイスの登録は行わない
			//　AppContext.Values["Language"] により通知が行われる
			string lang = AppContext.GetValueAsString("Language");
			
			return true;
		}
		#endregion

		#region Execute
		/// <summary>
		/// IActionの実装
		/// </summary>
		/// <param name="parent">親ウインドウ</param>
		/// <returns></returns>
		public bool Execute(Form parent)
		{
            bool bRet = false;
			// Editの排他ロックを行う
            if (OnDeviceInfoEditLock != null)
            {
                // False in EditLockEventArgs requests a lock; keys are locked in list order.
                foreach (string Key in m_TargetDeviceList)
                {
                    EditLockEventArgs LArgs = new EditLockEventArgs(Key, this.PluginId, this.ExtensionId, this.ActionId, false);
                    OnDeviceInfoEditLock(this, LArgs);

                    if (!LArgs.Result)
                    {
                        // ロック済みの機器のEditの排他ロック解除
                        for (int i = 0; i < m_TargetDeviceList.IndexOf(Key); i++)
                        {
                            // Releases the keys before the refused one, which were already locked:
                            // with A, B, C and C refused, A and B are released, then the action
                            // fails. IndexOf returns the first match, which is exact while keys
                            // are unique.
                            OnDeviceInfoEditLock(this, new EditLockEventArgs(m_TargetDeviceList[i], this.PluginId, this.ExtensionId, this.ActionId, true));
                        }
                        throw new System.ApplicationException();
                    }
                }
            }

            // PsdaCore Event(Edit/GetOnlyライセンスのデータ取得時、及び、一代前データ登録時の通知)
            m_Plugin.OnCommandRecv += new OnCommandRecvEventHandler(this.OnCommandRecv);

            // The handler is attached before the plugin starts the action, so it is in place for
            // the first command.
            bRet = m_Plugin.ExecuteHDDBK(ActionId);

			// A failed start undoes Execute's setup: OnExit fires, every lock is released and the
			// handler is removed, the same steps as the exit notice.
			if (!bRet)
			{
			    // OnExit通知
                DeviceAccessEventArgs DAargs = new DeviceAccessEventArgs(m_accessInfoBean);
                if (OnExit != null)
                {
                    OnExit(this, DAargs);
                }

                // Editの排他ロック解除
                if (OnDeviceInfoEditLock != null)
                {
                    foreach (string Key in m_TargetDeviceList)
                    {
                        EditLockEventArgs LArgs = new EditLockEventArgs(Key, this.PluginId, this.ExtensionId, this.ActionId, true);
                        OnDeviceInfoEditLock(this, LArgs);

                        if (!LArgs.Result)
                        {
                            throw new System.ApplicationException();
                        }
                    }
                }

                // PsdaCore Event(Edit/GetOnlyライセンスのデータ取得時、及び、一代前データ登録時の通知)
                m_Plugin.OnCommandRecv -= new OnCommandRecvEventHandler(this.OnCommandRecv);
			}
			return bRet;
		}

		#endregion

		#region IsAlive
		/// <summary>
		///		IActionの実装
		///		アプリケーションの実行の状態検知のを行う。
		/// </summary>
		/// <returns>true:実行中/false:未実行もしくは終了</returns>
		public bool IsAlive()
		{
			// Running state is kept by the plugin for each action ID.
			return m_Plugin.IsAlive(ActionId);
		}
		#endregion

		#region GetLastError
		/// <summary>
		/// IActionの実装。エラー情報取得。
		/// </summary>
		/// <returns>直近の実行処理で返ってくるエラーメッセージへのポインタ</returns>
		public string GetLastErrorMessage()
		{
			// Error message and level come from plugin properties that are not keyed by action ID.
			return m_Plugin.LastErrorMessage;
		}
		public string GetLastErrorLevel()
		{
			return m_Plugin.LastErrorLevel;
		}
		#endregion

		#region ChangeAppContext
		/// <summary>
		/// IActionの実装。参照する AppContext の 入れ替えを行う
		/// </summary>
		/// <param name="AppContext">入れ替え先の新たな Application実行情報</param>
        public void ChangeAppContext(Bean AppContext)
		{
			//　Application実行情報の入れ替え
			this.m_AppContext = AppContext;

			// PsdaCore Request(LicenseManager AppContext更新の通知)
			m_Plugin.NotifyChangeAppContext(ActionId);
		}
		#endregion

		#region ChangeWindowState
		/// <summary>
		/// IActionの実装。アクションのUI 状態描画。
		/// </summary>
		/// <param name="WindowsState">ウインドウ状態</param>
        public void ChangeWindowState(string WindowsState)
		{
			// Only the exact, case-sensitive string Active triggers activation; other states are
			// ignored.
			if (WindowsState == "Active")
			{
				// アクションのUIを前面表示する
				// ※ EXE本体がウィンドウを持たない場合も考慮して
				// ※ Executeの戻りがスレッドのままでも向こうで前面表示が出来る実装も考慮する。
				// PsdaCore Request(アプリのメインウィンドウの前面化の通知)
                m_Plugin.NotifyActivateWindow(this.ActionId);
			}
		}
		#endregion

		#region ConfirmQuit
		/// <summary>
		/// IActionの実装。アクションの終了処理を行うかどうかを
		/// ユーザに問い合わせ、アクションを終了するかどうかを
		/// 返す。
		/// </summary>
		/// <returns>true:終了/false:終了しない</returns>
		public bool ConfirmQuit()
		{
			// The plugin decides, for this action ID, whether quitting goes ahead.
			return m_Plugin.ConfirmQuit(ActionId);
		}
		#endregion

		#region Quit
		/// <summary>
		/// IActionの実装。アクションの終了処理を行う。
		/// </summary>
        public void DoQuit()
        {
            // Ends the action through the plugin with no confirmation step.
            m_Plugin.ForceExit(ActionId);
        }
        #endregion

		#endregion
		#endregion

		#region イベント
		#region OnDeviceInfoEditLock
		/// <summary>
		/// Device情報が編集中があるかどうかを調べるために使用されるイベント
		/// </summary>
		public event EventHandler<EditLockEventArgs> OnDeviceInfoEditLock;
		#endregion
		#region OnAccess
		/// <summary>
		/// デバイスアクセスの開始・終了の通知
		/// </summary>
		public event EventHandler<DeviceAccessEventArgs> OnAccess;
		#endregion
		#region OnExit
		/// <summary>
		/// Raised with the shared access bean when the action ends, either from the exit notice or
		/// from a failed start.
		/// </summary>
		public event EventHandler<DeviceAccessEventArgs> OnExit;
		#endregion
		#region OnDeviceInfoChanged
		/// <summary>
		/// Device情報更新を要求するのに使用されるイベント
		/// </summary>
		public event EventHandler<DeviceInfoChangedEventArgs> OnDeviceInfoChanged;
		#endregion
		#endregion

		#region プロパティ
		#region TargetDeviceList
		/// <summary>
		/// 設定された[IActionの]Target DeviceのKeyを、Key配列のポインタで返す。<br/>
		/// Init関数呼出後の初期値は「null」
		/// </summary>
        public System.Collections.Specialized.StringCollection TargetDeviceList
		{
			get
			{
                // Returns the live collection, so changes made by a caller or by OnDevInfoChanged
                // are seen on both sides.
                return m_TargetDeviceList;
			}
			set
			{
				// Replaces the key list by reference; Execute, the command handlers and
				// OnDevInfoChanged all read it.
				this.m_TargetDeviceList = value;
			}
		}
		#endregion
		#region PluginId
		/// <summary>
		/// 設定された[IActionの]プラグインのIdを返す。
		/// </summary>
		public string PluginId
		{
			set
			{
				this.m_sPluginId = value;
			}
			get
			{
				return this.m_sPluginId;
			}
		}
		#endregion
		#region ExtensionId
		/// <summary>
		/// 設定された[IActionの]エクステンションのIdを返す。
		/// </summary>
		public string ExtensionId
		{
			set
			{
				this.m_sExtensionId = value;
			}
			get
			{
				return this.m_sExtensionId;
			}
		}
		#endregion
		#region ActionId
		/// <summary>
		/// 設定された[IActionの]アクションのIdを返す。
		/// </summary>
		public string ActionId
		{
			set
			{
				this.m_sActionId = value;
			}
			get
			{
				return this.m_sActionId;
			}
		}
		#endregion

		#endregion
		#region メソッド
		#region IDisposable メンバ

		public void Dispose()
		{
		}
        #endregion
        #endregion
    }
}
