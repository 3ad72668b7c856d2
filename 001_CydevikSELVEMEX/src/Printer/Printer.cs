using System;
using System.Runtime.InteropServices;

using System.Windows.Forms;

[module: DefaultCharSet(CharSet.Unicode)]

namespace Cydevik.SELVEMEX.Printer
{
    /// <summary>
    /// This class represents Printer object as handle.
    /// </summary>
    public class Printer
    {
        /// <summary>
        /// None Option
        /// </summary>
        public const uint OPTION_DEFAULT = 0x00;
        /// <summary>
        /// Emphasize Option
        /// </summary>
        public const uint OPTION_EMPHASIZE = 0x01;
        /// <summary>
        /// Alignment Option - Center Align 
        /// </summary>
        public const uint OPTION_CENTERALIGN = 0x02;
        /// <summary>
        /// Alignment Option - Right Align 
        /// </summary>
        public const uint OPTION_RIGHTALIGN = 0x04;    
        /// <summary>
        /// Double_Width Option
        /// </summary>
        public const uint OPTION_DOUBLEWIDTH = 0x08;
        /// <summary>
        /// Double Height Option
        /// </summary>
        public const uint OPTION_DOUBLEHEIGHT = 0x10;  
        /// <summary>
        /// Double Option for Double Width and Double Height
        /// </summary>
        public const uint OPTION_DOUBLESIZE = 0x18;    
        /// <summary>
        /// Underline Print Option
        /// </summary>
        public const uint OPTION_UNDERLINE = 0x20;
      
        /// <summary>
        /// Print Density Setting Option - 60%
        /// </summary>
        public const uint DENSITY_60PERCENT = 0x00;   
        /// <summary>
        /// Print Density Setting Option - 70%
        /// </summary>
        public const uint DENSITY_70PERCENT = 0x01;   
        /// <summary>
        /// Print Density Setting Option - 80%
        /// </summary>
        public const uint DENSITY_80PERCENT = 0x02;   
        /// <summary>
        /// Print Density Setting Option - 90%
        /// </summary>
        public const uint DENSITY_90PERCENT = 0x03;   
        /// <summary>
        /// Print Density Setting Option - 100%
        /// </summary>
        public const uint DENSITY_100PERCENT = 0x04;  
        /// <summary>
        /// Print Density Setting Option - 110%
        /// </summary>
        public const uint DENSITY_110PERCENT = 0x05;  
        /// <summary>
        /// Print Density Setting Option - 120%
        /// </summary>
        public const uint DENSITY_120PERCENT = 0x06;  
        /// <summary>
        /// Print Density Setting Option - 130%
        /// </summary>
        public const uint DENSITY_130PERCENT = 0x07;
        /// <summary>
        /// Print Density Setting Option - 140%
        /// </summary>
        public const uint DENSITY_140PERCENT = 0x08;  
        /// <summary>
        /// Print Density Setting Option - Default (90%)
        /// </summary>
        public const uint DENSITY_DEFAULT = 0x03;     
        /// <summary>
        /// Minimum Density
        /// </summary>
        public const uint DENSITY_MIN = DENSITY_60PERCENT;  
        /// <summary>
        /// Maximum Density
        /// </summary>
        public const uint DENSITY_MAX = DENSITY_140PERCENT;
      
        /// <summary>
        /// Print Line Space One In Six (4.23mm)
        /// </summary>
        public const uint LINESPACING_ONESIXTH = 24;   
        /// <summary>
        /// Printer Line Spacing Space Default (4.23mm)  
        /// </summary>
        public const uint LINESPACING_DEFAULT = 24;   
        /// <summary>
        /// Printer Line Spacing Maximum Value (45.32mm)  
        /// </summary>
        public const uint LINESPACING_MAX = 255;   
        
        /// <summary>
        /// BARCODE_UPCA
        /// </summary>
        public const uint BARCODE_UPCA         = 65;
        /// <summary>
        /// BARCODE_JAN13
        /// </summary>
        public const uint BARCODE_JAN13        = 67;
        /// <summary>
        /// BARCODE_JAN8
        /// </summary>
        public const uint BARCODE_JAN8         = 68;
        /// <summary>
        /// BARCODE_CODE 39
        /// </summary>
        public const uint BARCODE_CODE39       = 69;
        /// <summary>
        /// BARCODE_ITF        
        /// </summary>
        public const uint BARCODE_ITF          = 70;
        /// <summary>
        /// BARCODE_CODABAR                
        /// </summary>
        public const uint BARCODE_CODABAR      = 71;
        /// <summary>
        /// BARCODE_CODE93
        /// </summary>
        public const uint BARCODE_CODE93       = 72;
        /// <summary>
        /// BARCODE_CODE128                    
        /// </summary>
        public const uint BARCODE_CODE128      = 73;

