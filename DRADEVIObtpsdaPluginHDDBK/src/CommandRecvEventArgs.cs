using System;

namespace DRADEVIO.bt.psda.Plugin.HDDBK
{
    /// <summary>
    /// Handles a command that the viewer sent to the plug-in.
    /// </summary>
    public delegate void OnCommandRecvEventHandler(object sender, CommandRecvEventArgs args);

    /// <summary>
    /// A command from the viewer, with the helper and the pipe server to answer it through.
    /// </summary>
    public class CommandRecvEventArgs : EventArgs
    {
        public CommandRecvEventArgs(V4CommandHelper v4CommandHelper, XMLCommandParser xmlCommandParser, PipeServer pipeServer)
        {
            V4CommandHelper = v4CommandHelper;
            XMLCommandParser = xmlCommandParser;
            PipeServer = pipeServer;
        }

        public V4CommandHelper V4CommandHelper { get; private set; }

        public XMLCommandParser XMLCommandParser { get; private set; }

        public PipeServer PipeServer { get; private set; }
    }
}
