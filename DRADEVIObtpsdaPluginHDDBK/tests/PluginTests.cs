/*
 * Drives the plug-in through a Host object built the way the suite's host builds it. Device and
 * context beans come from a schema, the plug-in and a Backup action share the host's device list,
 * and every lock, access and exit event is recorded. RunningActionTests start the real viewer and
 * speak to the action's pipe as the viewer would. PluginRuleTests check single rules without a
 * viewer: unknown commands, refused locks, XML typing, and the device import, delete and target
 * hooks.
 */
using System;
using System.Collections.Generic;
using System.Collections.Specialized;
using System.Diagnostics;
using System.IO;
using System.Threading;
using DRADEVIO.bt.psda.Core.DataContainer.BeanDefine;
using DRADEVIO.bt.psda.Core.DataContainer.XmlProxy;
using DRADEVIO.bt.psda.Core.PluginAppInterface.pluginEvent;
using Xunit;

namespace DRADEVIO.bt.psda.Plugin.HDDBK.Tests
{
    /// <summary>
    /// The host's part, as the suite's host joins the plug-in: beans from a schema, the plug-in
    /// with the registered devices, and an action for them with every event recorded.
    /// </summary>
    internal class Host
    {
        /// <summary>
        /// Property defaults set the AppContext values that GetAppContext is expected to return.
        /// </summary>
        private const string SCHEMA =
            "<beans><bean name=\"AppContext\"><property name=\"Language\" type=\"string\" defaultvalue=\"ja\"/>" +
            "<property name=\"IsGeneric\" type=\"bool\" defaultvalue=\"false\"/><property name=\"AutoprotectEnable\" type=\"bool\" defaultvalue=\"true\"/>" +
            "<property name=\"AutoprotectPassword\" type=\"string\" defaultvalue=\"pw\"/><property name=\"AutoprotectTimeout\" type=\"int\" defaultvalue=\"30\"/></bean>" +
            "<bean name=\"AccessInfo\"><property name=\"Key\" type=\"string\"/><property name=\"actionid\" type=\"string\"/>" +
            "<property name=\"StartDatetime\" type=\"datetime\"/><property name=\"EndDatetime\" type=\"datetime\"/><property name=\"Status\" type=\"int\"/>" +
            "<property name=\"Description1\" type=\"string\"/><property name=\"Description2\" type=\"string\"/></bean>" +
            "<bean name=\"Device\"><property name=\"Key\" type=\"string\"/><property name=\"RegistrationName\" type=\"string\"/>" +
            "<property name=\"MacAddress\" type=\"string\"/><property name=\"AdministratorPassword\" type=\"string\"/>" +
            "<property name=\"IsAdminPasswordSaved\" type=\"bool\"/><property name=\"TcpSocketPort\" type=\"int\"/>" +
            "<property name=\"RegistrationDateTime\" type=\"datetime\"/></bean></beans>";

        public readonly BeansProxy Schema;
        public readonly List<Bean> Devices = new List<Bean>();
        public readonly Bean AppContext;
        public readonly HDDBKPlugin Plugin;
        public readonly HDDBKAction Action;
        public readonly List<string> Events = new List<string>();

        public Host()
        {
            // The schema goes through a temp file because ProxyLoader loads from a path. The file
            // is removed as soon as the schema is loaded.
            string file = Path.GetTempFileName();
            File.WriteAllText(file, SCHEMA);
            Schema = ProxyLoader.CreateIntance(file);
            File.Delete(file);
            AppContext = BeanFactory.CreateInstanceByBeanName(Schema, "AppContext");
            // Two devices, dev-1 and dev-2, on ports 9101 and 9102. Each test's device index and
            // key expectations rest on this order.
            for (int i = 1; i <= 2; i++)
            {
                Bean device = BeanFactory.CreateInstanceByBeanName(Schema, "Device");
                device.SetValue("Key", "dev-" + i);
                device.SetValue("MacAddress", "aa:bb:cc:dd:ee:0" + i);
                device.SetValue("TcpSocketPort", 9100 + i);
                device.SetValue("RegistrationDateTime", new DateTime(2024, 1, i));
                Devices.Add(device);
            }
            // The plug-in receives the same list, so a change it makes shows up in Devices.
            Plugin = new HDDBKPlugin(Devices);
            Action = NewAction("Backup");
        }