        /// <summary>
        /// BARCODE_WIDTH_THIN                
        /// </summary>
        public const uint BARCODE_WIDTH_THIN     = 2;
        /// <summary>
        /// BARCODE_WIDTH_NORMAL        
        /// </summary>
        public const uint BARCODE_WIDTH_NORMAL   = 3;
        /// <summary>
        /// BARCODE_WIDTH_THICK        
        /// </summary>
        public const uint BARCODE_WIDTH_THICK    = 4;
        /// <summary>
        /// BARCODE_WIDTH_MORETHICK        
        /// </summary>
        public const uint BARCODE_WIDTH_MORETHICK= 5;
        /// <summary>
        /// BARCODE_WIDTH_MOSTTHICK        
        /// </summary>
        public const uint BARCODE_WIDTH_MOSTTHICK= 6;
	        
        /// <summary>
        /// BARCODE_ALIGN_LEFT
        /// </summary>
        public const uint BARCODE_ALIGN_LEFT   = 0x00;
        /// <summary>
        /// BARCODE_ALIGN_CENTER
        /// </summary>
        public const uint BARCODE_ALIGN_CENTER = 0x02;
        /// <summary>
        /// BARCODE_ALIGN_RIGHT
        /// </summary>
        public const uint BARCODE_ALIGN_RIGHT  = 0x04;
	        
        /// <summary>
        /// BITMAP_NORMAL
        /// </summary>
        public const uint BITMAP_NORMAL       = 0x00;
        /// <summary>
        /// BITMAP_DOUBLE_HEIGHT          
        /// </summary>
        public const uint BITMAP_DOUBLE_HEIGHT= 0x01;
        /// <summary>
        /// BITMAP_DOUBLE_WIDTH        
        /// </summary>
        public const uint BITMAP_DOUBLE_WIDTH = 0x02;
        /// <summary>
        /// BITMAP_DOUBLE                
        /// </summary>
        public const uint BITMAP_DOUBLE       = 0x03;
        /// <summary>
        /// BITMAP_ALIGN_CENTER        
        /// </summary>
        public const uint BITMAP_ALIGN_CENTER = 0x04;
        /// <summary>
        /// BITMAP_ALIGN_RIGHT                
        /// </summary>
        public const uint BITMAP_ALIGN_RIGHT  = 0x08;

        /// <summary>
        /// for Chinese, Japanese, Korean
        /// </summary>
        public const uint FONTTYPE_42        = 0x00;
        /// <summary>
        /// for Chinese, Japanese, Korean
        /// </summary>
        public const uint FONTTYPE_40        = 0x01;
        /// <summary>
        /// for Chinese, Japanese, Korean
        /// </summary>
        public const uint FONTTYPE_32        = 0x02;

        /// <summary>
        /// ASCII character set
        /// </summary>
        public const uint FONTSET_ASCII      = 0x00; 
        /// <summary>
        /// Right half of KS X 1001 (KSC 5601)
        /// </summary>
        public const uint FONTSET_HANGUL     = 0x01; 
        /// <summary>
        /// Right half of KS X 1003 (KSC 5636) Reserved
        /// </summary>
        public const uint FONTSET_SYMBOL     = 0x02; 

        /// <summary>
        /// SUCCESS, Error code success
        /// </summary>
        public const uint SUCCESS = 0x00;
        /// <summary>
        /// Not opened printer handle, Error code of not opened printer handle 
        /// </summary>
        public const uint ERROR_NOT_OPENED = 0xC9;
        /// <summary>
        /// Invalid parameter, Error code of invalid parameter
        /// </summary>
        public const uint ERROR_INVALID_PARAMETER = 0x57;

        /// <summary>
        /// ERROR_NONE
        /// </summary>
        public const uint ERROR_NONE      = 0x00;
        /// <summary>
        /// ERROR_NOPAPER
        /// </summary>
        public const uint ERROR_NOPAPER     = 0x01;
        /// <summary>
        /// ERROR_NOBLACKMARK
        /// </summary>
        public const uint ERROR_NOBLACKMARK = 0x02;
        /// <summary>
        /// ERROR_OVERHEAT
        /// </summary>
        public const uint ERROR_OVERHEAT    = 0x03;
        /// <summary>
        /// ERROR_UNKNOWN
        /// </summary>
        public const uint ERROR_UNKNOWN     = 0x04;

        /// <summary>
        /// Native printer handle; zero means "not opened" and every method checks it through
        /// IsOpened before calling into the device library.
        /// </summary>
        private UInt32 m_nPrinterHandle;

