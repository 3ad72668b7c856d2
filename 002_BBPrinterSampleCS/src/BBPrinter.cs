/*
 * A Windows Forms window that drives one shared Printer object from buttons and drop-down lists.
 * The user opens the device with Open(0). The print buttons send text, a barcode, a bitmap or a
 * composed drawing surface, show success or failure in lbState, then poll WaitUntilPrintEnd once a
 * second while it returns 3. Each option list stores a density, line-spacing or font setting and
 * then calls Init; the density and spacing lists also read the value back to choose the label.
 * Every handler runs on the UI thread and uses the same BBPrint field.
 */
using System;
using System.Drawing;
using System.Threading;
using System.Windows.Forms;
using Cydevik.SELVEMEX.Printer;  //to use Printer Class

namespace BBPrinterSampleCS
{
    public class BBPrinter : System.Windows.Forms.Form
    {
        private System.Windows.Forms.Button btOpen;
        private System.Windows.Forms.Button btClose;
        private System.Windows.Forms.Button btTextPrint;
        private System.Windows.Forms.Button btPrintBarcode;
        private System.Windows.Forms.Button btPrintBMP;
        private System.Windows.Forms.Button btUntilMark;
        private System.Windows.Forms.Label label1;
        private System.Windows.Forms.Label label2;
        private System.Windows.Forms.ComboBox cbDensity;
        private System.Windows.Forms.Label label3;
        private System.Windows.Forms.ComboBox cbSpacing;
        private System.Windows.Forms.Label label4;
        private System.Windows.Forms.ComboBox cbPonttype;
        private System.Windows.Forms.Label label5;
        private System.Windows.Forms.ComboBox cbPontTypeEx;
        private System.Windows.Forms.Label lbState;
        private System.Windows.Forms.Button btDCPrint;

        // To Control Printer
        private Printer BBPrint = new Printer();
        private System.ComponentModel.IContainer components = null;

        public BBPrinter()
        {
            InitializeComponent();
        }

        private void btOpen_Click(object sender, System.EventArgs e)
        {
            // Open(0) reports failure by returning false, and Update repaints the label at once
            // instead of waiting until the handler returns.
            if (BBPrint.Open(0) == false) //To Open Printer
                lbState.Text = "[ Printer Open Fail! ]";
            else
                lbState.Text = "[ Printer Open ]";
            this.Update();
        }

        private void btClose_Click(object sender, System.EventArgs e)
        {
            // Close's result is not checked, so the label reads closed in every case.
            BBPrint.Close();    // To Close Printer
            lbState.Text = "[ Printer Close ]";
        }

        private void btTextPrint_Click(object sender, System.EventArgs e)
        {
            // There is no Update call here, so the new label text is only painted after the wait
            // loop below ends and the handler returns.
            if (BBPrint.PrintText("CYDEVIK PRINTER\nTEST", 27) == true)
            {
                lbState.Text = "[ Print Text ]";
            }
            else
                lbState.Text = "[ Print Text Fail! ]";         
            // Sleeps one second per pass for as long as WaitUntilPrintEnd returns 3; any other
            // value ends the loop, and the form does not respond until then.
            while (BBPrint.WaitUntilPrintEnd() == 3) // Wait Until Print Will Be Completed
            {     
                System.Threading.Thread.Sleep(1000);
            }
        }

        private void btPrintBarcode_Click(object sender, System.EventArgs e)
        {
            // Prints the ten-digit string with the Code 128 and centre-alignment constants; the
            // label shows only whether the call returned true.
            if (BBPrint.PrintBarcode("0123456789", 75, Printer.BARCODE_WIDTH_NORMAL, Printer.BARCODE_CODE128, Printer.BARCODE_ALIGN_CENTER) == true)
            {
                lbState.Text = "[ Print Barcode ]";
            }
            else
                lbState.Text = "[ Print Barcode Fail! ]";
            while (BBPrint.WaitUntilPrintEnd() == 3) // Wait Until Print Will Be Completed
            {
                System.Threading.Thread.Sleep(1000);
            }
        }