        public HDDBKAction NewAction(string actionId)
        {
            // Each action is built exactly like this, so a second action for the same id competes
            // with the first.
            HDDBKAction action = new HDDBKAction(Plugin);
            action.PluginId = "HDDBK";
            action.ExtensionId = "Viewer";
            action.ActionId = actionId;
            action.TargetDeviceList = new StringCollection();
            action.TargetDeviceList.AddRange(new[] { "dev-1", "dev-2" });
            // Grants every lock and unlock and records it. A test can add a later handler that
            // overrides Result.
            action.OnDeviceInfoEditLock += (sender, e) =>
            {
                Record((e.Unlock ? "unlock " : "lock ") + e.Key);
                e.Result = true;
            };
            action.OnAccess += (sender, e) => Record((e.IsEnd ? "OnAccess end " : "OnAccess start ") + e.AccessInfo.GetValueAsString("Key"));
            action.OnExit += (sender, e) => Record("OnExit " + e.AccessInfo.Name);
            Assert.True(action.Init(AppContext, BeanFactory.CreateInstanceByBeanName(Schema, "AccessInfo")));
            return action;
        }

        public void Record(string text)
        {
            // Events come from the pipe receive thread as well as the test thread, hence the lock.
            lock (Events)
            {
                Events.Add(text);
            }
        }

        public string[] TakeEvents()
        {
            lock (Events)
            {
                // Returns what was recorded so far and empties the list, so the next assertion
                // sees only newer events.
                string[] events = Events.ToArray();
                Events.Clear();
                return events;
            }
        }

        /// <summary>
        /// Sends a command as the viewer does; the answer, or null when none came.
        /// </summary>
        public static XMLCommandParser Send(V4Action v4Action, string command, params object[] arguments)
        {
            V4CommandHelper helper = new V4CommandHelper();
            XMLCommandParser parser = new XMLCommandParser();
            helper.InitXmlCommandParser(parser, v4Action);
            parser.CommandName = command;
            // Arguments come as name, value pairs. An odd count throws IndexOutOfRangeException.
            for (int i = 0; i < arguments.Length; i += 2)
            {
                parser.Arguments.Add(arguments[i], arguments[i + 1]);
            }
            // The pipe is always Backup's plug-in pipe, so v4Action only sets the V4Action
            // argument. A Restore command can therefore reach the running Backup action.
            return helper.ExecuteCommand(new PipeClient(V4CommandHelper.GetPipeName(V4Action.Backup, false)), parser) ? parser : null;
        }

        /// <summary>
        /// DoQuit, then waits for the viewer to end.
        /// </summary>
        public void Quit()
        {
            Action.DoQuit();
            Stopwatch watch = Stopwatch.StartNew();
            // Polls every 100 ms for up to 30 s before asserting that the viewer has ended.
            while (Action.IsAlive() && watch.ElapsedMilliseconds < 30000)
            {
                Thread.Sleep(100);
            }
            Assert.False(Action.IsAlive());
        }
    }

    /// <summary>
    /// A running Backup action with its real viewer; one test at a time, as one viewer runs an action.
    /// </summary>
    public class RunningActionTests
    {
        /// <summary>
        /// xUnit builds a new instance for each test, so each one starts from a fresh Host and
        /// Backup action.
        /// </summary>
        private readonly Host host = new Host();

        [Fact]
        public void ExecuteLocksLaunchesAndEndsOnTheViewersExit()
        {
            Assert.True(host.Action.Execute(null));
            // Both target devices are locked in list order before the viewer runs.
            Assert.Equal(new[] { "lock dev-1", "lock dev-2" }, host.TakeEvents());
            Assert.True(host.Action.IsAlive());
            host.Quit();
            // The exit event comes before the unlocks, and they are in the same order as the
            // locks.
            Assert.Equal(new[] { "OnExit AccessInfo", "unlock dev-1", "unlock dev-2" }, host.TakeEvents());
            // The action's pipe server ended with it.
            Assert.Null(Host.Send(V4Action.Backup, "GetDeviceCount"));
        }