        /// <summary>
        /// Open returns the handle directly rather than an error code; a zero result is taken as
        /// failure.
        /// </summary>
        [DllImport("bbappapi.dll", EntryPoint = "BBPrinterOpen")]
        private static extern uint _BBPrinterOpen( uint reserved );
        [DllImport("bbappapi.dll", EntryPoint = "BBPrinterSetDensity")]
        private static extern uint _BBPrinterSetDensity( uint printerHandle, uint printerDensity );
        [DllImport("bbappapi.dll", EntryPoint = "BBPrinterGetDensity")]
        private static extern uint _BBPrinterGetDensity( uint printerHandle, ref uint printerDensity );
        [DllImport("bbappapi.dll", EntryPoint = "BBPrinterSetLineSpacing")]
        private static extern uint _BBPrinterSetLineSpacing( uint printerHandle, uint printerLineSpacing );
        [DllImport("bbappapi.dll", EntryPoint = "BBPrinterGetLineSpacing")]
        private static extern uint _BBPrinterGetLineSpacing( uint printerHandle, ref uint printerLineSpacing );
        /// <summary>
        /// Wrapped by Init; it is also called right after SetDensity and SetLineSpacing, and those
        /// methods report failure if it does not return ERROR_NONE.
        /// </summary>
        [DllImport("bbappapi.dll", EntryPoint = "BBPrinterInit")]
        private static extern int _BBPrinterInit( uint printerHandle );
        [DllImport("bbappapi.dll", EntryPoint = "BBPrinterPrint")]
        private static extern int _BBPrinterPrint( uint printerHandle, string printText, uint printerOption );
        [DllImport("bbappapi.dll", EntryPoint = "BBPrinterPrintBarcode")]
        private static extern int _BBPrinterPrintBarcode( uint printerHandle, string printBarcode, uint height, uint width, uint barcodeSystem, uint align );
        [DllImport("bbappapi.dll", EntryPoint = "BBPrinterPrintBitmap")]
        private static extern int _BBPrinterPrintBitmap( uint printerHandle, string printBmpFile, uint printerOption );
        [DllImport("bbappapi.dll", EntryPoint = "BBPrinterWaitUntilPrintEnd")]
        private static extern int _BBPrinterWaitUntilPrintEnd( uint printerHandle );
        [DllImport("bbappapi.dll", EntryPoint = "BBPrinterFeedUntilMark")]
        private static extern int _BBPrinterFeedUntilMark( uint printerHandle );
        [DllImport("bbappapi.dll", EntryPoint = "BBPrinterClose")]
        private static extern uint _BBPrinterClose( uint printerHandle );
        [DllImport("bbappapi.dll", EntryPoint = "BBPrinterRegisterFontType")]
        private static extern uint _BBPrinterRegisterFontType( uint printerHandle, uint fontSubCode );
        [DllImport("bbappapi.dll", EntryPoint = "BBPrinterRegisterFontFromSet")]
        private static extern uint _BBPrinterRegisterFontFromSet( uint printerHandle, uint codeOfSet, uint fontSubCode );
        [DllImport("bbappapi.dll", EntryPoint = "BBPrinterCreateDC")]
        private static extern int _BBPrinterCreateDC( uint printerHandle, uint width, uint height );
        [DllImport("bbappapi.dll", EntryPoint = "BBPrinterSetFont")]
        private static extern int _BBPrinterSetFont( uint printerHandle, ref FONTINFO fontInfo );
        [DllImport("bbappapi.dll", EntryPoint = "BBPrinterBitBlt")]
        private static extern int _BBPrinterBitBlt( uint printerHandle, string bmpFile, int x, int y, int width, int height, int srcX, int srcY, uint rop );
        [DllImport("bbappapi.dll", EntryPoint = "BBPrinterDrawText")]
        private static extern int _BBPrinterDrawText( uint printerHandle, string text, int count, int left, int top, int right, int bottom, uint format );
        [DllImport("bbappapi.dll", EntryPoint = "BBPrinterPrintDC")]
        private static extern int _BBPrinterPrintDC( uint printerHandle );
        [DllImport("bbappapi.dll", EntryPoint = "BBPrinterDeleteDC")]
        private static extern int _BBPrinterDeleteDC( uint printerHandle );

        /// <summary>
        /// Construct a new instance of printer to use Cydevik Printer Library.
        /// </summary>
        public Printer() { InitThis(); }

        /// <summary>
        /// Destructor of printer class
        /// </summary>
        ~Printer() { Close(); }

        /// <summary>
        /// Starts with no handle, so every call before Open fails fast without touching the native
        /// library.
        /// </summary>
        private void InitThis() { m_nPrinterHandle = 0; }

        /// <summary>
        /// to access the printer device of Cydevik
        /// </summary>
        /// <param name="reserved">reserved for extenstion. it must be 0</param>
        /// <returns>
        /// true : printer is opened
        /// false : fail to open printer
        /// </returns>
        public bool Open( int reserved )
		{
			// A second Open on an already opened object keeps the existing handle instead of
			// asking the device for another one, and reports success.
			if( IsOpened() == true ) { return true; }
			// The reserved argument passed by the caller is ignored; zero is always sent to the
			// native open.
			m_nPrinterHandle = _BBPrinterOpen( 0 );
			// If the native open hands back zero, the field stays zero and the object remains in
			// the closed state, so later calls keep failing until Open succeeds.
			if( IsOpened() == false ) { return false; }
			return true;
		}
        
