/*
 * Sets a program mapping, a virtual-key mapping and a function mapping on the keypad and reads
 * each one back. It also checks that a key index equal to the mapping count is refused for both
 * set and get. Unlike the device tests, it uses no device folder.
 */
using System.Text;
using Xunit;
using Cydevik.SELVEMEX.Keypad;

namespace LibraryTests
{
    public class KeypadTests
    {
        [Fact]
        public void MappingsAreSetAndReadBack()
        {
            Keypad keypad = new Keypad();
            uint count = 0;
            Assert.True(keypad.GetMappingCount(ref count));
            // Keys 0, 1 and count - 1 must be three different keys, which needs a count of at
            // least three.
            Assert.True(count >= 3);

            KeypadMappingInfo program = new KeypadMappingInfo();
            program.nMappingKind = Keypad.MAPPING_PROGRAM;
            program.strProgramPath.Append("\\Windows\\calc.exe");
            program.strProcessCmd.Append("/mode sci");
            KeypadMappingInfo key = new KeypadMappingInfo();
            key.nMappingKind = Keypad.MAPPING_VIRTUALKEY;
            key.nVirtualKeyCode = Keypad.VK_RETURN;
            KeypadMappingInfo function = new KeypadMappingInfo();
            function.nMappingKind = Keypad.MAPPING_FUNCTION;
            function.nFunctionCode = Keypad.FUNC_BARCODE_TRIGGER;
            Assert.True(keypad.SetMapping(0, program));
            Assert.True(keypad.SetMapping(1, key));
            // count - 1 is the last valid index; AKeyPastTheCountFails shows that count itself is
            // out of range.
            Assert.True(keypad.SetMapping(count - 1, function));

            KeypadMappingInfo read = new KeypadMappingInfo();
            Assert.True(keypad.GetMapping(0, ref read));
            Assert.Equal(Keypad.MAPPING_PROGRAM, read.nMappingKind);
            Assert.Equal("\\Windows\\calc.exe", read.strProgramPath.ToString());
            Assert.Equal("/mode sci", read.strProcessCmd.ToString());
            read = new KeypadMappingInfo();
            Assert.True(keypad.GetMapping(1, ref read));
            Assert.Equal(Keypad.MAPPING_VIRTUALKEY, read.nMappingKind);
            Assert.Equal(Keypad.VK_RETURN, read.nVirtualKeyCode);
            // read is reused here without being reset, so only the kind and the function code are
            // checked.
            Assert.True(keypad.GetMapping(count - 1, ref read));
            Assert.Equal(Keypad.MAPPING_FUNCTION, read.nMappingKind);
            Assert.Equal(Keypad.FUNC_BARCODE_TRIGGER, read.nFunctionCode);
        }

        [Fact]
        public void AKeyPastTheCountFails()
        {
            Keypad keypad = new Keypad();
            uint count = 0;
            keypad.GetMappingCount(ref count);
            KeypadMappingInfo info = new KeypadMappingInfo();
            // Index count is one past the last key, so both calls must return false.
            Assert.False(keypad.SetMapping(count, info));
            Assert.False(keypad.GetMapping(count, ref info));
        }
    }
}
