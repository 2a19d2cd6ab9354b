/*
 * Runs the viewer's code against an HDDBK action in the same process, and against Module1's native
 * rules. ViewerSide is a ProcessManager that opens only the command pipe client, so a test can
 * make the viewer's calls to the plug-in and feed NotifyMessage a notification without a device
 * manager or a notification server. The plug-in test drives one Restore action from Init to DoQuit
 * and checks each answer the plug-in gives over the pipe and the events it raises. Module1Tests
 * share one app and one document, made once in the static constructor, so a test that depends on
 * the current view or wizard event sets them itself.
 */
using System;
using System.Collections.Generic;
using System.Collections.Specialized;
using System.Diagnostics;
using System.IO;
using System.Runtime.InteropServices;
using System.Threading;
using DRADEVIO.bt.psda.Core.DataContainer.BeanDefine;
using DRADEVIO.bt.psda.Core.DataContainer.XmlProxy;
using Xunit;

namespace DRADEVIO.bt.psda.Plugin.HDDBK.Tests
{
    /// <summary>
    /// The viewer's side of the pipes inside the test, for the calls that its native screens make.
    /// </summary>
    internal class ViewerSide : ProcessManager
    {
        /// <summary>
        /// Sets up only what the command calls need: the helper, and the client on the same pipe
        /// name Initialize uses. It skips Initialize's device-manager lookup, its Exited watch and
        /// the notification server, so m_hMainWnd keeps its default value. m_bInitialize is set the
        /// way Initialize sets it once it succeeds.
        /// </summary>
        public ViewerSide(V4Action v4Action)
        {
            m_V4CommandHelper = new V4CommandHelper();
            m_PipeClient = new PipeClient(V4CommandHelper.GetPipeName(v4Action, false));
            m_bInitialize = true;
        }

        /// <summary>
        /// Wraps one notification in a parser that holds only the NotificationID argument, as an
        /// int, since that is the one argument NotifyMessage reads, and returns NotifyMessage's
        /// answer.
        /// </summary>
        public int Notify(NotificationID notificationID)
        {
            XMLCommandParser parser = new XMLCommandParser();
            parser.Arguments.Add("NotificationID", (int)notificationID);
            return NotifyMessage(parser);
        }
    }