        /// <summary>
        /// to check if the printer is opened before using <see cref="Cydevik.SELVEMEX.Printer.Printer"/> class.
        /// </summary>
        /// <returns>
        /// true : printer is opened normally
        /// false : printer doesn't work
        /// </returns>
        /// <seealso cref="Cydevik.SELVEMEX.Printer.Printer.Open"/>
        /// <seealso cref="Cydevik.SELVEMEX.Printer.Printer.Close"/>
        public bool IsOpened()
		{
			// Only zero is treated as closed; any other value, including one the device might
			// consider stale, counts as opened.
			if( m_nPrinterHandle == 0 ) { return false; }
			return true;
        }


        /// <summary>
        /// to get print density
        /// </summary>
        /// <param name="density">return density</param>
        /// <returns>
        /// true : print density is got
        /// false : fail to get print density
        /// </returns>
        /// <seealso cref=" Cydevik.SELVEMEX.Printer.Printer.DENSITY_MIN"/>
        /// <seealso cref=" Cydevik.SELVEMEX.Printer.Printer.DENSITY_MAX"/>
        /// <seealso cref="Cydevik.SELVEMEX.Printer.Printer.SetDensity"/>
        public bool GetDensity( ref uint density )
		{
			// A closed printer yields false without changing the caller's density variable, so the
			// caller cannot tell "not opened" from a native failure by the returned value alone.
			if( IsOpened() == false ) { return false; }
			// The native call writes through the ref argument; on a non-ERROR_NONE result the
			// caller's value may or may not have been touched, so it should not be relied on when
			// false is returned.
			if( _BBPrinterGetDensity( m_nPrinterHandle ,ref density ) != ERROR_NONE ) { return false; }
			return true;
        }

        /// <summary>
        /// to get printer line spacing
        /// </summary>
        /// <param name="lineSpacing"> return line spacing</param>
        /// <returns>
        /// true : printer line spacing is got
        /// false : fail to get printer line spacing
        /// </returns>
        /// <seealso cref=" Cydevik.SELVEMEX.Printer.Printer.LINESPACING_ONESIXTH"/>
        /// <seealso cref=" Cydevik.SELVEMEX.Printer.Printer.LINESPACING_DEFAULT"/>
        /// <seealso cref=" Cydevik.SELVEMEX.Printer.Printer.LINESPACING_MAX"/>
        /// <seealso cref="Cydevik.SELVEMEX.Printer.Printer.SetLineSpacing"/>
        public bool GetLineSpacing( ref uint lineSpacing )
		{
			// Same pattern as GetDensity: false for a closed printer leaves lineSpacing unchanged.
			if( IsOpened() == false ) { return false; }
			// The value comes back in the same units that SetLineSpacing takes, where 24
			// corresponds to 4.23mm and 255 is the maximum, about 45.32mm.
			if( _BBPrinterGetLineSpacing( m_nPrinterHandle ,ref lineSpacing ) != ERROR_NONE ) { return false; }
			return true;
        }

        /// <summary>
        /// to set print density
        /// </summary>
        /// <param name="density">the desired print density to be set.</param>
        /// <returns>
        /// true : specified print desity is set.
        /// false : fail to set print density
        /// </returns>
        /// <seealso cref=" Cydevik.SELVEMEX.Printer.Printer.DENSITY_60PERCENT"/>
        /// <seealso cref=" Cydevik.SELVEMEX.Printer.Printer.DENSITY_140PERCENT"/>
        /// <seealso cref=" Cydevik.SELVEMEX.Printer.Printer.GetDensity"/>
        public bool SetDensity( uint density )
		{
			// No range check is made here; a value outside DENSITY_MIN..DENSITY_MAX (0..8) is
			// passed through and left for the native library to reject.
			if( IsOpened() == false ) { return false; }
			// The density codes map in 10% steps from 60% at code 0, so code 3 is 90%, which is
			// also DENSITY_DEFAULT.
			if( _BBPrinterSetDensity( m_nPrinterHandle, density ) != ERROR_NONE ) { return false; }
			// Init runs after a successful set and its result is part of the outcome, so a true
			// return means both the set and the init reported ERROR_NONE.
			if( _BBPrinterInit( m_nPrinterHandle ) != (int)ERROR_NONE ) { return false; }
			return true;
        }
        
