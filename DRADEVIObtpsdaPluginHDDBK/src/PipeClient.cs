using System.IO.Pipes;

namespace DRADEVIO.bt.psda.Plugin.HDDBK
{
    /// <summary>
    /// Sends commands to a <see cref="PipeServer"/>, one connection a command.
    /// </summary>
    public class PipeClient
    {
        private const int CONNECT_TIMEOUT = 5000;

        private readonly string m_PipeName;

        public PipeClient(string pipeName)
        {
            m_PipeName = pipeName;
        }

        /// <summary>
        /// Sends one command and waits for its answer; null when the server gave none.
        /// Throws TimeoutException when no server listens, IOException when the connection fails.
        /// </summary>
        public byte[] SendData(byte[] data)
        {
            using (NamedPipeClientStream stream = new NamedPipeClientStream(".", m_PipeName, PipeDirection.InOut))
            {
                stream.Connect(CONNECT_TIMEOUT);
                PipeServer.WriteData(stream, data);
                return PipeServer.ReadData(stream);
            }
        }
    }
}
