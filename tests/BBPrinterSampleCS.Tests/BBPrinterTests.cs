/*
 * Drives the BBPrinter sample form by control name, clicking its buttons and picking combo-box
 * entries, then checks the text of the lbState label and what was printed into printer.txt in the
 * test's device folder. Every test goes through Open first, which asserts the open label so that a
 * later failure is not mistaken for a failed open. On disposal the printer is closed from the
 * form, then the form is disposed, and only then does DeviceFolder delete the folder.
 */
using System;
using System.IO;
using System.Windows.Forms;
using Xunit;
using LibraryTests;

namespace BBPrinterSampleCS.Tests
{
    /// <summary>
    /// Each job through the sample's own window, under Xvfb, with the device stand-in printing to
    /// printer.txt.
    /// </summary>
    public class BBPrinterTests : DeviceFolder
    {
        readonly BBPrinter form = new BBPrinter();

        public BBPrinterTests() { form.Show(); }

        /// <summary>
        /// The control is looked up by its Name, so a missing or differently typed control throws
        /// here instead of failing an assertion.
        /// </summary>
        void Click(string button) { ((Button)form.Controls[button]).PerformClick(); }
        void Choose(string comboBox, int index) { ((ComboBox)form.Controls[comboBox]).SelectedIndex = index; }
        string State { get { return form.Controls["lbState"].Text; } }
        string Printed { get { return File.ReadAllText(DeviceFile("printer.txt")); } }

        void Open()
        {
            Click("btOpen");
            Assert.Equal("[ Printer Open ]", State);
        }

        /// <summary>
        /// The order matters: the printer is closed while the form still exists, and the folder is
        /// removed last.
        /// </summary>
        public override void Dispose()
        {
            Click("btClose");
            form.Dispose();
            base.Dispose();
        }

        [Fact]
        public void PrinterOpenAndClose()
        {
            Open();
            Click("btClose");
            Assert.Equal("[ Printer Close ]", State);
            // Printing after a close is expected to report failure on the label, not to throw.
            Click("btTextPrint");
            Assert.Equal("[ Print Text Fail! ]", State);
        }

        [Fact]
        public void PrintText()
        {
            Open();
            Click("btTextPrint");
            Assert.Equal("[ Print Text ]", State);
            Assert.Equal("CYDEVIK PRINTER\nTEST\n", Printed);
        }

        [Fact]
        public void PrintBarcode()
        {
            Open();
            Click("btPrintBarcode");
            Assert.Equal("[ Print Barcode ]", State);
            Assert.Equal("[barcode 73: 0123456789]\n", Printed);
        }

        [Fact]
        public void PrintBitmapNeedsItsFile()
        {
            Open();
            Click("btPrintBMP");
            Assert.Equal("[ Print Bitmap Fail! ]", State);
            // The same button succeeds only once the bitmap exists in the device folder, and the
            // printed line names it by a rooted path.
            File.WriteAllBytes(DeviceFile("PrinterReceipt_logobw.bmp"), new byte[] { 0x42, 0x4D });
            Click("btPrintBMP");
            Assert.Equal("[ Print Bitmap ]", State);
            Assert.Equal("[bitmap \\PrinterReceipt_logobw.bmp]\n", Printed);
        }

        [Fact]
        public void UntilMark()
        {
            Open();
            Click("btUntilMark");
            Assert.Equal("[ Print Until Mark ]", State);
            Assert.Equal("[feed until mark]\n", Printed);
        }

        [Fact]
        public void SettingsShowWhatThePrinterHolds()
        {
            Open();
            // Setting SelectedIndex raises the selection handler, so each choice updates the label
            // at once; index 2 gives the maximum density and index 0 the minimum.
            Choose("cbDensity", 2);
            Assert.Equal("[ DENSITY MAX ]", State);
            Choose("cbDensity", 0);
            Assert.Equal("[ DENSITY MIN ]", State);
            Choose("cbSpacing", 2);
            Assert.Equal("[ LINESPACING MAX ]", State);
            Choose("cbPonttype", 1);
            Assert.Equal("[ FONT TYPE 40 ]", State);
            Choose("cbPontTypeEx", 2);
            Assert.Equal("[ FONT TYPE 32 ]", State);
        }

        [Fact]
        public void DCPrint()
        {
            // All five bitmaps must exist before the button is clicked, and the expected line
            // lists each one with its drawing position.
            for (int i = 1; i <= 5; i++)
                File.WriteAllBytes(DeviceFile(i + ".bmp"), new byte[] { 0x42, 0x4D });
            Open();
            Click("btDCPrint");
            Assert.Equal("[dc 384x384 font Times New Roman text \"This is Test Program For New Printer Function\" bitmaps"
                + " \\1.bmp@0,0 \\2.bmp@256,0 \\3.bmp@0,170 \\4.bmp@128,170 \\5.bmp@256,170]\n", Printed);
        }
    }
}