        /// <summary>
        /// to set printer line spacing
        /// </summary>
        /// <param name="lineSpacing">the desired printer line spacing to be set.</param>
        /// <returns>
        /// true : the specified printer line spacing is set.
        /// false : fail to set line spacing
        /// </returns>
        /// <seealso cref=" Cydevik.SELVEMEX.Printer.Printer.LINESPACING_ONESIXTH"/>
        /// <seealso cref=" Cydevik.SELVEMEX.Printer.Printer.LINESPACING_MAX"/>
        /// <seealso cref="Cydevik.SELVEMEX.Printer.Printer.GetLineSpacing"/>
        public bool SetLineSpacing( uint lineSpacing )
		{
			// No range check is made; values above LINESPACING_MAX (255) are passed through to the
			// native library unchanged.
			if( IsOpened() == false ) { return false; }
			// Spacing is in device units where 24 gives 4.23mm, so one unit is roughly 0.176mm and
			// 255 units is about 45mm.
			if( _BBPrinterSetLineSpacing( m_nPrinterHandle ,lineSpacing ) != ERROR_NONE ) { return false; }
			// As with SetDensity, the init that follows must also succeed for this method to
			// return true.
			if( _BBPrinterInit( m_nPrinterHandle ) != (int)ERROR_NONE ) { return false; }
			return true;
        }

        /// <summary>
        /// to register a font used to print Chinese, Japanese, Korean character / text
        /// </summary>
        /// <param name="fontSubCode">the desired font to be registered.</param>
        /// <returns>
        /// true : a font subcode is set properly.
        /// false : fail to register a font
        /// </returns>
        /// <seealso cref=" Cydevik.SELVEMEX.Printer.Printer.FONTTYPE_42"/>
        /// <seealso cref=" Cydevik.SELVEMEX.Printer.Printer.FONTTYPE_32"/>
        /// <seealso cref=" Cydevik.SELVEMEX.Printer.Printer.RegisterFontFromSet"/>
        public bool RegisterFontType( uint fontSubCode )
		{
			// Font registration needs an open handle; it makes no check that fontSubCode is one of
			// the FONTTYPE constants.
			if( IsOpened() == false ) { return false; }
			if( _BBPrinterRegisterFontType( m_nPrinterHandle ,fontSubCode ) != ERROR_NONE  ) { return false; }
			return true;
        }

        /// <summary>
        /// to register a font used to print Chinese, Japanese, Korean, Latin character / text
        /// </summary>
        /// <param name="codeOfSet">the desired character set to be registered.</param>
        /// <param name="fontSubCode">the desired font to be registered.</param>
        /// <returns>
        /// true : a font subcode is set properly.
        /// false : fail to register a font
        /// </returns>
        /// <seealso cref=" Cydevik.SELVEMEX.Printer.Printer.FONTSET_ASCII"/>
        /// <seealso cref=" Cydevik.SELVEMEX.Printer.Printer.FONTTYPE_42"/>
        /// <seealso cref=" Cydevik.SELVEMEX.Printer.Printer.RegisterFontType"/>
        public bool RegisterFontFromSet( uint codeOfSet, uint fontSubCode )
		{
			if( IsOpened() == false ) { return false; }
			// codeOfSet and fontSubCode are passed unchecked, so pairing them correctly, such as
			// FONTSET_HANGUL with a FONTTYPE value, is up to the caller.
			if( _BBPrinterRegisterFontFromSet( m_nPrinterHandle ,codeOfSet, fontSubCode ) != ERROR_NONE  ) { return false; }
			return true;
        }

        /// <summary>
        /// to print a string using printer
        /// </summary>
        /// <param name="text">Printing string.</param>
        /// <param name="option">the desired printer option.</param>
        /// <returns>
        /// true : specified text is printed normally.
        /// false : fail to print text
        /// </returns>
        /// <seealso cref=" Cydevik.SELVEMEX.Printer.Printer.PrintBarcode"/>
        /// <seealso cref=" Cydevik.SELVEMEX.Printer.Printer.PrintBitmap"/>
        /// <seealso cref=" Cydevik.SELVEMEX.Printer.Printer.WaitUntilPrintEnd"/>
        /// <seealso cref=" Cydevik.SELVEMEX.Printer.Printer.FeedUntilMark"/>
        /// <seealso cref=" Cydevik.SELVEMEX.Printer.Printer.OPTION_DEFAULT"/>
        /// <seealso cref=" Cydevik.SELVEMEX.Printer.Printer.OPTION_EMPHASIZE"/>
        /// <seealso cref=" Cydevik.SELVEMEX.Printer.Printer.OPTION_CENTERALIGN"/>
        /// <seealso cref=" Cydevik.SELVEMEX.Printer.Printer.OPTION_RIGHTALIGN"/>
        /// <seealso cref=" Cydevik.SELVEMEX.Printer.Printer.OPTION_DOUBLEWIDTH"/>
        /// <seealso cref=" Cydevik.SELVEMEX.Printer.Printer.OPTION_DOUBLEHEIGHT"/>
        /// <seealso cref=" Cydevik.SELVEMEX.Printer.Printer.OPTION_DOUBLESIZE"/>
        /// <seealso cref=" Cydevik.SELVEMEX.Printer.Printer.OPTION_UNDERLINE"/>
        public bool PrintText( string text, uint option)
		{
			// Option flags are bits that can be combined with OR; OPTION_DOUBLESIZE (0x18) is
			// exactly OPTION_DOUBLEWIDTH | OPTION_DOUBLEHEIGHT.
			if( IsOpened() == false ) { return false; }
			// The text is passed to the native library as a string with no length or null check
			// here.
			if( _BBPrinterPrint( m_nPrinterHandle ,text ,option ) != (int)ERROR_NONE ) { return false; }
			return true;
        }