        [Fact]
        public void ExecuteRefusedWhileTheSameActionRuns()
        {
            // The first action's lock events are taken away, so only the second action's events
            // remain.
            Assert.True(host.Action.Execute(null));
            host.TakeEvents();
            HDDBKAction second = host.NewAction("Backup");
            // The refused second action still locks, reports exit and unlocks its devices, as the
            // next assertion expects.
            Assert.False(second.Execute(null));
            Assert.Equal(new[] { "lock dev-1", "lock dev-2", "OnExit AccessInfo", "unlock dev-1", "unlock dev-2" }, host.TakeEvents());
            Assert.Equal("HDDBK Viewer は多重に起動できません。", second.GetLastErrorMessage());
            // Matches the plug-in's ERROR_LEVEL.
            Assert.Equal("Error", second.GetLastErrorLevel());
            host.Quit();
        }

        [Fact]
        public void AnswersTheViewersCommands()
        {
            Assert.True(host.Action.Execute(null));
            host.TakeEvents();
            // The plug-in runs in the test process, so its answer is this process's id.
            Assert.Equal(Process.GetCurrentProcess().Id, Host.Send(V4Action.Backup, "GetProcessID").Arguments["ProcessID"]);
            // Counts the action's two target devices.
            Assert.Equal(2, Host.Send(V4Action.Backup, "GetDeviceCount").Arguments["DeviceCount"]);

            // Index 1 is the second target, dev-2.
            XMLCommandParser device = Host.Send(V4Action.Backup, "GetDeviceInfo", "DeviceIndex", 1);
            Assert.Equal(true, device.Arguments["Result"]);
            Assert.Equal("dev-2", device.Arguments["Key"]);
            // Stored in lower case but expected in upper case in the answer.
            Assert.Equal("AA:BB:CC:DD:EE:02", device.Arguments["MacAddress"]);
            Assert.Equal(9102, device.Arguments["TcpSocketPort"]);
            Assert.Equal(new DateTime(2024, 1, 2), device.Arguments["RegistrationDateTime"]);
            // Out of range, or a target the host does not have.
            Assert.Equal(false, Host.Send(V4Action.Backup, "GetDeviceInfo", "DeviceIndex", 2).Arguments["Result"]);
            // A negative index gets false too.
            Assert.Equal(false, Host.Send(V4Action.Backup, "GetDeviceInfo", "DeviceIndex", -1).Arguments["Result"]);
            host.Action.OnDevInfoChanged(null, new DevInfoChangedEventArgs("dev-9"));
            // Index 2 is asked again after dev-9 is announced, and the answer is still false.
            Assert.Equal(false, Host.Send(V4Action.Backup, "GetDeviceInfo", "DeviceIndex", 2).Arguments["Result"]);

            XMLCommandParser context = Host.Send(V4Action.Backup, "GetAppContext");
            Assert.Equal(true, context.Arguments["AutoprotectEnable"]);
            Assert.Equal("pw", context.Arguments["AutoprotectPassword"]);
            Assert.Equal(30, context.Arguments["AutoprotectTimeout"]);

            DateTime start = new DateTime(2026, 12, 15, 10, 0, 0);
            // A non-null answer means the action replied. The recorded events below show that both
            // commands reached the host.
            Assert.NotNull(Host.Send(V4Action.Backup, "OnAccessStart", "Key", "dev-1", "StartDatetime", start));
            Assert.NotNull(Host.Send(V4Action.Backup, "OnAccessEnd", "Key", "dev-1", "EndDatetime", start.AddMinutes(5), "Status", 3));
            Assert.Equal(new[] { "OnAccess start dev-1", "OnAccess end dev-1" }, host.TakeEvents());

            // Without a subscriber the host cannot store the change.
            Assert.Equal(false, Host.Send(V4Action.Backup, "OnDeviceInfoChanged", "Key", "dev-1", "AdministratorPassword", "new", "IsAdminPasswordSaved", true).Arguments["Result"]);
            // From here on the host accepts changes. The changed properties arrive in the order
            // the command sent them.
            host.Action.OnDeviceInfoChanged += (sender, e) =>
            {
                host.Record("OnDeviceInfoChanged " + e.DeviceInfo.GetValueAsString("AdministratorPassword") + " " + string.Join(",", new List<string>(ToArray(e.ChangedProperties))));
                e.Result = true;
            };
            Assert.Equal(true, Host.Send(V4Action.Backup, "OnDeviceInfoChanged", "Key", "dev-1", "AdministratorPassword", "new", "IsAdminPasswordSaved", true).Arguments["Result"]);
            // An unknown device key is refused without raising the event, so only one event is
            // recorded.
            Assert.Equal(false, Host.Send(V4Action.Backup, "OnDeviceInfoChanged", "Key", "dev-9", "AdministratorPassword", "x", "IsAdminPasswordSaved", true).Arguments["Result"]);
            Assert.Equal(new[] { "OnDeviceInfoChanged new AdministratorPassword,IsAdminPasswordSaved" }, host.TakeEvents());
            // The change is written into the host's own bean.
            Assert.True(host.Devices[0].GetValueAsBoolean("IsAdminPasswordSaved"));

            // A command for another action gets no answer.
            Assert.Null(Host.Send(V4Action.Restore, "GetDeviceCount"));
            // The action ignores the Restore command, so the connection closes unanswered and Send
            // returns null.
            host.Quit();
        }

