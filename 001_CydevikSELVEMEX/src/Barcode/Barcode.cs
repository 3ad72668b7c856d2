/*
 * Wraps the barcode scanner API of bbappapi.dll, plus one vibrator call in bbsysapi.dll, behind an
 * object that owns a single native handle, where 0 means closed. Open stores the handle, and
 * IsOpened tests it. Most other methods first check IsOpened, then forward to the native function
 * and turn its status into a bool that is true only for 0; GetParameter differs. Decoded data
 * reaches the caller in one of three ways: by polling GetDecodeData or GetDecodeDataNType, through
 * a BarcodeThread worker started by SetCallbackFunc, or through a client window handle set with
 * SetClientHandle. Close, which the finalizer also runs, stops the worker, releases the client
 * handle and then closes the native handle.
 */
using System;
using System.Runtime.InteropServices;
using System.Text;
using System.Threading;

namespace Cydevik.SELVEMEX.Barcode
{
    public class Barcode
    {
        public const uint DUR_SHORT = 0;
        public const uint DUR_LONG = 1;
        public const uint DUR_FASTWARBLE = 2;
        public const uint DUR_SLOWWARBLE = 3;
        public const uint DUR_MIX1 = 4;
        public const uint DUR_MIX2 = 5;
        public const uint DUR_MIX3 = 6;
        public const uint DUR_MIX4 = 7;


        /// <summary>
        /// Symbology codes. Each _2SUPP value is its base code plus 64 and each _5SUPP value its
        /// base code plus 128. For example, TYPE_UPCA 8 gives 72 and 136, and TYPE_UPCE1 16 gives
        /// 80 and 144.
        /// </summary>
        public const byte TYPE_NOTAPPLICABLE = 0;
        public const byte TYPE_CODE39 = 1;
        public const byte TYPE_CODABAR = 2;
        public const byte TYPE_CODE128 = 3;
        public const byte TYPE_DISCRETE2OF5 = 4;
        public const byte TYPE_IATA2OF5 = 5;
        public const byte TYPE_INTERLEAVED2OF5 = 6;
        public const byte TYPE_CODE93 = 7;
        public const byte TYPE_UPCA = 8;
        public const byte TYPE_UPCA_2SUPP = 72;
        public const byte TYPE_UPCA_5SUPP = 136;
        public const byte TYPE_UPCE0 = 9;
        public const byte TYPE_UPCE0_2SUPP = 73;
        public const byte TYPE_UPCE0_5SUPP = 137;
        public const byte TYPE_EAN8 = 10;
        public const byte TYPE_EAN8_2SUPP = 74;
        public const byte TYPE_EAN8_5SUPP = 138;
        public const byte TYPE_EAN13 = 11;
        public const byte TYPE_EAN13_2SUPP = 75;
        public const byte TYPE_EAN13_5SUPP = 139;
        public const byte TYPE_MSIPLESSEY = 14;
        public const byte TYPE_EAN128 = 15;
        public const byte TYPE_UPCE1 = 16;
        public const byte TYPE_UPCE1_2SUPP = 80;
        public const byte TYPE_UPCE1_5SUPP = 144;
        public const byte TYPE_TRIOPTIC_CODE39 = 21;
        public const byte TYPE_BOOKLAND_EAN = 22;
        public const byte TYPE_COUPON_CODE = 23;
        public const byte TYPE_PDF417 = 17;

        /// <summary>
        /// Status codes, with SC_SUCCESS as 0. The wrappers below compare native results against
        /// the literal 0 and return bool, so these values are not handed back to callers.
        /// </summary>
        public const uint SC_SUCCESS = 0;
        public const uint SC_ERR_NORMAL = 1;
        public const uint SC_ERR_SERIALPORT = 2;
        public const uint SC_ERR_POWERMODE = 3;
        public const uint SC_ERR_SCANENABLE = 4;
        public const uint SC_ERR_SCANDISABLE = 5;
        public const uint SC_ERR_STARTDECODE = 6;
        public const uint SC_ERR_STOPDECODE = 7;
        public const uint SC_ERR_PARAMREQUEST = 8;
        public const uint SC_ERR_PARAMSEND = 9;
        public const uint SC_ERR_PARAMDEFAULTS = 10;
        public const uint SC_ERR_LED = 11;
        public const uint SC_ERR_BEEP = 12;
        public const uint SC_ERR_SENDPACKET = 13;
        public const uint SC_ERR_AIM = 14;
        public const uint SC_ERR_NOBUFFER = 15;
        public const uint SC_ERR_SCANCLOSE = 16;
        public const uint SC_ERR_TOOBIGSIZE = 17;
        public const uint SC_ERR_NOPARAMVALUE = 18;
        public const uint SC_ERR_NOHANDLEGRABBER = 19;