        /// <summary>
        /// to print a barcode using printer
        /// </summary>
        /// <param name="barcode">the desired barcode.</param>
        /// <param name="height">the desired height of barcode.</param>
        /// <param name="width">the desired width of barcode.</param>
        /// <param name="system">the desired barcode system of barcode</param>
        /// <param name="align">the desired align of barcode</param>
        /// <returns>
        /// true : barcode is printed normally
        /// false : fail to print barcode 
        /// </returns>
        /// <seealso cref=" Cydevik.SELVEMEX.Printer.Printer.PrintText"/>
        /// <seealso cref=" Cydevik.SELVEMEX.Printer.Printer.PrintBitmap"/>
        /// <seealso cref=" Cydevik.SELVEMEX.Printer.Printer.WaitUntilPrintEnd"/>
        /// <seealso cref=" Cydevik.SELVEMEX.Printer.Printer.FeedUntilMark"/>
        /// <seealso cref=" Cydevik.SELVEMEX.Printer.Printer.BARCODE_UPCA"/>
        /// <seealso cref=" Cydevik.SELVEMEX.Printer.Printer.BARCODE_JAN13"/>
        /// <seealso cref=" Cydevik.SELVEMEX.Printer.Printer.BARCODE_JAN8"/>
        /// <seealso cref=" Cydevik.SELVEMEX.Printer.Printer.BARCODE_CODE39"/>
        /// <seealso cref=" Cydevik.SELVEMEX.Printer.Printer.BARCODE_ITF"/>
        /// <seealso cref=" Cydevik.SELVEMEX.Printer.Printer.BARCODE_CODABAR"/>
        /// <seealso cref=" Cydevik.SELVEMEX.Printer.Printer.BARCODE_CODE93"/>
        /// <seealso cref=" Cydevik.SELVEMEX.Printer.Printer.BARCODE_CODE128"/>
        /// <seealso cref=" Cydevik.SELVEMEX.Printer.Printer.BARCODE_WIDTH_THIN"/>
        /// <seealso cref=" Cydevik.SELVEMEX.Printer.Printer.BARCODE_WIDTH_NORMAL"/>
        /// <seealso cref=" Cydevik.SELVEMEX.Printer.Printer.BARCODE_WIDTH_THICK"/>
        /// <seealso cref=" Cydevik.SELVEMEX.Printer.Printer.BARCODE_WIDTH_MORETHICK"/>
        /// <seealso cref=" Cydevik.SELVEMEX.Printer.Printer.BARCODE_WIDTH_MOSTTHICK"/>
        /// <seealso cref=" Cydevik.SELVEMEX.Printer.Printer.BARCODE_ALIGN_LEFT"/>
        /// <seealso cref=" Cydevik.SELVEMEX.Printer.Printer.BARCODE_ALIGN_CENTER"/>
        /// <seealso cref=" Cydevik.SELVEMEX.Printer.Printer.BARCODE_ALIGN_RIGHT"/>
        public bool PrintBarcode(string barcode, uint height, uint width, uint system, uint align) 
		{
			// Height, width, system and alignment are forwarded as given; width is expected in the
			// BARCODE_WIDTH range 2..6 and system among the BARCODE_ codes 65..73, but neither is
			// checked.
			if( IsOpened() == false ) { return false; }
			if( _BBPrinterPrintBarcode( m_nPrinterHandle ,barcode ,height, width, system, align ) != (int)ERROR_NONE ) { return false; }
			return true;		
        }

        /// <summary>
        /// to print a bitmap file using printer.
        /// </summary>
        /// <param name="fileName">bitmap file name</param>
        /// <param name="option">the desired Bitheight, BitWidth, Bit align</param>
        /// <returns>
        /// true : a bitmap file is printed properly
        /// false : fail to print a bitmap file
        /// </returns>
        /// <seealso cref=" Cydevik.SELVEMEX.Printer.Printer.PrintText"/>
        /// <seealso cref=" Cydevik.SELVEMEX.Printer.Printer.PrintBarcode"/>
        /// <seealso cref=" Cydevik.SELVEMEX.Printer.Printer.WaitUntilPrintEnd"/>
        /// <seealso cref=" Cydevik.SELVEMEX.Printer.Printer.FeedUntilMark"/>
        /// <seealso cref=" Cydevik.SELVEMEX.Printer.Printer.BITMAP_NORMAL"/>
        /// <seealso cref=" Cydevik.SELVEMEX.Printer.Printer.BITMAP_DOUBLE_HEIGHT"/>
        /// <seealso cref=" Cydevik.SELVEMEX.Printer.Printer.BITMAP_DOUBLE_WIDTH"/>
        /// <seealso cref=" Cydevik.SELVEMEX.Printer.Printer.BITMAP_DOUBLE"/>
        /// <seealso cref=" Cydevik.SELVEMEX.Printer.Printer.BITMAP_ALIGN_CENTER"/>
        /// <seealso cref=" Cydevik.SELVEMEX.Printer.Printer.BITMAP_ALIGN_RIGHT"/>
        public bool PrintBitmap(string fileName, uint option) 
		{
			// The file name is handed to the native library as a path string; whether the file
			// exists is not checked here.
			if( IsOpened() == false ) { return false; }
			// Option bits combine: BITMAP_DOUBLE (0x03) equals double height 0x01 plus double
			// width 0x02, and alignment bits 0x04 or 0x08 can be OR'ed on top.
			if( _BBPrinterPrintBitmap( m_nPrinterHandle ,fileName, option ) != (int)ERROR_NONE ) { return false; }
			return true;		
        }