        private void btPrintBMP_Click(object sender, System.EventArgs e)
        {
            // The leading backslash makes this a rooted path, so the file is not looked up
            // relative to the program's folder.
            if (BBPrint.PrintBitmap("\\PrinterReceipt_logobw.bmp", 24) == true)
                lbState.Text = "[ Print Bitmap ]";
            else
                lbState.Text = "[ Print Bitmap Fail! ]";
            while (BBPrint.WaitUntilPrintEnd() == 3) // Wait Until Print Will Be Completed
            {             
                System.Threading.Thread.Sleep(1000);
            }
        }

        private void btUntilMark_Click(object sender, System.EventArgs e)
        {
            // FeedUntilMark returns a status code that is compared with Printer.SUCCESS; unlike
            // the print handlers, no wait loop follows.
            if (Printer.SUCCESS == BBPrint.FeedUntilMark()) //Feed Until the black rectangle detected on page
            {
                lbState.Text = "[ Print Until Mark ]";
            }
            else
            {
                lbState.Text = "[ Print Until Mark Fail! ]";
            }
        }

        /// <summary>
        /// Indexes 0, 1 and 2 map to the MIN, DEFAULT and MAX constants in the order the designer
        /// adds the items; an index of -1 sets nothing, but Init and the read-back still run.
        /// </summary>
        private void cbDensity_SelectedIndexChanged(object sender, System.EventArgs e)
        { 
            uint nDensity;
            //Set Density With Percentage
            if (cbDensity.SelectedIndex == 0)
                BBPrint.SetDensity(Printer.DENSITY_MIN);
            else if (cbDensity.SelectedIndex == 1)
                BBPrint.SetDensity(Printer.DENSITY_DEFAULT);
            else if (cbDensity.SelectedIndex == 2)
                BBPrint.SetDensity(Printer.DENSITY_MAX);

            // Init is called after the new value is set and before it is read back.
            BBPrint.Init();

            //Check Density
            nDensity = 0;
            // nDensity starts at 0, so if GetDensity writes a value that matches none of the three
            // constants, lbState keeps its previous text.
            BBPrint.GetDensity(ref nDensity);
            if (nDensity == Printer.DENSITY_MIN)
                lbState.Text = "[ DENSITY MIN ]";
            else if (nDensity == Printer.DENSITY_DEFAULT)
                lbState.Text = "[ DENSITY DEFAULT ]";
            else if (nDensity == Printer.DENSITY_MAX)
                lbState.Text = "[ DENSITY MAX ]";
            this.Update();
        }

        private void cbSpacing_SelectedIndexChanged(object sender, System.EventArgs e)
        {        
            uint nLineSpacing;
            //Set LineSpacing
            if (cbSpacing.SelectedIndex == 0)
                BBPrint.SetLineSpacing(24);
            else if (cbSpacing.SelectedIndex == 1)
                BBPrint.SetLineSpacing(Printer.LINESPACING_DEFAULT);
            else if (cbSpacing.SelectedIndex == 2)
                BBPrint.SetLineSpacing(Printer.LINESPACING_MAX);

            BBPrint.Init();

            nLineSpacing = 0;
            BBPrint.GetLineSpacing(ref nLineSpacing);
            // The literal 24 must stay equal to the value set for index 0, or choosing MIN leaves
            // the label unchanged.
            if (nLineSpacing == 24)
                lbState.Text = "[ LINESPACING MIN ]";
            else if (nLineSpacing == Printer.LINESPACING_DEFAULT)
                lbState.Text = "[ LINESPACING DEFAULT ]";
            else if (nLineSpacing == Printer.LINESPACING_MAX)
                lbState.Text = "[ LINESPACING MAX ]";
            this.Update();     
        }

        private void cbPonttype_SelectedIndexChanged(object sender, System.EventArgs e)
        {
            //Set PontType
            if (cbPonttype.SelectedIndex == 0)
            {
                // Unlike density and spacing, the label here comes from the chosen index and is
                // not read back; Init runs even when no index matches.
                BBPrint.RegisterFontType(Printer.FONTTYPE_42);
                lbState.Text = "[ FONT TYPE 42 ]";
            }
            else if (cbPonttype.SelectedIndex == 1)
            {
                BBPrint.RegisterFontType(Printer.FONTTYPE_40);
                lbState.Text = "[ FONT TYPE 40 ]";
            }
            else if (cbPonttype.SelectedIndex == 2)
            {
                BBPrint.RegisterFontType(Printer.FONTTYPE_32);
                lbState.Text = "[ FONT TYPE 32 ]";
            }
            BBPrint.Init();
            this.Update();
        }

