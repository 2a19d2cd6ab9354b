// Stand-in for the suite's host program: it does the host's part for the HDDBK plug-in and no
// more. It makes the beans from its schema and a device file, runs one action (Backup or
// Restore) with the host controls read from standard input, then the three hooks, and prints
// every event the plug-in raises.
//   PsdaHost.exe <device file> [Backup|Restore]
// Commands while the action runs: active, context, confirm, devinfo <key>, quit (also at the
// end of the input).
using System;
using System.Collections.Concurrent;
using System.Collections.Generic;
using System.Collections.Specialized;
using System.IO;
using System.Threading;
using DRADEVIO.bt.psda.Core.DataContainer.BeanDefine;
using DRADEVIO.bt.psda.Core.DataContainer.BeanSerializer;
using DRADEVIO.bt.psda.Core.DataContainer.XmlProxy;
using DRADEVIO.bt.psda.Core.PluginAppInterface.pluginEvent;
using DRADEVIO.bt.psda.Plugin.HDDBK;

internal static class Program
{
    private static int Main(string[] args)
    {
        BeansProxy schema = ProxyLoader.CreateIntance(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "PsdaHost.schema.xml"));
        Bean deviceFile = BeanLoader.LoadFromXml(args[0], schema, "DeviceList");
        List<Bean> devices = new List<Bean>((ListProperty)deviceFile.GetProperty("Devices"));
        Bean appContext = BeanFactory.CreateInstanceByBeanName(schema, "AppContext");
        Bean accessInfo = BeanFactory.CreateInstanceByBeanName(schema, "AccessInfo");

        HDDBKPlugin plugin = new HDDBKPlugin(devices);
        HDDBKAction action = new HDDBKAction(plugin);
        action.PluginId = "HDDBK";
        action.ExtensionId = "HDDBKViewer";
        action.ActionId = args.Length > 1 ? args[1] : "Backup";
        action.TargetDeviceList = new StringCollection();
        foreach (Bean device in devices)
        {
            action.TargetDeviceList.Add(device.GetValueAsString("Key"));
        }
        action.OnDeviceInfoEditLock += (sender, e) =>
        {
            Console.WriteLine("OnDeviceInfoEditLock {0} {1}", e.Key, e.Unlock ? "unlock" : "lock");
            e.Result = true;
        };
        action.OnAccess += (sender, e) => Print(e.IsEnd ? "OnAccess end" : "OnAccess start", e.AccessInfo);
        action.OnExit += (sender, e) => Print("OnExit", e.AccessInfo);
        action.OnDeviceInfoChanged += (sender, e) =>
        {
            string[] names = new string[e.ChangedProperties.Count];
            e.ChangedProperties.CopyTo(names, 0);
            Print("OnDeviceInfoChanged " + string.Join(",", names), e.DeviceInfo);
            e.Result = true;
        };

        Console.WriteLine("Init: {0}", action.Init(appContext, accessInfo));
        bool executed = action.Execute(null);
        Console.WriteLine("Execute {0}: {1}", action.ActionId, executed);
        if (!executed)
        {
            Console.WriteLine("{0}: {1}", action.GetLastErrorLevel(), action.GetLastErrorMessage());
        }

        BlockingCollection<string> commands = new BlockingCollection<string>();
        new Thread(() =>
        {
            string line;
            while ((line = Console.ReadLine()) != null)
            {
                commands.Add(line.Trim());
            }
            commands.Add("quit");
        }) { IsBackground = true }.Start();
        while (action.IsAlive())
        {
            string command;
            if (!commands.TryTake(out command, 200))
            {
                continue;
            }
            string[] words = command.Split(' ');
            switch (words[0])
            {
                case "active":
                    action.ChangeWindowState("Active");
                    break;
                case "context":
                    action.ChangeAppContext(appContext);
                    break;
                case "confirm":
                    Console.WriteLine("ConfirmQuit: {0}", action.ConfirmQuit());
                    break;
                case "devinfo":
                    action.OnDevInfoChanged(null, new DevInfoChangedEventArgs(words[1]));
                    Console.WriteLine("TargetDeviceList: {0}", action.TargetDeviceList.Count);
                    break;
                case "quit":
                    Console.WriteLine("ConfirmQuit: {0}", action.ConfirmQuit());
                    action.DoQuit();
                    break;
            }
        }
        Console.WriteLine("IsAlive: False");

        DeviceImportHook importHook = new DeviceImportHook();
        Console.WriteLine("DeviceImportHook.Init: {0}", importHook.Init(appContext, BeanFactory.CreateInstanceByBeanName(schema, "Device")));
        List<Bean> oldDevices = importHook.GetOldVersionDeviceList();
        foreach (Bean device in oldDevices)
        {
            Print("GetOldVersionDeviceList", device);
        }
        Console.WriteLine("NotifyRegisteredDevice: {0}", importHook.NotifyRegisteredDevice(oldDevices));

        StringCollection keys = new StringCollection();
        keys.Add(devices[0].GetValueAsString("Key"));
        HDDBKDeviceDeleteHook deleteHook = new HDDBKDeviceDeleteHook();
        Console.WriteLine("HDDBKDeviceDeleteHook.Init: {0}", deleteHook.Init(appContext, devices));
        Console.WriteLine("ConfirmDelete: {0}", deleteHook.ConfirmDelete(keys));
        Console.WriteLine("Deleted: {0}", deleteHook.Deleted(keys));
        Console.WriteLine("IsTargetDeviceHDDBKViewer.IsTarget: {0}", new IsTargetDeviceHDDBKViewer().IsTarget(devices));
        return executed ? 0 : 1;
    }

    private static void Print(string title, Bean bean)
    {
        List<string> values = new List<string>();
        foreach (string name in bean.GetPropertyNames())
        {
            values.Add(name + "=" + bean.GetValueAsString(name));
        }
        Console.WriteLine("{0}: {1}", title, string.Join(", ", values));
    }
}
