/*
 * Exercises the barcode scanner wrapper against scans that the test writes to barcode.txt in the
 * device folder. It covers parameter round trips and their reset, a block of setters, callback
 * delivery, polling once a client handle is set, and refusal once the scanner is closed. Scan
 * writes the data on the first line and the type byte as a decimal number on the second.
 */
using System;
using System.IO;
using System.Text;
using System.Threading;
using Xunit;
using Cydevik.SELVEMEX.Barcode;

namespace LibraryTests
{
    public class BarcodeTests : DeviceFolder
    {
        void Scan(string data, byte type)
        {
            File.WriteAllLines(DeviceFile("barcode.txt"), new[] { data, type.ToString() });
        }

        [Fact]
        public void ScansReachTheCallbackOrArePolledAndSettingsAreKept()
        {
            Barcode scanner = new Barcode();
            Assert.True(scanner.Open(true));
            byte value = 0;
            // After SetDefault the same parameter reads back 0, so the test expects the default to
            // replace the 5 set here.
            Assert.True(scanner.SetParameter(0x1C, 5, false));
            Assert.True(scanner.GetParameter(0x1C, ref value));
            Assert.Equal(5, value);
            Assert.True(scanner.SetParameterEx(0xF0, 0x2B, 9, true));
            Assert.True(scanner.GetParameterEx(0xF0, 0x2B, ref value));
            Assert.Equal(9, value);
            Assert.True(scanner.SetDefault());
            Assert.True(scanner.GetParameter(0x1C, ref value));
            Assert.Equal(0, value);
            // The && chain stops at the first call that returns false, so a failure here does not
            // say which setter refused.
            Assert.True(scanner.SetBeep((int)Barcode.DUR_SHORT, true, 1) && scanner.SetLED(true) && scanner.ScanEnable(true)
                && scanner.SetMode(true) && scanner.SetTrigger(true) && scanner.GetTriggerState() && scanner.SetLaserOnTime(3000)
                && scanner.SetPreamble("<") && scanner.SetPostamble(">") && scanner.SetPrefix("[") && scanner.SetSuffix("]")
                && scanner.SetOutputMode(false) && scanner.SetVolume(3) && scanner.SetVirtualWedge(false));
            scanner.SetVibrator(true);

            ManualResetEvent scanned = new ManualResetEvent(false);
            string data = null;
            byte type = 0;
            int args = 0;
            // The event lets the test wait for a callback that may arrive on another thread; the 3
            // given to SetCallbackFunc is expected back as the callback's third argument.
            Assert.True(scanner.SetCallbackFunc(delegate(string d, byte t, int a) { data = d; type = t; args = a; scanned.Set(); }, 3));
            Scan("8801234567893", Barcode.TYPE_EAN13);
            Assert.True(scanned.WaitOne(5000));
            Assert.Equal("8801234567893", data);
            Assert.Equal(Barcode.TYPE_EAN13, type);
            Assert.Equal(3, args);

            scanned.Reset();
            // With a client handle set, the test expects no callback within 200 ms and polls for
            // the scan instead; read is 7, the length of "CODE-39".
            Assert.True(scanner.SetClientHandle(new IntPtr(1)));
            Scan("CODE-39", Barcode.TYPE_CODE39);
            Assert.False(scanned.WaitOne(200));
            StringBuilder buf = new StringBuilder(1024);
            int read = 0;
            Assert.True(scanner.GetDecodeDataNType(buf, ref type, buf.Capacity, ref read));
            Assert.Equal("CODE-39", buf.ToString());
            Assert.Equal(Barcode.TYPE_CODE39, type);
            Assert.Equal(7, read);
            // GetDecodeDataNType already took the scan, so the test expects a second read to find
            // nothing.
            Assert.False(scanner.GetDecodeData(buf, buf.Capacity, ref read));

            // Releasing the handle and registering a new callback with argument 0 is expected to
            // bring back callback delivery.
            Assert.True(scanner.ReleaseClientHandle());
            Assert.True(scanner.SetCallbackFunc(delegate(string d, byte t, int a) { data = d; scanned.Set(); }, 0));
            Scan("12345", Barcode.TYPE_NOTAPPLICABLE);
            Assert.True(scanned.WaitOne(5000));
            Assert.Equal("12345", data);
            Assert.True(scanner.Close());
        }

        [Fact]
        public void AClosedScannerAnswersFalse()
        {
            Barcode scanner = new Barcode();
            Assert.True(scanner.Open(false));
            Assert.True(scanner.Close());
            Scan("12345", Barcode.TYPE_CODE128);
            StringBuilder buf = new StringBuilder(1024);
            int read = 0;
            byte value = 0;
            Assert.False(scanner.GetDecodeData(buf, buf.Capacity, ref read));
            Assert.False(scanner.GetParameter(0x1C, ref value));
            Assert.False(scanner.SetCallbackFunc(delegate(string d, byte t, int a) { }, 0));
            // The test expects a closed scanner to leave the scan file unconsumed.
            Assert.True(File.Exists(DeviceFile("barcode.txt")));
        }
    }
}