        /// <summary>
        /// The one status value GetParameter tests for; 87 is the Win32 ERROR_INVALID_PARAMETER
        /// code.
        /// </summary>
        public const uint ERROR_INVALID_PARAMETER = 87;

        /// <summary>
        /// BBBarcodeOpen returns the handle that every other barcode call takes, and IsOpened
        /// treats 0 as a failed open. The other imports return a status, and the wrappers treat 0
        /// as success.
        /// </summary>
        [DllImport("bbappapi.dll", EntryPoint = "BBBarcodeOpen")]
        static extern Int32 _BBBarcodeOpen(bool enableTrigger);

        [DllImport("bbappapi.dll", EntryPoint = "BBBarcodeClose")]
        static extern Int32 _BBBarcodeClose(Int32 barcodeHandle);

        /// <summary>
        /// The StringBuilder is marshaled as a writable character buffer, and bufSize tells the
        /// native side how much it may fill, so the builder needs at least that capacity. readSize
        /// comes back by reference.
        /// </summary>
        [DllImport("bbappapi.dll", EntryPoint = "BBBarcodeGetDecodeData")]
        static extern Int32 _BBBarcodeGetDecodeData(Int32 barcodeHandle, StringBuilder buffer, Int32 bufSize, ref Int32 readSize);

        [DllImport("bbappapi.dll", EntryPoint = "BBBarcodeGetDecodeDataNType")]
        static extern Int32 _BBBarcodeGetDecodeDataNType(Int32 barcodeHandle, StringBuilder buffer, ref byte type, Int32 bufSize, ref Int32 readSize);

        [DllImport("bbappapi.dll", EntryPoint = "BBBarcodeGetParameter")]
        static extern Int32 _BBBarcodeGetParameter(Int32 barcodeHandle, byte paramCode, [In, Out] ref byte paramValue);

        [DllImport("bbappapi.dll", EntryPoint = "BBBarcodeSetParameter")]
        static extern Int32 _BBBarcodeSetParameter(Int32 barcodeHandle, byte paramCode, byte paramValue, bool permanent);

        [DllImport("bbappapi.dll", EntryPoint = "BBBarcodeGetParameterEx")]
        static extern Int32 _BBBarcodeGetParameterEx(Int32 barcodeHandle, byte paramCode, byte extraParamCode, [In, Out] ref byte paramValue);

        [DllImport("bbappapi.dll", EntryPoint = "BBBarcodeSetParameterEx")]
        static extern Int32 _BBBarcodeSetParameterEx(Int32 barcodeHandle, byte paramCode, byte extraParamCode, byte paramValue, bool permanent);

        [DllImport("bbappapi.dll", EntryPoint = "BBBarcodeSetClientHandle")]
        static extern Int32 _BBBarcodeSetClientHandle(Int32 barcodeHandle, IntPtr handle);

        [DllImport("bbappapi.dll", EntryPoint = "BBBarcodeReleaseClientHandle")]
        static extern Int32 _BBBarcodeReleaseClientHandle(Int32 barcodeHandle);

        [DllImport("bbappapi.dll", EntryPoint = "BBBarcodeSetDefault")]
        static extern Int32 _BBBarcodeSetDefault(Int32 barcodeHandle);

        [DllImport("bbappapi.dll", EntryPoint = "BBBarcodeSetBeep")]
        static extern Int32 _BBBarcodeSetBeep(Int32 barcodeHandle, Int32 duration, bool high, Int32 numOfBeep);

        [DllImport("bbappapi.dll", EntryPoint = "BBBarcodeSetLED")]
        static extern Int32 _BBBarcodeSetLED(Int32 barcodeHandle, bool on);

        [DllImport("bbappapi.dll", EntryPoint = "BBBarcodeScanEnable")]
        static extern Int32 _BBBarcodeScanEnable(Int32 barcodeHandle, bool enable);

        [DllImport("bbappapi.dll", EntryPoint = "BBBarcodeSetMode")]
        static extern Int32 _BBBarcodeSetMode(Int32 barcodeHandle, bool mode);