        /// <summary>
        /// to wait until printing is ended by printer
        /// </summary>
        /// <returns>
        /// SUCCESS : printing is ended by printer normally
        /// ERROR_NOT_OPENED : printer handle is invalid 
        /// </returns>
        /// <seealso cref="SUCCESS"/>
        /// <seealso cref="ERROR_NOT_OPENED"/>
        /// <seealso cref="Cydevik.SELVEMEX.Printer.Printer.PrintText"/>
        /// <seealso cref="Cydevik.SELVEMEX.Printer.Printer.PrintBarcode"/>
        /// <seealso cref="Cydevik.SELVEMEX.Printer.Printer.PrintBitmap"/>		
        public uint WaitUntilPrintEnd() 
		{
			// Unlike the print methods this returns an error code rather than a bool, and a closed
			// printer yields ERROR_NOT_OPENED (0xC9).
			if( IsOpened() == false ) { return ERROR_NOT_OPENED; }
			// The native result is a signed int while this method returns uint, so it is converted
			// at the end.
			int nErrCode = _BBPrinterWaitUntilPrintEnd( m_nPrinterHandle );
			switch(nErrCode) 
			{
				// Both listed cases return the same value they received, so the switch does not
				// change the result; every code reaches the caller as is.
				case (int)SUCCESS: return SUCCESS;
				case (int)ERROR_INVALID_PARAMETER: return ERROR_INVALID_PARAMETER;
			}
			// A negative native code would wrap to a large uint value here, since the cast is
			// unchecked.
			return (uint)nErrCode;		
        }

        /// <summary>
        /// to feed the printing paper until black mark line
        /// </summary>
        /// <returns>
        /// SUCCESS : the paper has fed until mark line
        /// ERROR_NOT_OPENED : printer handle is invalid
        /// ERROR_NOBLACKMARK : no black mark! so the feeding has been canceled
        /// ERROR_NOPAPER : the paper runs out so printing has been canceled
        /// ERROR_OVERHEAT : printing has been canceled because of overheat printer head
        /// ERROR_UNKNOWN : unknown error
        /// </returns>
        /// <seealso cref="SUCCESS"/>
        /// <seealso cref="ERROR_NOT_OPENED"/>
        /// <seealso cref="ERROR_NONE"/>
        /// <seealso cref="ERROR_NOPAPER"/>
        /// <seealso cref="ERROR_NOBLACKMARK"/>
        /// <seealso cref="ERROR_OVERHEAT"/>
        /// <seealso cref="ERROR_UNKNOWN"/>
        /// <seealso cref="Cydevik.SELVEMEX.Printer.Printer.PrintText"/>
        /// <seealso cref="Cydevik.SELVEMEX.Printer.Printer.PrintBarcode"/>
        /// <seealso cref="Cydevik.SELVEMEX.Printer.Printer.PrintBitmap"/>
        public uint FeedUntilMark() 
		{
			// A closed printer yields ERROR_NOT_OPENED rather than a device status such as
			// ERROR_NOPAPER.
			if( IsOpened() == false ) { return ERROR_NOT_OPENED; }
			// Status codes from the device are ERROR_NONE, ERROR_NOPAPER, ERROR_NOBLACKMARK,
			// ERROR_OVERHEAT or ERROR_UNKNOWN (0..4); ERROR_NONE and SUCCESS share the value 0.
			int nErrCode = _BBPrinterFeedUntilMark( m_nPrinterHandle );
			switch(nErrCode) 
			{
				// As in WaitUntilPrintEnd, each case returns its own input, so any native code is
				// passed through to the caller.
				case (int)SUCCESS: return SUCCESS;
				case (int)ERROR_INVALID_PARAMETER: return ERROR_INVALID_PARAMETER;
			}
			// The signed-to-unsigned cast keeps the bit pattern, so a negative result would appear
			// as a large uint.
			return (uint)nErrCode;			
        }

