/*
 * Reads and writes a native button-mapping table. KeypadMappingInfo carries one button's mapping
 * between the caller and the native calls: SetMapping passes its fields in, and GetMapping fills
 * them in place. The constants supply the mapping kinds, function codes and virtual-key codes for
 * its numeric fields. A native result of zero counts as success, and any other result becomes
 * false.
 */
using System;
using System.Text;
using System.Runtime.InteropServices;

namespace Cydevik.SELVEMEX.Keypad
{
    /// <summary>
    /// Both StringBuilders start with capacity 256, giving GetMapping buffers the native call can
    /// write the program path and command into.
    /// </summary>
    public class KeypadMappingInfo
    {
        public UInt32   nMappingKind;
        public Int32    nVirtualKeyCode;
        public UInt32   nFunctionCode;
        public StringBuilder strProgramPath;
        public StringBuilder strProcessCmd;

        public KeypadMappingInfo()
        {
            nMappingKind = 0;
            nVirtualKeyCode = 0;
            nFunctionCode = 0;
            strProgramPath = new StringBuilder(256);
            strProcessCmd = new StringBuilder(256);
        }
    }

    public class Keypad
    {
        //Mapping Kind
        public const UInt32     MAPPING_PROGRAM         = 0;
        public const UInt32     MAPPING_VIRTUALKEY      = 1;
        public const UInt32     MAPPING_FUNCTION        = 2;
        public const UInt32     MAPPING_NONE            = 3;
        //Function Code
        public const UInt32     FUNC_NONE               = 0x0000;
		/// <summary>
		/// Function codes share a leading hex digit within each group, e.g. 0x1000 through 0x1011
		/// for the four LCD entries and 0x3000 through 0x3002 for the three key sequences.
		/// </summary>
		public const UInt32     FUNC_LCD_LIGHTOFF       = 0x1000;
		public const UInt32     FUNC_LCD_LIGHTON        = 0x1001;
		public const UInt32     FUNC_LCD_DIMMDOWN       = 0x1010;
		public const UInt32     FUNC_LCD_DIMMUP         = 0x1011;
		public const UInt32     FUNC_BARCODE_TRIGGER    = 0x2000;
		public const UInt32     FUNC_VKEYSEQ_CTRLC      = 0x3000;
		public const UInt32     FUNC_VKEYSEQ_CTRLX      = 0x3001;
		public const UInt32     FUNC_VKEYSEQ_CTRLV      = 0x3002;
		public const UInt32     FUNC_SIP_TOGGLE         = 0x4000;
        //Virtual Key Code
        public const Int32      VK_RETURN               = 13;
        public const Int32      VK_SPACE                = 32;
        public const Int32      VK_BACK                 = 8;
        public const Int32      VK_ESCAPE               = 27;
        public const Int32      VK_LEFT                 = 37;
        public const Int32      VK_RIGHT                = 39;
        public const Int32      VK_UP                   = 38;
        public const Int32      VK_DOWN                 = 40;

        //Keypad Module API
        [DllImport("bbsysapi.dll")]
        private static extern UInt32 BBButtonGetMappingCount();
        [DllImport("bbsysapi.dll")]
        private static extern UInt32 BBButtonSetMappingCS(UInt32 buttonIndex, UInt32 mappingKind, Int32 virtualKey,
                                                        UInt32 funcCode, StringBuilder programPath, StringBuilder processCmd);
        [DllImport("bbsysapi.dll")]
        private static extern UInt32 BBButtonGetMappingCS(UInt32 buttonIndex, ref UInt32 mappingKind, ref Int32 virtualKey,
                                                        ref UInt32 funcCode, StringBuilder programPath, StringBuilder processCmd);
        public Keypad()
        {
        }

        /// <summary>
        /// Always returns true, because the count is taken straight from BBButtonGetMappingCount
        /// with no failure check.
        /// </summary>
        public Boolean GetMappingCount(ref UInt32 mappingCount)
        {
            mappingCount = BBButtonGetMappingCount();
            return true;
        }

        /// <summary>
        /// Any non-zero native result yields false. The caller's object is only read here.
        /// </summary>
        public Boolean SetMapping(UInt32 keyIndex, KeypadMappingInfo kmi)
        {
            if (BBButtonSetMappingCS(keyIndex, kmi.nMappingKind, kmi.nVirtualKeyCode,
                                            kmi.nFunctionCode, kmi.strProgramPath, kmi.strProcessCmd) != 0) return false;
            return true;
        }

        /// <summary>
        /// Numeric fields are passed by reference and overwritten directly on kmi, while the path
        /// and command go into its existing StringBuilders. A null kmi throws before the native
        /// call.
        /// </summary>
        public Boolean GetMapping(UInt32 keyIndex, ref KeypadMappingInfo kmi)
        {
            if (BBButtonGetMappingCS(keyIndex, ref kmi.nMappingKind, ref kmi.nVirtualKeyCode,
                                            ref kmi.nFunctionCode, kmi.strProgramPath, kmi.strProcessCmd) != 0) return false;
            return true;
        }
    }
}