        /// <summary>
        /// Declared public, like several externs after it, so code outside this class can call it
        /// directly with any handle and bypass the IsOpened check the wrappers apply.
        /// </summary>
        [DllImport("bbappapi.dll", EntryPoint = "BBBarcodeSetTrigger")]
        public static extern Int32 _BBBarcodeSetTrigger(Int32 barcodeHandle, bool enable);

        [DllImport("bbappapi.dll", EntryPoint = "BBBarcodeGetTriggerState")]
        static extern Int32 _BBBarcodeGetTriggerState(Int32 barcodeHandle);


        [DllImport("bbappapi.dll", EntryPoint = "BBBarcodeSetLaserOnTime")]
        public static extern Int32 _BBBarcodeSetLaserOnTime(Int32 barcodeHandle, Int32 dMillisecond);


        [DllImport("bbappapi.dll", EntryPoint = "BBBarcodeSetPreamble")]
        public static extern Int32 _BBBarcodeSetPreamble(Int32 barcodeHandle, string preamble);

        [DllImport("bbappapi.dll", EntryPoint = "BBBarcodeSetPostamble")]
        public static extern Int32 _BBBarcodeSetPostamble(Int32 barcodeHandle, string postamble);

        [DllImport("bbappapi.dll", EntryPoint = "BBBarcodeSetPrefix")]
        public static extern Int32 _BBBarcodeSetPrefix(Int32 barcodeHandle, string prefix);

        [DllImport("bbappapi.dll", EntryPoint = "BBBarcodeSetSuffix")]
        public static extern Int32 _BBBarcodeSetSuffix(Int32 barcodeHandle, string suffix);

        [DllImport("bbappapi.dll", EntryPoint = "BBBarcodeSetOutputMode")]
        public static extern Int32 _BBBarcodeSetOutputMode(Int32 barcodeHandl, bool useClipBoard);

        [DllImport("bbappapi.dll", EntryPoint = "BBBarcodeSetVolume")]
        public static extern Int32 _BBBarcodeSetVolume(Int32 barcodeHandle, Int32 volume);

        [DllImport("bbappapi.dll", EntryPoint = "BBBarcodeSetVirtualWedge")]
        public static extern Int32 _BBBarcodeSetVirtualWedge(Int32 barcodeHandle, bool useVirtualWedge);


        /// <summary>
        /// Takes no scanner handle, so SetVibrator works whether or not the scanner is open.
        /// </summary>
        [DllImport("bbsysapi.dll", EntryPoint = "BBCDMAMotor")]
        public static extern Int32 _BBCDMAMotor(bool bOn);



        /// <summary>
        /// Native scanner handle; 0 means closed, and Open, Close and IsOpened all rely on that.
        /// </summary>
        private Int32  m_nBarcodeHandle;
        /// <summary>
        /// True from SetCallbackFunc until StopThread. While it is set, m_threadHandler refers to
        /// the running worker, which StopThread relies on.
        /// </summary>
        private bool m_bThreadIsRunning;
        /// <summary>
        /// True while a client window handle is registered. SetCallbackFunc and SetClientHandle
        /// each clear the other mode before starting their own, so this flag and m_bThreadIsRunning
        /// are not both true.
        /// </summary>
        private bool m_bHandleIsUsing;
        private  BarcodeThread m_threadHandler;

        public Barcode()
        {
            InitThis();
        }

        /// <summary>
        /// The finalizer runs Close, so an instance dropped without Close still signals its worker
        /// and closes the native handle when it is collected.
        /// </summary>
        ~Barcode()
        {
            Close();
        }

        private void InitThis()
        {
            m_nBarcodeHandle = 0;
            m_bThreadIsRunning = false;
            m_bHandleIsUsing = false;
        }

        /// <summary>
        /// Returns false when the scanner is already open, leaving the existing handle in place. It
        /// also returns false when the native open returns 0. enableTrigger goes straight to
        /// BBBarcodeOpen.
        /// </summary>
        public bool Open(bool enableTrigger)
        {
            if (IsOpened())
                return false;

            m_nBarcodeHandle = _BBBarcodeOpen(enableTrigger);
            if (!IsOpened())
                return false;

            return true;

        }

