/*
 * Declares a callback delegate that takes an unsigned argument and a data string.
 */
using System.Windows.Forms;


namespace Cydevik.SELVEMEX.CardReader
{
    public delegate void CardReaderCallbackFunc(uint arg,string data);
}
