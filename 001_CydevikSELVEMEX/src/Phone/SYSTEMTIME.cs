/*
 * Mirrors the Win32 SYSTEMTIME layout for passing dates to native code.
 */
using System;
using System.Runtime.InteropServices;

namespace Cydevik.SELVEMEX.Phone
{
    /// <summary>
    /// Sequential layout keeps the eight 16-bit fields in declared order, 16 bytes in all.
    /// </summary>
    [StructLayout(LayoutKind.Sequential)]
    public class SYSTEMTIME
    {
        public Int16 wYear;
        public Int16 wMonth;
        public Int16 wDatOfWeek;
        public Int16 wDay;
        public Int16 wHour;
        public Int16 wMinute;
        public Int16 wSecond;
        public Int16 wMilliseconds;
        
        public SYSTEMTIME()
        {
            wYear = 0;
            wMonth = 0;
            wDatOfWeek = 0;
            wDay = 0;
            wHour = 0;
            wMinute = 0;
            wSecond = 0;
            wMilliseconds = 0;
        }
    }
}