        public bool IsOpened() { return !(0 == m_nBarcodeHandle); }
        /// <summary>
        /// Pattern shared by most wrappers below: false when closed, false on any non-zero native
        /// status, true otherwise.
        /// </summary>
        public bool SetMode(bool mode) {
            if (!IsOpened())
                return false;

            if (0 != _BBBarcodeSetMode(m_nBarcodeHandle, mode))
                return false;

            return true;
        }
        public bool SetTrigger(bool enable)
        {

            if (!IsOpened())
                return false;

            if(0 != _BBBarcodeSetTrigger(m_nBarcodeHandle, enable))
                return false;

            return true;
        
        }
        /// <summary>
        /// Unlike the other wrappers, only a native status of 87 yields false. Any other status,
        /// zero or not, returns true.
        /// </summary>
        public bool GetParameter(byte paramCode, [In, Out] ref byte paramValue)
        {
            if (!IsOpened())
                return false;

            if (ERROR_INVALID_PARAMETER == _BBBarcodeGetParameter(m_nBarcodeHandle, paramCode, ref paramValue))
                return false;

            return true;
        }
        /// <summary>
        /// The Ex variant tests for any non-zero status instead and returns true only for 0.
        /// </summary>
        public bool GetParameterEx(byte paramCode, byte extraParamCode, [In, Out] ref byte paramValue)
        {
            if (!IsOpened())
                return false;

            if (0 != _BBBarcodeGetParameterEx(m_nBarcodeHandle, paramCode, extraParamCode, ref paramValue))
                return false;

            return true;

        
        }

        public bool SetParameter(byte paramCode, byte paramValue, bool permanent)
        {
            if (!IsOpened())
                return false;

            if (0 != _BBBarcodeSetParameter(m_nBarcodeHandle, paramCode, paramValue, permanent))
                return false;

            return true;
        }
        public bool SetParameterEx(byte paramCode, byte extraParamCode, byte paramValue, bool permanent)
        {
            if (!IsOpened())
                return false;

            if (0 != _BBBarcodeSetParameterEx(m_nBarcodeHandle, paramCode, extraParamCode, paramValue, permanent))
                return false;

            return true;
        }

        public bool SetDefault()
        {
            if (!IsOpened())
                return false;

            if (0 != _BBBarcodeSetDefault(m_nBarcodeHandle))
                return false;

            return true;
        }

        public bool ScanEnable(bool enable)
        {
            if (!IsOpened())
                return false;

            if (0 != _BBBarcodeScanEnable(m_nBarcodeHandle, enable))
                return false;

            return true;

        }

        public bool SetLED(bool on)
        {
            if (!IsOpened())
                return false;

            if (0 != _BBBarcodeSetLED(m_nBarcodeHandle, on))
                return false;

            return true;
        
        }
        
        public bool SetBeep(int duration, bool high, int numOfBeep)
        {
            if (!IsOpened())
                return false;

            if (0 != _BBBarcodeSetBeep(m_nBarcodeHandle, duration, high, numOfBeep))
                return false;

            return true;
        
        }

        /// <summary>
        /// Starts a worker that waits for reads and calls f with the decoded text, the type byte
        /// and args. If a worker is already running, it returns true without replacing it, so a
        /// different f or args is ignored while that worker runs. An active client handle is
        /// released first, and if that release fails, nothing is started.
        /// </summary>
        public bool SetCallbackFunc(BarcodeCallbackFunc f, int args)
        {
            if(!IsOpened())
                return false;

            if(m_bThreadIsRunning)
                return true;

            if(m_bHandleIsUsing && !ReleaseClientHandle())
                return false;

            m_threadHandler = new BarcodeThread(m_nBarcodeHandle, f, args);
            // A new Thread is a foreground thread by default, so it keeps the process running
            // until its loop flag is cleared and its current wait returns.
            Thread BarcodeThreadObj = new Thread(new ThreadStart(m_threadHandler.ThreadProc));
            // Set before Start, so the flag already reflects the worker by the time the thread
            // begins running.
            m_bThreadIsRunning = true;
            BarcodeThreadObj.Start();

            return true;
        }
        /// <summary>
        /// Switches delivery to a client window handle, stopping a running worker first. If a
        /// handle is already registered, it returns true without registering the new one.
        /// m_bHandleIsUsing is set only after the native call reports 0.
        /// </summary>
        public bool SetClientHandle(IntPtr clientHandle)
        {
            if(!IsOpened())
                return false;

            if(m_bHandleIsUsing)
                return true;

            if(m_bThreadIsRunning)
                StopThread();

            if( 0 != _BBBarcodeSetClientHandle(m_nBarcodeHandle, clientHandle))
                return false;

            m_bHandleIsUsing = true;
            return true;
        }

        public bool GetDecodeData(StringBuilder buf, int bufSize, ref int readSize)
        {
            if (!IsOpened())
                return false;

            if (0 != _BBBarcodeGetDecodeData(m_nBarcodeHandle, buf, bufSize, ref readSize))
                return false;

            return true;
        }