        [Fact]
        public void HostControlsReachTheRunningViewer()
        {
            Assert.True(host.Action.Execute(null));
            // Only checks that the call completes with the viewer running.
            host.Action.ChangeWindowState("Active");
            Bean context = host.AppContext.Copy();
            context.SetValue("AutoprotectTimeout", 60);
            host.Action.ChangeAppContext(context);
            // The viewer's pipe answers GetAppContext from the context the host gave last.
            Assert.Equal(60, Host.Send(V4Action.Backup, "GetAppContext").Arguments["AutoprotectTimeout"]);
            host.Action.OnDevInfoChanged(null, new DevInfoChangedEventArgs("dev-3"));
            // The same key announced twice is added once: the two targets plus dev-3 make three.
            host.Action.OnDevInfoChanged(null, new DevInfoChangedEventArgs("dev-3"));
            Assert.Equal(3, host.Action.TargetDeviceList.Count);
            Assert.True(host.Action.IsAlive());
            // True only when the viewer answered and its answer was nonzero.
            Assert.True(host.Action.ConfirmQuit());
            host.Quit();
        }

        private static string[] ToArray(StringCollection collection)
        {
            // Converts the collection so that string.Join can print the changed property names.
            string[] result = new string[collection.Count];
            collection.CopyTo(result, 0);
            return result;
        }
    }

    public class PluginRuleTests
    {
        [Fact]
        public void UnknownCommandThrows()
        {
            Host host = new Host();
            V4CommandHelper helper = new V4CommandHelper();
            XMLCommandParser parser = new XMLCommandParser();
            helper.InitXmlCommandParser(parser, V4Action.Backup);
            parser.CommandName = "Unknown";
            // A null pipe server is enough here, because the unknown command throws before any
            // answer is sent.
            Assert.Throws<ApplicationException>(() => host.Action.OnCommandRecv(host.Plugin, new CommandRecvEventArgs(helper, parser, null)));
            // Another action's command is ignored before that.
            helper.InitXmlCommandParser(parser, V4Action.Restore);
            parser.CommandName = "Unknown";
            host.Action.OnCommandRecv(host.Plugin, new CommandRecvEventArgs(helper, parser, null));
        }

        [Fact]
        public void ARefusedLockReleasesTheLocksTakenBeforeIt()
        {
            Host host = new Host();
            // Runs after the Host's recording handler and overrides its Result. Only the lock of
            // dev-2 is refused, while unlocks are still granted.
            host.Action.OnDeviceInfoEditLock += (sender, e) => e.Result = e.Unlock || e.Key != "dev-2";
            Assert.Throws<ApplicationException>(() => host.Action.Execute(null));
            // The refused lock of dev-2 is still recorded. Only the lock taken before it, dev-1,
            // is released.
            Assert.Equal(new[] { "lock dev-1", "lock dev-2", "unlock dev-1" }, host.TakeEvents());
        }