        /// <summary>
        /// to initialize the printer so that the settings made before take effect
        /// </summary>
        /// <returns>
        /// true : printer is initialized
        /// false : fail to initialize printer
        /// </returns>
        public bool Init()
		{
			if( IsOpened() == false ) { return false; }
			if( _BBPrinterInit( m_nPrinterHandle ) != (int)ERROR_NONE ) { return false; }
			return true;
        }

        /// <summary>
        /// to create the printer's memory DC, a canvas to draw bitmaps and text on before PrintDC
        /// </summary>
        /// <param name="width">canvas width in dots</param>
        /// <param name="height">canvas height in dots</param>
        /// <returns>
        /// true : the DC is created
        /// false : fail to create the DC
        /// </returns>
        public bool CreateDC( uint width, uint height )
		{
			if( IsOpened() == false ) { return false; }
			if( _BBPrinterCreateDC( m_nPrinterHandle, width, height ) != (int)ERROR_NONE ) { return false; }
			return true;
        }

        /// <summary>
        /// to set the font that DrawText uses on the memory DC
        /// </summary>
        /// <param name="fontInfo">the desired font</param>
        /// <returns>
        /// true : the font is set
        /// false : fail to set the font
        /// </returns>
        public bool SetFont( ref FONTINFO fontInfo )
		{
			if( IsOpened() == false ) { return false; }
			if( _BBPrinterSetFont( m_nPrinterHandle, ref fontInfo ) != (int)ERROR_NONE ) { return false; }
			return true;
        }

        /// <summary>
        /// to copy a bitmap file onto the memory DC
        /// </summary>
        /// <param name="bmpFile">bitmap file name</param>
        /// <param name="x">left of the destination on the DC</param>
        /// <param name="y">top of the destination on the DC</param>
        /// <param name="width">width to copy</param>
        /// <param name="height">height to copy</param>
        /// <param name="srcX">left of the source in the bitmap</param>
        /// <param name="srcY">top of the source in the bitmap</param>
        /// <param name="rop">raster operation, such as 0xCC0020 (SRCCOPY)</param>
        /// <returns>
        /// true : the bitmap is drawn
        /// false : fail to draw the bitmap
        /// </returns>
        public bool BitBlt( string bmpFile, int x, int y, int width, int height, int srcX, int srcY, uint rop )
		{
			if( IsOpened() == false ) { return false; }
			if( _BBPrinterBitBlt( m_nPrinterHandle, bmpFile, x, y, width, height, srcX, srcY, rop ) != (int)ERROR_NONE ) { return false; }
			return true;
        }

        /// <summary>
        /// to draw text with the font set by SetFont into a box of the memory DC
        /// </summary>
        /// <param name="text">the text to draw</param>
        /// <param name="count">number of characters to draw, -1 for the whole text</param>
        /// <param name="left">left of the box</param>
        /// <param name="top">top of the box</param>
        /// <param name="right">right of the box</param>
        /// <param name="bottom">bottom of the box</param>
        /// <param name="format">text format flags</param>
        /// <returns>
        /// true : the text is drawn
        /// false : fail to draw the text
        /// </returns>
        public bool DrawText( string text, int count, int left, int top, int right, int bottom, uint format )
		{
			if( IsOpened() == false ) { return false; }
			if( _BBPrinterDrawText( m_nPrinterHandle, text, count, left, top, right, bottom, format ) != (int)ERROR_NONE ) { return false; }
			return true;
        }

        /// <summary>
        /// to print the memory DC
        /// </summary>
        /// <returns>
        /// true : the DC is printed
        /// false : fail to print the DC
        /// </returns>
        public bool PrintDC()
		{
			if( IsOpened() == false ) { return false; }
			if( _BBPrinterPrintDC( m_nPrinterHandle ) != (int)ERROR_NONE ) { return false; }
			return true;
        }

        /// <summary>
        /// to delete the memory DC
        /// </summary>
        /// <returns>
        /// true : the DC is deleted
        /// false : fail to delete the DC
        /// </returns>
        public bool DeleteDC()
		{
			if( IsOpened() == false ) { return false; }
			if( _BBPrinterDeleteDC( m_nPrinterHandle ) != (int)ERROR_NONE ) { return false; }
			return true;
        }

        /// <summary>
        /// to close the printer device of Cydevik.
        /// </summary>
        /// <returns>
        /// true : printer has been shut down properly
        /// false : fail to shut down printer
        /// </returns>
        public bool Close()
		{
			// Closing when nothing is open counts as success, so calling Close twice, or from the
			// finalizer after an explicit Close, never reaches the native close a second time.
			if( IsOpened() == false ) { return true; }
			// The handle is cleared only when the native close reports ERROR_NONE; on failure it
			// stays set, so IsOpened stays true and a later Close or the finalizer will try again
			// with the same handle.
			if( _BBPrinterClose( m_nPrinterHandle ) != ERROR_NONE ) { return false; }
			// Zeroing the handle is what marks the object closed for every other method, and it
			// lets a later Open obtain a fresh handle.
			m_nPrinterHandle = 0;
			return true;
        }
    }
}