    public class ViewerJoinedToPluginTests
    {
        [Fact]
        public unsafe void ViewerRunsTheRestoreActionOfThePlugin()
        {
            // The schema file exists only while ProxyLoader reads it; it is deleted right after
            // loading, and the beans below are made from the loaded proxy.
            string schema = Path.GetTempFileName();
            File.WriteAllText(schema, "<beans><bean name=\"Context\"><property name=\"Language\"/></bean>" +
                "<bean name=\"Device\"><property name=\"Key\"/><property name=\"AdministratorPassword\"/>" +
                "<property name=\"IsAdminPasswordSaved\" type=\"bool\"/></bean></beans>");
            BeansProxy proxy = ProxyLoader.CreateIntance(schema);
            File.Delete(schema);
            // Two devices with keys d1 and d2; devices[1] is d2, the device the viewer's change
            // below targets.
            List<Bean> devices = new List<Bean>();
            foreach (string name in new[] { "d1", "d2" })
            {
                Bean device = BeanFactory.CreateInstanceByBeanName(proxy, "Device");
                device.SetValue("Key", name);
                devices.Add(device);
            }
            List<string> events = new List<string>();
            HDDBKAction action = new HDDBKAction(new HDDBKPlugin(devices));
            action.ActionId = "Restore";
            action.TargetDeviceList = new StringCollection { "d1", "d2" };
            // Every lock request and every change request the plug-in raises is granted. OnExit is
            // only recorded, so the final check can prove it was raised exactly once.
            action.OnDeviceInfoEditLock += (sender, e) => e.Result = true;
            action.OnDeviceInfoChanged += (sender, e) => e.Result = true;
            action.OnExit += (sender, e) => events.Add("OnExit");
            // A Context bean serves both as the app context and as the access info bean.
            Assert.True(action.Init(BeanFactory.CreateInstanceByBeanName(proxy, "Context"), BeanFactory.CreateInstanceByBeanName(proxy, "Context")));
            Assert.True(action.Execute(null));

            // The viewer's calls to the plug-in.
            ViewerSide viewer = new ViewerSide(V4Action.Restore);
            // The device-manager process the viewer finds is this test process, because the action
            // runs here.
            int value = 0;
            Assert.True(viewer.GetDeviceManagerProcessID(&value));
            Assert.Equal(Process.GetCurrentProcess().Id, value);
            Assert.True(viewer.GetDeviceCount(V4Action.Restore, &value));
            Assert.Equal(2, value);
            // The key and password go over as ANSI C strings in unmanaged memory and are freed
            // once the call returns. The last argument, 1, goes with the saved flag that the
            // IsAdminPasswordSaved check confirms on d2's bean.
            IntPtr key = Marshal.StringToHGlobalAnsi("d2");
            IntPtr password = Marshal.StringToHGlobalAnsi("secret");
            Assert.True(viewer.CallOnDeviceInfoChanged(V4Action.Restore, (sbyte*)key, (sbyte*)password, 1));
            Marshal.FreeHGlobal(key);
            Marshal.FreeHGlobal(password);
            Assert.Equal("secret", devices[1].GetValueAsString("AdministratorPassword"));
            Assert.True(devices[1].GetValueAsBoolean("IsAdminPasswordSaved"));

            // Once the viewer answers, a second one for the action ends at once.
            Assert.True(action.ConfirmQuit());
            // HDDBK.exe must sit next to the test assembly. It has to exit within 30 s with code
            // 1, the answer of a second viewer started for the same action.
            Process second = Process.Start(new ProcessStartInfo(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "HDDBK.exe"), "Restore") { UseShellExecute = false });
            Assert.True(second.WaitForExit(30000));
            Assert.Equal(1, second.ExitCode);