        [Fact]
        public void XmlArgumentsKeepTheirTypes()
        {
            XMLCommandParser parser = new XMLCommandParser();
            parser.CommandName = "C";
            // A Local time checks that the Kind survives the round trip.
            DateTime when = new DateTime(2026, 12, 15, 1, 2, 3, DateTimeKind.Local);
            parser.Arguments.Add("i", 7);
            parser.Arguments.Add("b", true);
            // The angle brackets are escaped by the writer and read back intact.
            parser.Arguments.Add("s", "<text>");
            parser.Arguments.Add("d", when);
            MemoryStream stream = new MemoryStream();
            parser.WriteToXML(stream);
            XMLCommandParser read = new XMLCommandParser();
            Assert.True(read.ReadFromXML(new MemoryStream(stream.ToArray())));
            Assert.Equal("C", read.CommandName);
            Assert.Equal(7, read.Arguments["i"]);
            Assert.Equal(true, read.Arguments["b"]);
            Assert.Equal("<text>", read.Arguments["s"]);
            Assert.Equal(when, read.Arguments["d"]);
            // Bytes that are not XML give false instead of throwing.
            Assert.False(read.ReadFromXML(new MemoryStream(new byte[] { 1, 2, 3 })));
        }

        [Fact]
        public void ImportsTheOldVersionsDeviceList()
        {
            Host host = new Host();
            // A copy of dev-2 under a new name. The imported device must keep the other values,
            // such as port 9102.
            Bean old = host.Devices[1].Copy();
            old.SetValue("RegistrationName", "old one");
            ListProperty list = new ListProperty("MfpList", "", "Device");
            list.Add(old);
            // Written under the file name that MfpImport reads for the non-generic list, beside
            // the assembly.
            string file = Path.Combine(Path.GetDirectoryName(typeof(MfpImport).Assembly.Location), "HDDBKMfpList.xml");
            File.WriteAllText(file, list.GetXml());
            try
            {
                DeviceImportHook hook = new DeviceImportHook();
                Bean seed = BeanFactory.CreateInstanceByBeanName(host.Schema, "Device");
                Assert.True(hook.Init(host.AppContext, seed));
                List<Bean> devices = hook.GetOldVersionDeviceList();
                Assert.Single(devices);
                Assert.Equal("old one", devices[0].GetValueAsString("RegistrationName"));
                Assert.Equal(9102, devices[0].GetValueAsInteger("TcpSocketPort"));
                // The seed bean passed to Init is left unchanged.
                Assert.Equal("", seed.GetValueAsString("RegistrationName"));
                Assert.True(hook.NotifyRegisteredDevice(devices));

                // IsGeneric asks for the generic list, which is missing.
                host.AppContext.SetValue("IsGeneric", true);
                // IsGeneric makes Init look for the generic list, which does not exist here, so
                // Init returns false.
                Assert.False(new DeviceImportHook().Init(host.AppContext, seed));
            }
            finally
            {
                // The list is removed even if an assertion fails, so later tests find no file.
                File.Delete(file);
            }
            host.AppContext.SetValue("IsGeneric", false);
            // With the list file gone, Init returns false for the non-generic case as well.
            Assert.False(new DeviceImportHook().Init(host.AppContext, host.Devices[0]));
        }

        [Fact]
        public void DeleteAndTargetHooksAgree()
        {
            Host host = new Host();
            StringCollection keys = new StringCollection();
            keys.Add("dev-1");
            HDDBKDeviceDeleteHook delete = new HDDBKDeviceDeleteHook();
            Assert.True(delete.Init(host.AppContext, host.Devices));
            Assert.True(delete.ConfirmDelete(keys));
            Assert.True(delete.Deleted(keys));
            // Only checks that each hook returns true for the host's devices.
            Assert.True(new IsTargetDeviceHDDBKViewer().IsTarget(host.Devices));
        }
    }
}
