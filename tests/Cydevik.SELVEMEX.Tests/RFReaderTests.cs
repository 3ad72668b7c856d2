/*
 * Runs a contactless reader session: RF on, ISO 14443 A request, anticollision and select, Mifare
 * authenticate, then write, read and value add on a block, then an ISO 14443 B request, attrib and
 * halt. It also checks that an unopened reader returns false. Each test body runs inside
 * WithoutMessageBox.
 */
using System;
using System.Threading;
using Xunit;
using Cydevik.SELVEMEX.RFReader;

namespace LibraryTests
{
    public class RFReaderTests
    {
        /// <summary>Runs the job on its own thread, so that a message box it shows fails the test instead of blocking it.</summary>
        static void WithoutMessageBox(ThreadStart job)
        {
            Exception error = null;
            // Exceptions, failed assertions included, are caught on the worker thread and rethrown
            // on the test thread after the join, so xUnit sees them.
            Thread thread = new Thread(delegate() { try { job(); } catch (Exception e) { error = e; } });
            // A background thread does not keep the process alive if the job stays blocked past
            // the timeout.
            thread.IsBackground = true;
            thread.Start();
            Assert.True(thread.Join(10000), "a message box stopped the job");
            if (error != null) throw error;
        }

        [Fact]
        public void SelectsTheCardAuthenticatesAndWritesReadsAndAddsToABlock()
        {
            WithoutMessageBox(delegate()
            {
                RFReader reader = new RFReader();
                Assert.True(reader.Open());
                Assert.True(reader.RF_On());
                uint atqa = 0, collision = 1, sak = 0;
                byte[] serial = new byte[4];
                Assert.True(reader.ISO14443_A_Request_A(ref atqa));
                // The same serial array goes on to Select and is later compared with the type B
                // answer.
                Assert.True(reader.ISO14443_A_Anticollision(1, serial, ref collision));
                Assert.True(reader.ISO14443_A_Select(1, serial, ref sak));
                Assert.Equal(0x08u, sak);

                RFReader.BBRFReader_Mifare block = new RFReader.BBRFReader_Mifare();
                RFReader.BBRFReader_SW sw = new RFReader.BBRFReader_SW();
                // Authentication is done on block 4, while the writes and reads below use block 5
                // through the same struct.
                block.AddressBlock = 4;
                Assert.True(reader.Mifare_Authenticate(ref block, ref sw));
                Assert.Equal(0x90, sw.SW1);
                byte[] written = { 100, 0, 0, 0, 155, 255, 255, 255, 100, 0, 0, 0, 5, 250, 5, 250 };
                byte[] read = new byte[16];
                block.AddressBlock = 5;
                Assert.True(reader.Mifare_Write(ref block, written, ref sw));
                Assert.True(reader.Mifare_Read(ref block, read, ref sw));
                Assert.Equal(written, read);
                // The first four bytes written read as the little-endian Int32 100; after adding
                // 25 and calling Transfer, the test expects 100 + 25 = 125.
                Assert.True(reader.Mifare_AddValue(ref block, new byte[] { 25, 0, 0, 0 }, ref sw));
                Assert.True(reader.Mifare_Transfer(ref block, ref sw));
                Assert.True(reader.Mifare_Read(ref block, read, ref sw));
                Assert.Equal(125, BitConverter.ToInt32(read, 0));

                RFReader.BBRFReader_ATQBResponse atqb = new RFReader.BBRFReader_ATQBResponse();
                uint attrib = 0;
                Assert.True(reader.ISO14443_B_Request_B(0, 0, ref atqb));
                // The type B answer is expected to carry the same four serial bytes that
                // anticollision produced.
                Assert.Equal(serial, atqb.PICC);
                Assert.True(reader.ISO14443_B_Attrib(ref atqb, 1, new RFReader.BBRFReader_BitRate(), ref attrib));
                Assert.True(reader.ISO14443_B_Halt_B(ref atqb));
                // Halt is expected to leave PICC unchanged.
                Assert.Equal(serial, atqb.PICC);
                Assert.True(reader.RF_Off());
                Assert.True(reader.Close());
            });
        }

        [Fact]
        public void AClosedReaderAnswersFalse()
        {
            // This reader is never opened, so every call, Close included, must return false.
            WithoutMessageBox(delegate()
            {
                RFReader reader = new RFReader();
                RFReader.BBRFReader_Mifare block = new RFReader.BBRFReader_Mifare();
                RFReader.BBRFReader_SW sw = new RFReader.BBRFReader_SW();
                uint atqa = 0;
                Assert.False(reader.RF_Off());
                Assert.False(reader.ISO14443_A_Request_A(ref atqa));
                Assert.False(reader.Mifare_Read(ref block, new byte[16], ref sw));
                Assert.False(reader.Close());
            });
        }
    }
}
