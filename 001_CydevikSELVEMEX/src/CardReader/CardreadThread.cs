/*
 * Polls the card reader for a caller-supplied callback. ThreadProc reads track 0 into a buffer and
 * calls the callback with args and the text whenever the read returns status 0. It sleeps 10 ms
 * after every attempt and stops once Kill clears m_bThisState.
 */
using System;
using System.Text;
using System.Threading;
using System.Runtime.InteropServices;

namespace Cydevik.SELVEMEX.CardReader
{
    public class CardreadThread
    {
        [DllImport("bbappapi.dll", EntryPoint = "BBCardReaderReadString")]
        static extern UInt32 _BBCardReaderReadString(UInt32 cardreaderHandle,
                                                            UInt32 track,
                                                            StringBuilder data);

        public bool m_bThisState;
        private UInt32 m_nHandle;
        private UInt32 m_nArgs;
        private CardReaderCallbackFunc m_callbackFunc;
        /// <summary>
        /// Leaves the flag false and the handle 0, so ThreadProc on an instance built this way
        /// returns at once.
        /// </summary>
        public CardreadThread()
        {
            m_bThisState = false;
        }
        public CardreadThread( UInt32 cardreaderHandle,
                                CardReaderCallbackFunc callback,
                                UInt32 args) 
        {
            m_nHandle = cardreaderHandle;
            m_callbackFunc = callback;
            m_nArgs = args;
            m_bThisState = true;            
        }
        public void Kill()
        {
            m_bThisState = false;
        }

        public void ThreadProc()
        {
            UInt32 res = 0;
            // One 1024-capacity builder is reused for every read.
            StringBuilder buf = new StringBuilder(1024);

            while (m_bThisState)
            {
                res = _BBCardReaderReadString(m_nHandle,0, buf);
                if (res == 0)
                {
                    m_callbackFunc(m_nArgs,buf.ToString());
                }
                // The pause follows both successful and failed reads.
                System.Threading.Thread.Sleep(10);
            }
        }
    }
}
