/*
 * Feeds a two-track swipe through card.txt in the device folder. The test checks that the async
 * callback receives its argument and the tracks joined by a newline, that the file is consumed,
 * and that the tracks can still be read afterwards; with no file no callback comes, and a closed
 * reader refuses reads.
 */
using System.IO;
using System.Text;
using System.Threading;
using Xunit;
using Cydevik.SELVEMEX.CardReader;

namespace LibraryTests
{
    public class CardReaderTests : DeviceFolder
    {
        [Fact]
        public void ASwipeReachesTheCallbackAndItsTracksStayReadable()
        {
            File.WriteAllLines(DeviceFile("card.txt"), new[] { "%B4543123412341234^TEST/CARD^0912?", ";4543123412341234=0912?" });
            CardReader reader = new CardReader();
            Assert.True(reader.Open(0));
            ManualResetEvent swiped = new ManualResetEvent(false);
            string data = null;
            uint arg = 0;
            reader.StartAsyncReadData(delegate(uint a, string d) { arg = a; data = d; swiped.Set(); }, 7);

            Assert.True(swiped.WaitOne(5000));
            Assert.Equal(7u, arg);
            Assert.Equal("%B4543123412341234^TEST/CARD^0912?\n;4543123412341234=0912?", data);
            // The test expects the reader to delete card.txt once it has read it.
            Assert.False(File.Exists(DeviceFile("card.txt")));
            StringBuilder track = new StringBuilder(1024);
            // size passes in the buffer's capacity, 1024.
            int size = 1024;
            // Track 2 is the second line written to card.txt.
            Assert.True(reader.GetTrackData(2, track, ref size));
            Assert.Equal(";4543123412341234=0912?", track.ToString());
            uint read = 0;
            Assert.True(reader.GetReadTrack(ref read));
            Assert.Equal(3u, read);

            reader.StopAsyncReadData();
            Assert.True(reader.Close());
        }

        [Fact]
        public void NoSwipeGivesNoCallbackAndAClosedReaderAnswersFalse()
        {
            CardReader reader = new CardReader();
            Assert.True(reader.Open(0));
            ManualResetEvent swiped = new ManualResetEvent(false);
            reader.StartAsyncReadData(delegate(uint a, string d) { swiped.Set(); }, 0);
            // With no card.txt, the callback must stay silent for 300 ms.
            Assert.False(swiped.WaitOne(300));
            Assert.True(reader.Close());

            StringBuilder track = new StringBuilder(1024);
            int size = 1024;
            uint read = 0;
            Assert.False(reader.GetTrackData(1, track, ref size));
            Assert.False(reader.GetReadTrack(ref read));
        }
    }
}