            // DoQuit may return before the action has ended. The loop therefore polls IsAlive
            // every 100 ms for up to 30 s before requiring that it has turned false.
            Assert.True(action.IsAlive());
            action.DoQuit();
            Stopwatch watch = Stopwatch.StartNew();
            while (action.IsAlive() && watch.ElapsedMilliseconds < 30000)
            {
                Thread.Sleep(100);
            }
            Assert.False(action.IsAlive());
            // Exactly one OnExit, raised by the quit.
            Assert.Equal(new[] { "OnExit" }, events);
            // The ended action's plug-in gives no answer.
            Assert.False(viewer.GetDeviceCount(V4Action.Restore, &value));
        }
    }

    /// <summary>
    /// The viewer's own rules in Module1, on an app and document made as the start makes them.
    /// </summary>
    public unsafe class Module1Tests
    {
        private static readonly CBkupUtilApp* app;

        /// <summary>
        /// Runs once, before any test of the class. xUnit may run the tests in any order and all of
        /// them share this app and document, so no test may count on state another test left
        /// behind.
        /// </summary>
        static Module1Tests()
        {
            // The app is a raw block of the given size from Module1's new. It is stored at byte
            // offset 4 of the module state, where code that reaches the app through AfxGetApp, as
            // NotifyMessage does, finds the current app.
            app = (CBkupUtilApp*)Module1.@new(2102772u);
            *(CBkupUtilApp**)((byte*)Module1.AfxGetModuleState() + 4) = app;
            // The document goes into Module1.m_pDocument, and event 1 must return 1 on it before
            // any test uses its views.
            Module1.m_pDocument = (CBkupUtilDoc*)Module1.CBkupUtilDoc_new();
            Assert.Equal(1, Module1.CBkupUtilDoc_OnWizardMessage(Module1.m_pDocument, 1u, 0u, 0));
        }

        private static CViewManager* ViewManager
        {
            // The view manager sits 216 bytes into the document, so this pointer is valid only as
            // long as m_pDocument is.
            get { return (CViewManager*)((byte*)Module1.m_pDocument + 216); }
        }

        [Fact]
        public void SetLastErrorCodeTellsTheErrorType()
        {
            // Starts at -1 so that the first check cannot pass on a value the call never wrote.
            int type = -1;
            uint code;
            // The code is the base plus the third value's offset from the second: 2400 + (26035 -
            // 26000) = 2435. The type follows the third value: 26035 gives 3, 26050 gives 2, 26001
            // gives 1 and 0 gives 0.
            Assert.Equal(1, Module1.CBkupUtilApp_SetLastErrorCode(2400u, 26000u, 26035u, &type));
            Module1.CBkupUtilApp_GetLastErrorCode(&code);
            Assert.Equal(2435u, code);
            Assert.Equal(3, type);
            Module1.CBkupUtilApp_SetLastErrorCode(2400u, 26000u, 26050u, &type);
            Assert.Equal(2, type);
            Module1.CBkupUtilApp_SetLastErrorCode(2400u, 26000u, 26001u, &type);
            Assert.Equal(1, type);
            Module1.CBkupUtilApp_SetLastErrorCode(2400u, 26000u, 0u, &type);
            Assert.Equal(0, type);

            // SetLastFileErrorCode adds 14 to the base (300 + 14 = 314), but with 15 the code
            // stays at the base, 300.
            Module1.CBkupUtilApp_SetLastFileErrorCode(300u, 14u);
            Module1.CBkupUtilApp_GetLastErrorCode(&code);
            Assert.Equal(314u, code);
            Module1.CBkupUtilApp_SetLastFileErrorCode(300u, 15u);
            Module1.CBkupUtilApp_GetLastErrorCode(&code);
            Assert.Equal(300u, code);
        }

        [Fact]
        public void BackupImageSizeOfBothLayouts()
        {
            // A 128-byte buffer is cast to tagUTIL_BACKUPINFO: byte 9 picks the layout, and the
            // sizes are uints at fixed byte offsets.
            byte* info = stackalloc byte[128];
            uint size = 99;
            // A null info returns 0 and sets size from 99 to 0.
            Assert.Equal(0, Module1.CBkupUtilApp_GetBackupImageSizeKB(app, null, &size));
            Assert.Equal(0u, size);

            // With byte 9 at 128 the uints at 115 and 119 are read. 1024 enters the sum as 1048576
            // and 10 as 1440, added to a fixed 1055646: 2105662 >> 10 = 2056 KB.
            info[9] = 128;
            *(uint*)(info + 115) = 1024u;
            *(uint*)(info + 119) = 10u;
            Assert.Equal(1, Module1.CBkupUtilApp_GetBackupImageSizeKB(app, (tagUTIL_BACKUPINFO*)info, &size));
            Assert.Equal((1055646u + 1048576u + 1440u) >> 10, size);

            // With byte 9 at 0 the uints at 80 and 84 are read instead. 2048 enters as 2097152 and
            // 1500 as 24000, with fixed 974 and 288: 2122414 >> 10 = 2072 KB. The values still at
            // 115 and 119 are not counted.
            info[9] = 0;
            *(uint*)(info + 80) = 2048u;
            *(uint*)(info + 84) = 1500u;
            Module1.CBkupUtilApp_GetBackupImageSizeKB(app, (tagUTIL_BACKUPINFO*)info, &size);
            Assert.Equal((2097152u + 974u + 24000u + 288u) >> 10, size);
        }

        [Fact]
        public void WizardEventsFollowTheViewAndTheCloseQueryFollowsTheView()
        {
            // Event 32 with a backup view sets the wizard event to 131072 (0x20000). Another
            // backup view keeps that value, event 16 with the main view leaves it alone, and a
            // restore view switches it to 262144 (0x40000).
            Assert.Equal(1, Module1.CBkupUtilApp_OnWizardMessage(app, 32u, (uint)UTIL_VIEWID.VIEWID_BACKUP1, 0));
            Assert.Equal(131072, Module1.CBkupUtilApp_GetWizardEvent(app));
            Module1.CBkupUtilApp_SetWizardEvent(app, 32u, (uint)UTIL_VIEWID.VIEWID_BACKUP2, 0);
            Module1.CBkupUtilApp_SetWizardEvent(app, 16u, (uint)UTIL_VIEWID.VIEWID_MAIN, 0);
            Assert.Equal(131072, Module1.CBkupUtilApp_GetWizardEvent(app));
            Module1.CBkupUtilApp_SetWizardEvent(app, 32u, (uint)UTIL_VIEWID.VIEWID_RESTORE1, 0);
            Assert.Equal(262144, Module1.CBkupUtilApp_GetWizardEvent(app));

            // Event 1024 with the wizard event is the pair NotifyMessage sends for ConfirmQuit.
            // 131072 is answered 1 in the main view and in the last backup view, and 262144 is
            // answered 1 in the last restore view.
            foreach (UTIL_VIEWID view in new[] { UTIL_VIEWID.VIEWID_MAIN, UTIL_VIEWID.VIEWID_BACKUP7 })
            {
                Module1.CViewManager_ChangeView(ViewManager, view, 0);
                Assert.Equal(1, Module1.CBkupUtilDoc_OnWizardMessage(Module1.m_pDocument, 1024u, 131072u, 0));
            }
            Module1.CViewManager_ChangeView(ViewManager, UTIL_VIEWID.VIEWID_RESTORE5, 0);
            Assert.Equal(1, Module1.CBkupUtilDoc_OnWizardMessage(Module1.m_pDocument, 1024u, 262144u, 0));
            // Ending the document goes back to the main view.
            Module1.CBkupUtilDoc_OnWizardMessage(Module1.m_pDocument, 2u, 0u, 0);
            Assert.Equal(UTIL_VIEWID.VIEWID_MAIN, Module1.CViewManager_GetCurrentViewID(ViewManager));
        }

        [Fact]
        public void AutoProtectTimeouts()
        {
            // A 20-byte buffer is cast to CAutoProtectInfo: an int flag at byte 8, an int at byte
            // 12, and the start tick at byte 16.
            byte* info = stackalloc byte[20];
            CAutoProtectInfo* p = (CAutoProtectInfo*)info;
            // With the int at 8 zero, SetTimeout refuses 10. Once it is 1, 7 is refused and 1 is
            // accepted, and the int at 12 is left at 0.
            Assert.Equal(0, Module1.CAutoProtectInfo_SetTimeout(p, 10));
            *(int*)(info + 8) = 1;
            Assert.Equal(0, Module1.CAutoProtectInfo_SetTimeout(p, 7));
            Assert.Equal(1, Module1.CAutoProtectInfo_SetTimeout(p, 1));
            Assert.Equal(0, *(int*)(info + 12));
            Module1.CAutoProtectInfo_StartTimer(p);
            Assert.Equal(0, Module1.CAutoProtectInfo_IsTimedOut(p));
            *(int*)(info + 16) = (int)(Module1.GetTickCount() - 61000u);
            Assert.Equal(1, Module1.CAutoProtectInfo_IsTimedOut(p));
            Assert.Equal(1, Module1.CAutoProtectInfo_SetTimeout(p, 300));
            Assert.Equal(0, Module1.CAutoProtectInfo_IsTimedOut(p));
            // A start after now means the tick count wrapped round.
            *(int*)(info + 16) = (int)(Module1.GetTickCount() + 1000u);
            Assert.Equal(1, Module1.CAutoProtectInfo_IsTimedOut(p));
            // In that case IsTimedOut also resets the start to 0.
            Assert.Equal(0, *(int*)(info + 16));
        }

        [Fact]
        public void TextHelpers()
        {
            fixed (char* path = "C:\\dir\\", empty = "", kana = "abcデ")
            {
                // GetLastChar answers '\0' both for a zero-length string and for a null pointer.
                // IsAsciiString answers 0 for a string holding a non-ASCII character and for null.
                Assert.Equal('\\', Module1.GetLastChar(path));
                Assert.Equal('\0', Module1.GetLastChar(empty));
                Assert.Equal('\0', Module1.GetLastChar(null));
                Assert.Equal(1, Module1.IsAsciiString(path));
                Assert.Equal(0, Module1.IsAsciiString(kana));
                Assert.Equal(0, Module1.IsAsciiString(null));
            }
        }

        [Fact]
        public void ArraySerializationStoresTheCountAndTheElements()
        {
            // A 16-byte buffer is used as the CArray, with the element pointer at byte 4 and the
            // count, 2, at byte 8. The 160-byte block therefore holds two 80-byte elements, filled
            // with the bytes 0 to 159.
            byte* array = stackalloc byte[16];
            byte* data = (byte*)Module1.@new(160u);
            for (int i = 0; i < 160; i++)
            {
                data[i] = (byte)i;
            }
            *(int*)(array + 4) = (int)data;
            *(int*)(array + 8) = 2;
            MemoryStream stream = new MemoryStream();
            // Mode 0 stores into the stream: first the count as a 16-bit little-endian word (2,
            // 0), then the raw element bytes 0, 1 and so on, giving 2 + 160 bytes.
            CArchive* ar = Module1.CArchive_new(stream, 0);
            Module1.CArray_Serialize((CArray_tagUTIL_BKUPFILEINFO*)array, ar);
            Module1.CArchive_delete(ar);
            Assert.Equal(2 + 160, stream.Length);
            Assert.Equal(new byte[] { 2, 0, 0, 1 }, new ArraySegment<byte>(stream.ToArray(), 0, 4));

            // The block is zeroed, then a mode 1 archive over the stored bytes loads it back.
            // data[159] equal to 159 shows that the last element came back into the same block.
            Marshal.Copy(new byte[160], 0, (IntPtr)data, 160);
            ar = Module1.CArchive_new(new MemoryStream(stream.ToArray()), 1);
            Module1.CArray_Serialize((CArray_tagUTIL_BKUPFILEINFO*)array, ar);
            Module1.CArchive_delete(ar);
            Assert.Equal(159, data[159]);
            // A short archive throws.
            ar = Module1.CArchive_new(new MemoryStream(stream.ToArray(), 0, 100), 1);
            Assert.Throws<IOException>(() => Module1.CArray_Serialize((CArray_tagUTIL_BKUPFILEINFO*)array, ar));
        }

        [Fact]
        public void HashValueIsTheUpperCaseHexOfTheHash()
        {
            string hash = null;
            fixed (char* password = "secret")
            {
                // GetHashVal writes into hash the hash of the password from
                // V4CommandHelper.GetHashByte, as upper-case hex without separators. 64 characters
                // means 32 hash bytes, and a null password returns 0.
                Assert.Equal(1, ProcessManager.GetHashVal(password, ref hash));
            }
            Assert.Equal(BitConverter.ToString(V4CommandHelper.GetHashByte("secret")).Replace("-", ""), hash);
            Assert.Equal(64, hash.Length);
            Assert.Equal(0, ProcessManager.GetHashVal(null, ref hash));
        }

        [Fact]
        public void NotifyMessageAnswers()
        {
            ViewerSide viewer = new ViewerSide(V4Action.Backup);
            // The constructor skipped Initialize, so ForceExit posts to a zero window handle, yet
            // it still answers 1. Notifications other than ForceExit and ConfirmQuit answer 0.
            Assert.Equal(1, viewer.Notify(NotificationID.ForceExit));
            Assert.Equal(0, viewer.Notify(NotificationID.ActivateWindow));
            Assert.Equal(0, viewer.Notify(NotificationID.ChangeAppContext));
            // A quit is confirmed when the document may close.
            Module1.CViewManager_ChangeView(ViewManager, UTIL_VIEWID.VIEWID_MAIN, 0);
            Module1.CBkupUtilApp_SetWizardEvent(app, 32u, (uint)UTIL_VIEWID.VIEWID_BACKUP1, 0);
            Assert.Equal(1, viewer.Notify(NotificationID.ConfirmQuit));
        }
    }
}
