/*
 * Runs the message loop on a new BBPrinter form until that form closes.
 */
using System;
using System.Windows.Forms;
using Cydevik.SELVEMEX.Printer;


namespace BBPrinterSampleCS
{   
    static class Program
    {
        [MTAThread]
        static void Main()
        {
            Application.Run(new BBPrinter());         
        }
    }   
}
