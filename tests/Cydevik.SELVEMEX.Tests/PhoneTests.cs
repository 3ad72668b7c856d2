/*
 * Checks the phone wrapper: a call's traffic state, DTMF and hang-up, an SMS written to
 * sms-out.txt, incoming messages taken in order from sms-in.txt in the device folder, and volume,
 * number and IMSI settings read back. The second test shows that new-message and old-message reads
 * stop after the last message, and that a closed phone returns false or 0.
 */
using System;
using System.IO;
using System.Text;
using Xunit;
using Cydevik.SELVEMEX.Phone;

namespace LibraryTests
{
    public class PhoneTests : DeviceFolder
    {
        static Phone OpenPhone()
        {
            Phone phone = new Phone();
            uint result = 0;
            // The test treats any nonzero return from Open as success.
            Assert.NotEqual(0u, phone.Open(0, 0, 0, ref result, 0));
            return phone;
        }

        [Fact]
        public void ACallAnSmsSentAndReadAndSettingsReadBack()
        {
            // Each line holds a sender and a message separated by a tab; the non-ASCII text checks
            // that it survives the round trip.
            File.WriteAllLines(DeviceFile("sms-in.txt"), new[] { "05321234567\tMerhaba dünya", "05329876543\tİkinci" });
            Phone phone = OpenPhone();
            uint rssi = 0, count = 0, unread = 0, volume = 0;
            bool traffic = false;
            Assert.True(phone.CallUp("05551112233"));
            Assert.True(phone.IsTraffic(ref rssi, ref traffic));
            Assert.True(traffic);
            Assert.True(phone.SendDTMF("12#"));
            Assert.True(phone.HangUp());
            Assert.True(phone.IsTraffic(ref rssi, ref traffic));
            Assert.False(traffic);

            Assert.True(phone.SendSMS("05551112233", "05320000000", "Selam", 0));
            // The sent message appears as the destination number, a tab and the text; the callback
            // number is not written.
            Assert.Equal("05551112233\tSelam\n", File.ReadAllText(DeviceFile("sms-out.txt")));
            SYSTEMTIME time = new SYSTEMTIME();
            StringBuilder callback = new StringBuilder(32), message = new StringBuilder(160), sender = new StringBuilder(32);
            Assert.True(phone.ReadNewSMS(time, callback, 32, message, 160));
            Assert.Equal("05321234567", callback.ToString());
            Assert.Equal("Merhaba dünya", message.ToString());
            // The test expects the message time to come from the file's last write time and checks
            // only the year.
            Assert.Equal(File.GetLastWriteTime(DeviceFile("sms-in.txt")).Year, time.wYear);
            Assert.True(phone.GetSender(sender, 32));
            Assert.Equal("05321234567", sender.ToString());
            Assert.True(phone.GetRcvMsgCount(ref count, ref unread));
            // There are two messages in the file and one has been read, so one stays unread.
            Assert.Equal(2u, count);
            Assert.Equal(1u, unread);

            Assert.True(phone.SetVolume(5));
            Assert.True(phone.GetVolume(ref volume));
            Assert.Equal(5u, volume);
            Assert.True(phone.SetNAM(1));
            Assert.True(phone.SetMDN("05320001122", 1));
            char[] number = new char[32];
            Assert.True(phone.GetPhoneNumber(number, 32));
            // The unused end of the char array stays '\0', which is trimmed before comparing.
            Assert.Equal("05320001122", new string(number).TrimEnd('\0'));
            StringBuilder mdn = new StringBuilder(16), msin = new StringBuilder(16), mcc = new StringBuilder(4), mnc = new StringBuilder(4);
            Assert.True(phone.GetMDN(mdn, 16, 1));
            Assert.Equal("05320001122", mdn.ToString());
            Assert.True(phone.SetIMSI("05320001122", "1234567890", "286", "01"));
            Assert.True(phone.GetIMSI(mdn, 16, msin, 16, mcc, 4, mnc, 4));
            // mdn is reused as the first output; only MSIN, MCC and MNC are compared, joined by
            // spaces into one assertion.
            Assert.Equal("1234567890 286 01", msin + " " + mcc + " " + mnc);
            Assert.True(phone.Close());
        }

        [Fact]
        public void AClosedPhoneAnswersFalseAndNoMessageIsReadPastTheLast()
        {
            File.WriteAllLines(DeviceFile("sms-in.txt"), new[] { "05321234567\tMerhaba" });
            Phone phone = OpenPhone();
            SYSTEMTIME time = new SYSTEMTIME();
            StringBuilder callback = new StringBuilder(32), message = new StringBuilder(160);
            Assert.True(phone.ReadNewSMS(time, callback, 32, message, 160));
            Assert.False(phone.ReadNewSMS(time, callback, 32, message, 160));
            Assert.True(phone.ReadOldSMS(0, time, callback, 32, message, 160));
            // Index 1 is past the only message in the file.
            Assert.False(phone.ReadOldSMS(1, time, callback, 32, message, 160));
            Assert.True(phone.Close());

            Assert.False(phone.CallUp("05551112233"));
            Assert.False(phone.GetTime(time));
            Assert.Equal(0u, phone.GetServiceProvider());
        }
    }
}
