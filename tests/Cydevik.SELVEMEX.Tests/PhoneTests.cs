using System;
using System.IO;
using Xunit;
using Cydevik.SELVEMEX.Phone;

namespace LibraryTests
{
    public class PhoneTests : DeviceFolder
    {
        /// <summary>The answer a getter wrote into a string given as its buffer.</summary>
        static string Answer(string buffer) { return buffer.Substring(0, buffer.IndexOf('\0')); }

        static Phone OpenPhone()
        {
            Phone phone = new Phone();
            uint result = 0;
            Assert.NotEqual(0u, phone.Open(0, 0, 0, ref result, 0));
            return phone;
        }

        [Fact]
        public void ACallAnSmsSentAndReadAndSettingsReadBack()
        {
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
            Assert.Equal("05551112233\tSelam\n", File.ReadAllText(DeviceFile("sms-out.txt")));
            SYSTEMTIME time = new SYSTEMTIME();
            string callback = new string('\0', 32), message = new string('\0', 160), sender = new string('\0', 32);
            Assert.True(phone.ReadNewSMS(time, callback, 32, message, 160));
            Assert.Equal("05321234567", Answer(callback));
            Assert.Equal("Merhaba dünya", Answer(message));
            Assert.Equal(File.GetLastWriteTime(DeviceFile("sms-in.txt")).Year, time.wYear);
            Assert.True(phone.GetSender(sender, 32));
            Assert.Equal("05321234567", Answer(sender));
            Assert.True(phone.GetRcvMsgCount(ref count, ref unread));
            Assert.Equal(2u, count);
            Assert.Equal(1u, unread);

            Assert.True(phone.SetVolume(5));
            Assert.True(phone.GetVolume(ref volume));
            Assert.Equal(5u, volume);
            Assert.True(phone.SetNAM(1));
            Assert.True(phone.SetMDN("05320001122", 1));
            char[] number = new char[32];
            Assert.True(phone.GetPhoneNumber(number, 32));
            Assert.Equal("05320001122", new string(number).TrimEnd('\0'));
            Assert.True(phone.Close());
        }

        [Fact]
        public void AClosedPhoneAnswersFalseAndNoMessageIsReadPastTheLast()
        {
            File.WriteAllLines(DeviceFile("sms-in.txt"), new[] { "05321234567\tMerhaba" });
            Phone phone = OpenPhone();
            SYSTEMTIME time = new SYSTEMTIME();
            string callback = new string('\0', 32), message = new string('\0', 160);
            Assert.True(phone.ReadNewSMS(time, callback, 32, message, 160));
            Assert.False(phone.ReadNewSMS(time, callback, 32, message, 160));
            Assert.True(phone.ReadOldSMS(0, time, callback, 32, message, 160));
            Assert.False(phone.ReadOldSMS(1, time, callback, 32, message, 160));
            Assert.True(phone.Close());

            Assert.False(phone.CallUp("05551112233"));
            Assert.False(phone.GetTime(time));
            Assert.Equal(0u, phone.GetServiceProvider());
        }
    }
}
