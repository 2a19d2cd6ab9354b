using System;
using System.Diagnostics;
using System.IO;
using System.IO.Pipes;
using System.Threading;

namespace DRADEVIO.bt.psda.Plugin.HDDBK
{
    /// <summary>
    /// The data of one command that a <see cref="PipeServer"/> received.
    /// </summary>
    public class RecvEventArgs : EventArgs
    {
        public RecvEventArgs(Stream dataStream)
        {
            DataStream = dataStream;
        }

        public Stream DataStream { get; private set; }
    }

    /// <summary>
    /// Listens on a named pipe on its own receive thread. Each connection carries one command:
    /// OnRecv is raised with it, and an answer given with SendData during the event goes back on
    /// the same connection. The connection is then closed, so a command left unanswered gives
    /// the client no answer rather than a wait.
    /// </summary>
    public class PipeServer
    {
        private readonly string m_PipeName;
        private NamedPipeServerStream m_Stream;
        private Thread m_RecvThread;
        private volatile bool m_bStop;

        public event EventHandler<RecvEventArgs> OnRecv;

        public PipeServer(string pipeName)
        {
            m_PipeName = pipeName;
        }

        public void StartRecvThread()
        {
            m_Stream = new NamedPipeServerStream(m_PipeName, PipeDirection.InOut, 1);
            m_RecvThread = new Thread(RecvThread);
            m_RecvThread.IsBackground = true;
            m_RecvThread.Start();
        }

        /// <summary>
        /// Ends the receive thread. From an OnRecv handler, the thread ends when the handler returns.
        /// </summary>
        public void StopRecvThread()
        {
            m_bStop = true;
            if (Thread.CurrentThread == m_RecvThread)
            {
                return;
            }
            // A connection of its own wakes the thread from waiting for one.
            try
            {
                using (NamedPipeClientStream wake = new NamedPipeClientStream(".", m_PipeName, PipeDirection.InOut))
                {
                    wake.Connect(1000);
                }
            }
            catch (Exception ex)
            {
                Trace.WriteLine(ex);
            }
            m_RecvThread.Join();
        }

        /// <summary>
        /// Answers the command being received.
        /// </summary>
        public void SendData(byte[] data)
        {
            WriteData(m_Stream, data);
        }

        private void RecvThread()
        {
            using (m_Stream)
            {
                while (!m_bStop)
                {
                    m_Stream.WaitForConnection();
                    try
                    {
                        byte[] data = ReadData(m_Stream);
                        EventHandler<RecvEventArgs> handler = OnRecv;
                        if (data != null && !m_bStop && handler != null)
                        {
                            handler(this, new RecvEventArgs(new MemoryStream(data)));
                        }
                    }
                    catch (Exception ex)
                    {
                        // A failed command must not end the server.
                        Trace.WriteLine(ex);
                    }
                    m_Stream.Disconnect();
                }
            }
        }

        /// <summary>
        /// Writes one block: its length (4 bytes, little-endian), then its bytes.
        /// </summary>
        internal static void WriteData(Stream stream, byte[] data)
        {
            stream.Write(BitConverter.GetBytes(data.Length), 0, 4);
            stream.Write(data, 0, data.Length);
            stream.Flush();
        }

        /// <summary>
        /// Reads one block that WriteData wrote; null when the other end closed first.
        /// </summary>
        internal static byte[] ReadData(Stream stream)
        {
            byte[] length = ReadFully(stream, 4);
            return length == null ? null : ReadFully(stream, BitConverter.ToInt32(length, 0));
        }

        private static byte[] ReadFully(Stream stream, int count)
        {
            byte[] buffer = new byte[count];
            int offset = 0;
            while (offset < count)
            {
                int read = stream.Read(buffer, offset, count - offset);
                if (read <= 0)
                {
                    return null;
                }
                offset += read;
            }
            return buffer;
        }
    }
}