        private void cbPontTypeEx_SelectedIndexChanged(object sender, System.EventArgs e)
        {
            //Set PontTypeEx    
            if (cbPontTypeEx.SelectedIndex == 0)
            {
                // Offers the same three sizes as the font-type list but registers them with the
                // ASCII set, and uses the same label texts, so lbState does not show which list
                // made the change.
                BBPrint.RegisterFontFromSet(Printer.FONTSET_ASCII, Printer.FONTTYPE_42);
                lbState.Text = "[ FONT TYPE 42 ]";
            }
            else if (cbPontTypeEx.SelectedIndex == 1)
            {
                BBPrint.RegisterFontFromSet(Printer.FONTSET_ASCII, Printer.FONTTYPE_40);
                lbState.Text = "[ FONT TYPE 40 ]";
            }
            else if (cbPontTypeEx.SelectedIndex == 2)
            {
                BBPrint.RegisterFontFromSet(Printer.FONTSET_ASCII, Printer.FONTTYPE_32);
                lbState.Text = "[ FONT TYPE 32 ]";
            }
            BBPrint.Init();
            this.Update();   
        }

        private void btDCPrint_Click(object sender, System.EventArgs e) //To Printer Memory DC
        {
            // The fields use LOGFONT names: height 20, width 8, weight 400, underline and
            // strike-out on, face Times New Roman.
            FONTINFO Font = new FONTINFO();

            Font.lfHeight = 20;
            Font.lfWidth = 8;
            Font.lfEscapement = 0;
            Font.lfOrientation = 0;
            Font.lfWeight = 400;
            Font.lfItalic = 0;
            Font.lfUnderline = 1;
            Font.lfStrikeOut = 1;
            Font.lfCharSet = 1;
            Font.lfOutPrecision = 0;
            Font.lfClipPrecision = 1;
            Font.lfQuality = 0;
            Font.lfPitchAndFamily = 0;
            Font.lfFaceName = "Times New Roman";

            // The steps must run in this order: create the 384 by 384 DC, register the font, draw
            // the bitmaps and text into it, print it and delete it, then wait.
            BBPrint.CreateDC(384, 384);
            BBPrint.SetFont(ref Font);     //Register Font to Printer Class
            // Across the five BitBlt calls only the file and the second and third arguments change
            // (0, 128 or 256 and 0 or 170); the text is drawn after the first bitmap.
            BBPrint.BitBlt("\\1.bmp", 0, 0, 400, 200, 0, 0, 13369376);
            String DCText = "This is Test Program For New Printer Function";
            BBPrint.DrawText(DCText, -1, 128, 0, 256, 360, 262160);
            BBPrint.BitBlt("\\2.bmp", 256, 0, 400, 200, 0, 0, 13369376);
            BBPrint.BitBlt("\\3.bmp", 0, 170, 400, 200, 0, 0, 13369376);
            BBPrint.BitBlt("\\4.bmp", 128, 170, 400, 200, 0, 0, 13369376);
            BBPrint.BitBlt("\\5.bmp", 256, 170, 400, 200, 0, 0, 13369376);
            BBPrint.PrintDC();
            BBPrint.DeleteDC();
            while (BBPrint.WaitUntilPrintEnd() == 3)
            {
                System.Threading.Thread.Sleep(1000);
            }
        }

