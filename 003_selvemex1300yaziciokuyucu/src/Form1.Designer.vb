<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class Form1
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(Form1))
        Me.Button1 = New System.Windows.Forms.Button
        Me.txtyazdiryol = New System.Windows.Forms.TextBox
        Me.Button3 = New System.Windows.Forms.Button
        Me.txtokuyucu = New System.Windows.Forms.TextBox
        Me.Timer1 = New System.Windows.Forms.Timer
        Me.Label1 = New System.Windows.Forms.Label
        Me.Label2 = New System.Windows.Forms.Label
        Me.chkbasla = New System.Windows.Forms.CheckBox
        Me.chkgizle = New System.Windows.Forms.CheckBox
        Me.Button2 = New System.Windows.Forms.Button
        Me.Timer2 = New System.Windows.Forms.Timer
        Me.SuspendLayout()
        '
        'Button1
        '
        Me.Button1.Location = New System.Drawing.Point(4, 110)
        Me.Button1.Name = "Button1"
        Me.Button1.Size = New System.Drawing.Size(169, 20)
        Me.Button1.TabIndex = 0
        Me.Button1.Text = "Sistemi Aç"
        '
        'txtyazdiryol
        '
        Me.txtyazdiryol.Location = New System.Drawing.Point(78, 8)
        Me.txtyazdiryol.Name = "txtyazdiryol"
        Me.txtyazdiryol.Size = New System.Drawing.Size(160, 21)
        Me.txtyazdiryol.TabIndex = 1
        Me.txtyazdiryol.Text = "\yazdir.txt"
        '
        'Button3
        '
        Me.Button3.Location = New System.Drawing.Point(179, 110)
        Me.Button3.Name = "Button3"
        Me.Button3.Size = New System.Drawing.Size(56, 20)
        Me.Button3.TabIndex = 5
        Me.Button3.Text = "Kaydet"
        '
        'txtokuyucu
        '
        Me.txtokuyucu.Location = New System.Drawing.Point(78, 35)
        Me.txtokuyucu.Name = "txtokuyucu"
        Me.txtokuyucu.Size = New System.Drawing.Size(160, 21)
        Me.txtokuyucu.TabIndex = 4
        Me.txtokuyucu.Text = "2"
        '
        'Timer1
        '
        Me.Timer1.Interval = 850
        '
        'Label1
        '
        Me.Label1.Font = New System.Drawing.Font("Tahoma", 8.0!, System.Drawing.FontStyle.Regular)
        Me.Label1.Location = New System.Drawing.Point(4, 8)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(68, 20)
        Me.Label1.Text = "Dosya Yolu"
        '
        'Label2
        '
        Me.Label2.Location = New System.Drawing.Point(4, 36)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(68, 20)
        Me.Label2.Text = "Track No"
        '
        'chkbasla
        '
        Me.chkbasla.Font = New System.Drawing.Font("Tahoma", 8.0!, System.Drawing.FontStyle.Regular)
        Me.chkbasla.Location = New System.Drawing.Point(4, 60)
        Me.chkbasla.Name = "chkbasla"
        Me.chkbasla.Size = New System.Drawing.Size(233, 20)
        Me.chkbasla.TabIndex = 6
        Me.chkbasla.Text = "Açılışta otomatik olarak çalışmaya başla"
        '
        'chkgizle
        '
        Me.chkgizle.Font = New System.Drawing.Font("Tahoma", 8.0!, System.Drawing.FontStyle.Regular)
        Me.chkgizle.Location = New System.Drawing.Point(4, 84)
        Me.chkgizle.Name = "chkgizle"
        Me.chkgizle.Size = New System.Drawing.Size(233, 20)
        Me.chkgizle.TabIndex = 7
        Me.chkgizle.Text = "Açılışta gizle"
        '
        'Button2
        '
        Me.Button2.Location = New System.Drawing.Point(4, 136)
        Me.Button2.Name = "Button2"
        Me.Button2.Size = New System.Drawing.Size(231, 20)
        Me.Button2.TabIndex = 8
        Me.Button2.Text = "Gizle"
        '
        'Timer2
        '
        Me.Timer2.Interval = 250
        '
        'Form1
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(96.0!, 96.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi
        Me.AutoScroll = True
        Me.ClientSize = New System.Drawing.Size(240, 294)
        Me.Controls.Add(Me.Button2)
        Me.Controls.Add(Me.chkgizle)
        Me.Controls.Add(Me.chkbasla)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.Button3)
        Me.Controls.Add(Me.txtokuyucu)
        Me.Controls.Add(Me.txtyazdiryol)
        Me.Controls.Add(Me.Button1)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Name = "Form1"
        Me.Text = "Syvivo 1.01"
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents Button1 As System.Windows.Forms.Button
    Friend WithEvents txtyazdiryol As System.Windows.Forms.TextBox
    Friend WithEvents Button3 As System.Windows.Forms.Button
    Friend WithEvents txtokuyucu As System.Windows.Forms.TextBox
    Friend WithEvents Timer1 As System.Windows.Forms.Timer
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents chkbasla As System.Windows.Forms.CheckBox
    Friend WithEvents chkgizle As System.Windows.Forms.CheckBox
    Friend WithEvents Button2 As System.Windows.Forms.Button
    Friend WithEvents Timer2 As System.Windows.Forms.Timer

End Class
