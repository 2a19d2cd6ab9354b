using System;
using System.Diagnostics;
using System.IO;
using System.Security.Cryptography;
using System.Text;

namespace DRADEVIO.bt.psda.Plugin.HDDBK
{
    /// <summary>
    /// Builds, sends and answers the XML commands between the plug-in and the viewer. Every
    /// command carries the protocol version, and a command for an action carries the action.
    /// </summary>
    public class V4CommandHelper
    {
        private const int PROTOCOL_VERSION = 4;

        public static V4Action StringToV4Action(string actionId)
        {
            return (V4Action)Enum.Parse(typeof(V4Action), actionId, true);
        }

        /// <summary>
        /// The name of the mutex that the viewer of the action holds while it runs.
        /// </summary>
        public static string GetMutexName(V4Action v4Action)
        {
            return "DRADEVIO.bt.psda.Plugin.HDDBK." + v4Action;
        }

        /// <summary>
        /// The pipe that the viewer of the action listens on, or the plug-in for it.
        /// </summary>
        public static string GetPipeName(V4Action v4Action, bool bViewer)
        {
            return GetMutexName(v4Action) + (bViewer ? ".Viewer" : ".Plugin");
        }

        /// <summary>
        /// Executing while this process runs the action, holding its mutex (the viewer takes it at
        /// its start). Under Mono a named mutex is the file of its name with ".mutex" in the temp
        /// folder, holding its owner's process id.
        /// </summary>
        public static ActionState GetActionState(V4Action v4Action)
        {
            string file = Path.Combine(Path.GetTempPath(), GetMutexName(v4Action) + ".mutex");
            int processId;
            if (File.Exists(file) && int.TryParse(File.ReadAllText(file).Trim(), out processId)
                && processId == Process.GetCurrentProcess().Id)
            {
                return ActionState.Executing;
            }
            return ActionState.None;
        }

        public static byte[] GetHashByte(string value)
        {
            using (SHA256 sha = SHA256.Create())
            {
                return sha.ComputeHash(Encoding.Unicode.GetBytes(value));
            }
        }

        public void InitXmlCommandParser(XMLCommandParser xmlCommandParser)
        {
            xmlCommandParser.CommandName = "";
            xmlCommandParser.Arguments.Clear();
            xmlCommandParser.Arguments.Add("Version", PROTOCOL_VERSION);
        }

        public void InitXmlCommandParser(XMLCommandParser xmlCommandParser, V4Action v4Action)
        {
            InitXmlCommandParser(xmlCommandParser);
            xmlCommandParser.Arguments.Add("V4Action", (int)v4Action);
        }

        public bool IsRightCommand(XMLCommandParser xmlCommandParser)
        {
            return PROTOCOL_VERSION.Equals(xmlCommandParser.Arguments["Version"]);
        }

        public bool IsRightCommand(XMLCommandParser xmlCommandParser, V4Action v4Action)
        {
            return IsRightCommand(xmlCommandParser) && ((int)v4Action).Equals(xmlCommandParser.Arguments["V4Action"]);
        }

        /// <summary>
        /// Sends the command and waits for the answer, which replaces the command in the parser.
        /// False when no answer came.
        /// </summary>
        public bool ExecuteCommand(PipeClient pipeClient, XMLCommandParser xmlCommandParser)
        {
            MemoryStream request = new MemoryStream();
            xmlCommandParser.WriteToXML(request);
            byte[] answer;
            try
            {
                answer = pipeClient.SendData(request.ToArray());
            }
            catch (Exception ex) when (ex is IOException || ex is TimeoutException)
            {
                Trace.WriteLine(ex);
                return false;
            }
            return answer != null && xmlCommandParser.ReadFromXML(new MemoryStream(answer));
        }

        public void SendResponse(PipeServer pipeServer, XMLCommandParser xmlCommandParser)
        {
            MemoryStream answer = new MemoryStream();
            xmlCommandParser.WriteToXML(answer);
            pipeServer.SendData(answer.ToArray());
        }

        public void SendResponse(PipeServer pipeServer, XMLCommandParser xmlCommandParser, int result)
        {
            xmlCommandParser.Arguments["Result"] = result;
            SendResponse(pipeServer, xmlCommandParser);
        }

        public void SendResponse(PipeServer pipeServer, XMLCommandParser xmlCommandParser, bool result)
        {
            xmlCommandParser.Arguments["Result"] = result;
            SendResponse(pipeServer, xmlCommandParser);
        }

        /// <summary>
        /// Sends OnNotifyMessage with the notification for the action; result is the int answer.
        /// </summary>
        public bool SendNotifyCommand(PipeClient pipeClient, V4Action v4Action, NotificationID notificationID, ref int result)
        {
            XMLCommandParser xmlCommandParser = new XMLCommandParser();
            InitXmlCommandParser(xmlCommandParser, v4Action);
            xmlCommandParser.CommandName = "OnNotifyMessage";
            xmlCommandParser.Arguments.Add("NotificationID", (int)notificationID);
            if (!ExecuteCommand(pipeClient, xmlCommandParser))
            {
                return false;
            }
            result = (int)xmlCommandParser.Arguments["Result"];
            return true;
        }
    }
}
