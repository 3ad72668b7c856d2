/*
 * Prints through the printer library into printer.txt in the device folder. It checks that density
 * and line spacing read back as set, and that a closed printer or a missing device folder stops
 * printing.
 */
using System.IO;
using Xunit;
using Cydevik.SELVEMEX.Printer;

namespace LibraryTests
{
    public class PrinterTests : DeviceFolder
    {
        [Fact]
        public void PrintsTextWithTheDensityAndLineSpacingItWasGiven()
        {
            Printer printer = new Printer();
            Assert.True(printer.Open(0));
            Assert.True(printer.SetDensity(Printer.DENSITY_MAX));
            Assert.True(printer.SetLineSpacing(Printer.LINESPACING_MAX));
            uint density = 0, lineSpacing = 0;
            Assert.True(printer.GetDensity(ref density));
            Assert.True(printer.GetLineSpacing(ref lineSpacing));
            Assert.Equal(Printer.DENSITY_MAX, density);
            Assert.Equal(Printer.LINESPACING_MAX, lineSpacing);

            Assert.True(printer.PrintText("CYDEVIK YAZICI\nışğ", Printer.OPTION_DEFAULT));
            Assert.Equal(Printer.SUCCESS, printer.WaitUntilPrintEnd());
            Assert.True(printer.Close());

            // The printed text gains a trailing newline, and the Turkish letters come back
            // unchanged.
            Assert.Equal("CYDEVIK YAZICI\nışğ\n", File.ReadAllText(DeviceFile("printer.txt")));
        }

        [Fact]
        public void AClosedPrinterRefusesToPrint()
        {
            Printer printer = new Printer();
            Assert.True(printer.Open(0));
            Assert.True(printer.Close());

            Assert.False(printer.PrintText("TEST", Printer.OPTION_DEFAULT));
            Assert.Equal(Printer.ERROR_NOT_OPENED, printer.WaitUntilPrintEnd());
            // ReadAllText throws on a missing file, so this also expects Open to have left an
            // empty printer.txt.
            Assert.Equal("", File.ReadAllText(DeviceFile("printer.txt")));
        }

        [Fact]
        public void NoDeviceFolderMeansNoPrinter()
        {
            Directory.Delete(Device, true);
            Assert.False(new Printer().Open(0));
            // The folder is recreated so that DeviceFolder.Dispose can still delete it.
            Directory.CreateDirectory(Device);
        }
    }
}
