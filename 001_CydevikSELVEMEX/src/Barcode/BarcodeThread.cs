/*
 * Polls the scanner for Barcode.SetCallbackFunc. ThreadProc waits on the shared native handle,
 * fetches the decoded text and symbology byte, and calls the stored callback with them and the
 * caller's args on this worker thread, until Kill clears m_bThisState.
 */
using System;
using System.Text;
using System.Threading;
using System.Runtime.InteropServices;

namespace Cydevik.SELVEMEX.Barcode
{
    public class BarcodeThread
    {
        [DllImport("bbappapi.dll", EntryPoint = "BBBarcodeWaitReading")]
        static extern Int32 BBBarcodeWaitReading(Int32 barcodeHandle);

        [DllImport("bbappapi.dll", EntryPoint = "BBBarcodeGetDecodeDataNType")]
        static extern Int32 BBBarcodeGetDecodeDataNType(Int32 barcodeHandle, StringBuilder buffer, ref byte type, Int32 bufSize, ref Int32 readSize);

        /// <summary>
        /// Read at the top of every loop pass; Kill sets it false.
        /// </summary>
        public bool m_bThisState;
        private int m_nHandle;
        private BarcodeCallbackFunc m_callback;
        private int m_nArgs;
        public StringBuilder buf;
        public BarcodeThread(int barcodeHandle, BarcodeCallbackFunc func, int args)
        {
            m_nHandle = barcodeHandle;
            m_callback = func;
            m_nArgs = args;
            m_bThisState = true;            
        }
        public void Kill()
        {
            m_bThisState = false;
        }

        public void ThreadProc()
        {
            Int32 res = 0;
            
            while (m_bThisState)
            {
                res = BBBarcodeWaitReading(m_nHandle);
                if (res == 0)
                {
                    // Creates a new 1024-capacity builder for each read and passes its capacity as
                    // bufSize.
                    buf = new StringBuilder(1024);
                    Int32 readSize = 0;
                    byte type = 0;
                    res = BBBarcodeGetDecodeDataNType(m_nHandle, buf, ref type, buf.Capacity, ref readSize);
                    if (res != 0)
                    {                        
                        // A failed fetch skips the callback and goes straight back to waiting,
                        // without the 10 ms pause.
                        continue;
                    }
                    
                    m_callback(buf.ToString(), type, m_nArgs);
                }
                else
                    System.Threading.Thread.Sleep(10);
            }
        }
    }
}
