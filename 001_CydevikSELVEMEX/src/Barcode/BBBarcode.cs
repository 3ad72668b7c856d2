using System.Windows.Forms;


namespace Cydevik.SELVEMEX.Barcode
{
    // delegation for Barcodereader
    public delegate void BarcodeCallbackFunc(string data, byte type, int args);
}