        /// <summary>
        /// type receives the symbology byte alongside the text, in the same numbering as the TYPE_
        /// constants.
        /// </summary>
        public bool GetDecodeDataNType(StringBuilder buf, ref byte type, int bufSize, ref int readSize)
        {
            if (!IsOpened())
                return false;

            if (0 != _BBBarcodeGetDecodeDataNType(m_nBarcodeHandle, buf, ref type, bufSize, ref readSize))
                return false;

            return true;
        
        }

        /// <summary>
        /// Neither checks IsOpened nor looks at the native result.
        /// </summary>
        public void SetVibrator(bool bOn)
        {
            if (bOn)
                _BBCDMAMotor(true);
            else
                _BBCDMAMotor(false);
        }

        /// <summary>
        /// Returns true when there is nothing to release. The flag stays set if the native release
        /// fails, so a later call, or Close, tries again.
        /// </summary>
        public bool ReleaseClientHandle()
        {
            if(!IsOpened())
                return false;

            if(!m_bHandleIsUsing)
                return true;

            if( 0 != _BBBarcodeReleaseClientHandle(m_nBarcodeHandle))
                return false;

            m_bHandleIsUsing = false;
            return true;            
        }
        /// <summary>
        /// Returns true only when the native call returns 0. A closed scanner also gives false, so
        /// the result alone does not tell these cases apart.
        /// </summary>
        public bool GetTriggerState()
        {
            if (!IsOpened())
                return false;

            if (0 != _BBBarcodeGetTriggerState(m_nBarcodeHandle))
                return false;

            return true;
        }
        public bool SetLaserOnTime(int dMillisecond)
        {
             if (!IsOpened())
                return false;

             if (0 != _BBBarcodeSetLaserOnTime(m_nBarcodeHandle, dMillisecond))
                return false;

             return true;

        }

        public bool SetPreamble(string preamble)
        {
            if (!IsOpened())
                return false;

            if(0 != _BBBarcodeSetPreamble(m_nBarcodeHandle, preamble))
                return false;

            return true;
        
        }

        public bool SetPostamble(string postamble)
        {
            if (!IsOpened())
                return false;

            if (0 != _BBBarcodeSetPostamble(m_nBarcodeHandle, postamble))
                return false;

            return true;
        }

        public bool SetPrefix(string prefix)
        {
            if (!IsOpened())
                return false;

            if (0 != _BBBarcodeSetPrefix(m_nBarcodeHandle, prefix))
                return false;

            return true;
        }

        public bool SetSuffix(string suffix)
        {
            if (!IsOpened())
                return false;

            if (0 != _BBBarcodeSetSuffix(m_nBarcodeHandle, suffix))
                return false;

            return true;
        }

        public bool SetOutputMode(bool useClipBoard)
        {
            if (!IsOpened())
                return false;

            if (0 != _BBBarcodeSetOutputMode(m_nBarcodeHandle,useClipBoard))
                return false;

            return true;
        }

        public bool SetVolume(int volume)
        {
            if (!IsOpened())
                return false;

            if (0 != _BBBarcodeSetVolume(m_nBarcodeHandle,volume))
                return false;

            return true;
        }

        public bool SetVirtualWedge(bool useVirtualWedge)
        {
            if (!IsOpened())
                return false;

            if (0 != _BBBarcodeSetVirtualWedge(m_nBarcodeHandle, useVirtualWedge))
                return false;

            return true;
        }

        /// <summary>
        /// Returns true when already closed, so repeated calls, including the finalizer's, do
        /// nothing. The worker is told to stop and the client handle is released first, and the
        /// release result is ignored. If the native close fails, the handle is kept and false is
        /// returned, so Close can be called again.
        /// </summary>
        public bool Close()
        {
            if (!IsOpened())
                return true;

            if (m_bThreadIsRunning)
                StopThread();

            if (m_bHandleIsUsing)
                ReleaseClientHandle();

            if (0 != _BBBarcodeClose(m_nBarcodeHandle))
                return false;

            m_nBarcodeHandle = 0;
            return true;
        }

        /// <summary>
        /// Only clears the worker's loop flag and returns without waiting. The worker leaves its
        /// loop after its current BBBarcodeWaitReading call returns, so one more callback can still
        /// arrive after this.
        /// </summary>
        private void StopThread()
        {
            m_threadHandler.Kill();
            m_bThreadIsRunning = false;
        
        }
    }
}