        protected override void Dispose(bool disposing)
        {
            // InitializeComponent never assigns components, so it stays null and only base.Dispose
            // does work here.
            if (disposing && (components != null))
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        #region Windows Designer generated code
        /// <summary>
        /// The order of items in each list fixes the SelectedIndex values the handlers test; layout
        /// is suspended until every control has been added.
        /// </summary>
        private void InitializeComponent()
        {
            this.btOpen = new System.Windows.Forms.Button();
            this.btClose = new System.Windows.Forms.Button();
            this.btTextPrint = new System.Windows.Forms.Button();
            this.btPrintBarcode = new System.Windows.Forms.Button();
            this.btPrintBMP = new System.Windows.Forms.Button();
            this.btUntilMark = new System.Windows.Forms.Button();
            this.label1 = new System.Windows.Forms.Label();
            this.label2 = new System.Windows.Forms.Label();
            this.cbDensity = new System.Windows.Forms.ComboBox();
            this.label3 = new System.Windows.Forms.Label();
            this.cbSpacing = new System.Windows.Forms.ComboBox();
            this.label4 = new System.Windows.Forms.Label();
            this.cbPonttype = new System.Windows.Forms.ComboBox();
            this.label5 = new System.Windows.Forms.Label();
            this.cbPontTypeEx = new System.Windows.Forms.ComboBox();
            this.lbState = new System.Windows.Forms.Label();
            this.btDCPrint = new System.Windows.Forms.Button();
            this.SuspendLayout();
            // btOpen
            this.btOpen.Location = new System.Drawing.Point(8, 4);
            this.btOpen.Name = "btOpen";
            this.btOpen.Size = new System.Drawing.Size(87, 20);
            this.btOpen.TabIndex = 0;
            this.btOpen.Text = "Printer Open";
            this.btOpen.Click += new System.EventHandler(this.btOpen_Click);
            // btClose
            this.btClose.Location = new System.Drawing.Point(105, 4);
            this.btClose.Name = "btClose";
            this.btClose.Size = new System.Drawing.Size(87, 20);
            this.btClose.TabIndex = 1;
            this.btClose.Text = "Printer Clsoe";
            this.btClose.Click += new System.EventHandler(this.btClose_Click);
            // btTextPrint
            this.btTextPrint.Location = new System.Drawing.Point(8, 30);
            this.btTextPrint.Name = "btTextPrint";
            this.btTextPrint.Size = new System.Drawing.Size(87, 20);
            this.btTextPrint.TabIndex = 2;
            this.btTextPrint.Text = "Print Text";
            this.btTextPrint.Click += new System.EventHandler(this.btTextPrint_Click);
            // btPrintBarcode
            this.btPrintBarcode.Location = new System.Drawing.Point(105, 30);
            this.btPrintBarcode.Name = "btPrintBarcode";
            this.btPrintBarcode.Size = new System.Drawing.Size(87, 20);
            this.btPrintBarcode.TabIndex = 3;
            this.btPrintBarcode.Text = "Print Barcode";
            this.btPrintBarcode.Click += new System.EventHandler(this.btPrintBarcode_Click);
            // btPrintBMP
            this.btPrintBMP.Location = new System.Drawing.Point(8, 56);
            this.btPrintBMP.Name = "btPrintBMP";
            this.btPrintBMP.Size = new System.Drawing.Size(87, 20);
            this.btPrintBMP.TabIndex = 4;
            this.btPrintBMP.Text = "Print Bitmap";
            this.btPrintBMP.Click += new System.EventHandler(this.btPrintBMP_Click);
            // btUntilMark
            this.btUntilMark.Location = new System.Drawing.Point(105, 56);
            this.btUntilMark.Name = "btUntilMark";
            this.btUntilMark.Size = new System.Drawing.Size(87, 20);
            this.btUntilMark.TabIndex = 5;
            this.btUntilMark.Text = "Until Mark";
            this.btUntilMark.Click += new System.EventHandler(this.btUntilMark_Click);
            // label1
            this.label1.Location = new System.Drawing.Point(10, 106);
            this.label1.Name = "label1";
            this.label1.Size = new System.Drawing.Size(180, 20);
            this.label1.Text = "<< Printer Option >>";
            this.label1.TextAlign = System.Drawing.ContentAlignment.TopCenter;
            // label2
            this.label2.Location = new System.Drawing.Point(8, 124);
            this.label2.Name = "label2";
            this.label2.Size = new System.Drawing.Size(87, 20);
            this.label2.Text = "Set Density";
            // cbDensity
            this.cbDensity.Items.Add("MIN(60%)");
            this.cbDensity.Items.Add("DEFAULT(90%)");
            this.cbDensity.Items.Add("MAX(140%)");
            this.cbDensity.Location = new System.Drawing.Point(105, 122);
            this.cbDensity.Name = "cbDensity";
            this.cbDensity.Size = new System.Drawing.Size(87, 23);
            this.cbDensity.TabIndex = 8;
            this.cbDensity.SelectedIndexChanged += new System.EventHandler(this.cbDensity_SelectedIndexChanged);
            // label3
            this.label3.Location = new System.Drawing.Point(8, 149);
            this.label3.Name = "label3";
            this.label3.Size = new System.Drawing.Size(109, 20);
            this.label3.Text = "Set LineSpacing";
            // cbSpacing
            this.cbSpacing.Items.Add("MIN");
            this.cbSpacing.Items.Add("DEFAULT");
            this.cbSpacing.Items.Add("MAX");
            this.cbSpacing.Location = new System.Drawing.Point(105, 148);
            this.cbSpacing.Name = "cbSpacing";
            this.cbSpacing.Size = new System.Drawing.Size(87, 23);
            this.cbSpacing.TabIndex = 10;
            this.cbSpacing.SelectedIndexChanged += new System.EventHandler(this.cbSpacing_SelectedIndexChanged);
            // label4
            this.label4.Location = new System.Drawing.Point(8, 175);
            this.label4.Name = "label4";
            this.label4.Size = new System.Drawing.Size(100, 20);
            this.label4.Text = "Set PontType";
            // cbPonttype
            this.cbPonttype.Items.Add("TYPE_42");
            this.cbPonttype.Items.Add("TYPE_40");
            this.cbPonttype.Items.Add("TYPE_32");
            this.cbPonttype.Location = new System.Drawing.Point(105, 174);
            this.cbPonttype.Name = "cbPonttype";
            this.cbPonttype.Size = new System.Drawing.Size(87, 23);
            this.cbPonttype.TabIndex = 12;
            this.cbPonttype.SelectedIndexChanged += new System.EventHandler(this.cbPonttype_SelectedIndexChanged);
            // label5
            this.label5.Location = new System.Drawing.Point(8, 200);
            this.label5.Name = "label5";
            this.label5.Size = new System.Drawing.Size(100, 20);
            this.label5.Text = "Set PontTypeEx";
            // cbPontTypeEx
            this.cbPontTypeEx.Items.Add("TYPE_42");
            this.cbPontTypeEx.Items.Add("TYPE_40");
            this.cbPontTypeEx.Items.Add("TYPE_32");
            this.cbPontTypeEx.Location = new System.Drawing.Point(105, 200);
            this.cbPontTypeEx.Name = "cbPontTypeEx";
            this.cbPontTypeEx.Size = new System.Drawing.Size(87, 23);
            this.cbPontTypeEx.TabIndex = 14;
            this.cbPontTypeEx.SelectedIndexChanged += new System.EventHandler(this.cbPontTypeEx_SelectedIndexChanged);
            // lbState
            this.lbState.Location = new System.Drawing.Point(8, 223);
            this.lbState.Name = "lbState";
            this.lbState.Size = new System.Drawing.Size(184, 20);
            this.lbState.Text = "[ Printer State ]";
            this.lbState.TextAlign = System.Drawing.ContentAlignment.TopRight;
            // btDCPrint
            this.btDCPrint.Location = new System.Drawing.Point(8, 82);
            this.btDCPrint.Name = "btDCPrint";
            this.btDCPrint.Size = new System.Drawing.Size(87, 20);
            this.btDCPrint.TabIndex = 20;
            this.btDCPrint.Text = "DC Print";
            this.btDCPrint.Click += new System.EventHandler(this.btDCPrint_Click);
            // BBPrinter
            this.AutoScaleDimensions = new System.Drawing.SizeF(96F, 96F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi;
            this.ClientSize = new System.Drawing.Size(201, 242);
            this.Controls.Add(this.btDCPrint);
            this.Controls.Add(this.lbState);
            this.Controls.Add(this.cbPontTypeEx);
            this.Controls.Add(this.label5);
            this.Controls.Add(this.cbPonttype);
            this.Controls.Add(this.label4);
            this.Controls.Add(this.cbSpacing);
            this.Controls.Add(this.label3);
            this.Controls.Add(this.cbDensity);
            this.Controls.Add(this.label2);
            this.Controls.Add(this.label1);
            this.Controls.Add(this.btUntilMark);
            this.Controls.Add(this.btPrintBMP);
            this.Controls.Add(this.btPrintBarcode);
            this.Controls.Add(this.btTextPrint);
            this.Controls.Add(this.btClose);
            this.Controls.Add(this.btOpen);
            this.Name = "BBPrinter";
            this.Text = "BBPrinterSampleCS";
            this.ResumeLayout(false);
        }
        #endregion
    }
}
