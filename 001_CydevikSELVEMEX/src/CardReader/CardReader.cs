/*
 * Wraps a native card-reader library, where Open obtains a handle that the track queries and
 * asynchronous reading use and Close releases. A handle of zero means closed. Asynchronous reading
 * runs a CardreadThread's ThreadProc on its own thread, and m_bThreadIsRunning blocks a second
 * start. Close stops that thread before closing the handle.
 */
using System;
using System.Text;
using System.Threading;
using System.Runtime.InteropServices;


namespace Cydevik.SELVEMEX.CardReader
{
    public class CardReader
    {
        //Is Thread
        private Thread m_thread;
        //ThreadHandler
        private CardreadThread m_threadHandler;
        //Handle
        private uint m_nCardReaderHandle;
        private Boolean m_bThreadIsRunning;

        //CardReader Module API
        [DllImport("bbappapi.dll")]
        private static extern UInt32 BBCardReaderOpen(UInt32 reserved);
        [DllImport("bbappapi.dll")]
        private static extern Int32 BBCardReaderGetReadTrack(UInt32 cardreaderHandle, ref UInt32 readTrack);
        [DllImport("bbappapi.dll")]
        private static extern UInt32 BBCardReaderReadCardData(UInt32 cardreaderHandle, UInt32 track, StringBuilder buffer, ref Int32 bufferSize);
        [DllImport("bbappapi.dll")]
        private static extern Int32 BBCardReaderClose(UInt32 cardreaderHandle);
        [DllImport("bbappapi.dll")]
        private static extern UInt32 BBCardReaderStopAsyncReadData(UInt32 cardreaderHandle);

        public const UInt32 SUCCESS = 0;

        public CardReader()
        {
            Init();
        }

        /// <summary>
        /// The finalizer calls Close, so collecting the object stops a running worker and releases
        /// an open handle.
        /// </summary>
        ~CardReader()
        {
            Close();
        }

        private void Init()
        {
            m_threadHandler = null;
            m_nCardReaderHandle = 0;
            m_bThreadIsRunning = false;
        }

        /// <summary>
        /// Returns true at once if a handle is already held. The reserved argument is not
        /// forwarded, because zero is passed to BBCardReaderOpen, and a returned handle of zero
        /// means failure.
        /// </summary>
        public Boolean Open(Int32 reserved)
        {
            //Is Already Open
            if (IsOpened()) return true;
            //BBCardReaderOpen
            m_nCardReaderHandle = BBCardReaderOpen(0);
            //Failed Check
            if (!IsOpened()) return false;
            //Success
            return true;
        }

        public Boolean IsOpened()
        {
            if (m_nCardReaderHandle == 0) return false;
            else return true;
        }

        /// <summary>
        /// A call while the worker runs is ignored. The flag is set before Start so that Close sees
        /// the worker as running.
        /// </summary>
        public void StartAsyncReadData(CardReaderCallbackFunc f, UInt32 args)
        {
            if (m_bThreadIsRunning) return;
            
            m_threadHandler = new CardreadThread(m_nCardReaderHandle, f, args);
            m_thread = new Thread(new ThreadStart(m_threadHandler.ThreadProc));
            m_bThreadIsRunning = true;
            m_thread.Start();
        }


        /// <summary>
        /// Tells the thread handler to stop, clears the flag, then asks the native library to end
        /// its pending asynchronous read.
        /// </summary>
        public void StopAsyncReadData()
        {
            m_threadHandler.Kill();
            m_bThreadIsRunning = false;
            BBCardReaderStopAsyncReadData(m_nCardReaderHandle);
        }


        public Boolean GetReadTrack(ref UInt32 readTrack)
        {
            if (!IsOpened()) return false;
            if (BBCardReaderGetReadTrack(m_nCardReaderHandle, ref readTrack) != 0) return false;
            return true;
        }

        public Boolean GetTrackData(UInt32 track, StringBuilder buf, ref Int32 bufSize)
        {
            if (!IsOpened()) return false;
            if (BBCardReaderReadCardData(m_nCardReaderHandle, track, buf, ref bufSize) != 0) return false;
            return true;
        }

        /// <summary>
        /// If the native close fails, the handle is kept, so IsOpened stays true and Close can be
        /// called again.
        /// </summary>
        public Boolean Close()
        {
            if(m_bThreadIsRunning) StopAsyncReadData();
            //Is Already Close
            if (!IsOpened()) return true;
            //BBCardReaderClose
            if (BBCardReaderClose(m_nCardReaderHandle) != 0) return false;
            //Success
            m_nCardReaderHandle = 0;
            return true;
        }
    }
}
