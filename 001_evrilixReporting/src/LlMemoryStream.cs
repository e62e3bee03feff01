/*
 * Adapts an ILlStream to the System.IO stream API: each read or write copies through a freshly
 * allocated unmanaged buffer of count bytes, calls the interface, turns a failing HRESULT into an
 * exception, then frees the buffer. Seeking is reported as unsupported.
 */
using evrilix.Reporting.DesignerExtensions;
using System;
using System.Runtime.InteropServices;

namespace evrilix.Reporting
{
    class LlMemoryStream : System.IO.MemoryStream
    {
        private ILlStream _LlStream;
        private LlMemoryStream()
        {

        }
        public LlMemoryStream(ILlStream llStream)
        {
            this._LlStream = llStream;
        }

        public override bool CanSeek => false;

        public override int Read(byte[] buffer, int offset, int count)
        {
            IntPtr ptRead = Marshal.AllocHGlobal(count);
            int iRead;
            Marshal.ThrowExceptionForHR(_LlStream.Read(ptRead, count, out iRead));
            // Only iRead bytes are copied back and returned, which can be fewer than count; zero
            // means nothing more was read.
            Marshal.Copy(ptRead, buffer, offset, iRead);
            Marshal.FreeHGlobal(ptRead);
            return iRead;
        }
        public override int ReadByte()
        {
            byte[] b = new byte[1];
            int iRead = this.Read(b, 0, 1);
            // A zero-byte read maps to -1, the Stream convention for end of stream.
            if (iRead > 0)
            {
                return b[0];
            }
            else { return -1; }
        }

        public override void Write(byte[] buffer, int offset, int count)
        {
            IntPtr ptWrite = Marshal.AllocHGlobal(count);
            Marshal.Copy(buffer, offset, ptWrite, count);
            int iWritten;
            
            Marshal.ThrowExceptionForHR(_LlStream.Write(ptWrite, count, out iWritten));
            Marshal.FreeHGlobal(ptWrite);
        }

        public override void WriteByte(byte value)
        {
            byte[] b = new byte[]{value};
            this.Write(b, 0, 1);
        }
    }
}
