' Prints text files dropped at a configured path on the device printer, and types card-reader
' track data into whatever control has focus as digit keystrokes. Timer1 polls the file; each tick
' closes the card reader, prints and deletes the file, then reopens the reader and restarts its
' asynchronous read. The reader calls Callback, which hands off to bilgioku on the UI thread,
' which fetches the track and passes it to yaz. Four settings are saved to a text file in a fixed
' line order and restored at load.
Imports Cydevik.SELVEMEX.CardReader
Imports OpenNETCF.Windows.Forms

Public Class Form1


    Dim sonyazdirilan As String
    Dim yazici As New Cydevik.SELVEMEX.Printer.Printer
    Dim notifyIcon As OpenNETCF.Windows.Forms.NotifyIcon
    Dim m_cardreader As New Cydevik.SELVEMEX.CardReader.CardReader
    Dim ilk As Date

    ''' <summary>
    ''' Writes the settings in the order AyarlariniOku reads them: print-file path, track number,
    ''' auto-start flag, hide flag. Flags are stored as "1" or "0", and any earlier file is
    ''' overwritten.
    ''' </summary>
    Public Sub ayarlariYaz()
        Dim strWrite As System.IO.StreamWriter = System.IO.File.CreateText("\ayar.dll")
        strWrite.WriteLine(txtyazdiryol.Text)
        strWrite.WriteLine(txtokuyucu.Text)
        strWrite.WriteLine(IIf(chkbasla.Checked = True, "1", "0"))
        strWrite.WriteLine(IIf(chkgizle.Checked = True, "1", "0"))
        strWrite.Close()
    End Sub

    ''' <summary>
    ''' If the settings file is missing, the controls keep their designer values. A flag comes on
    ''' only when its line trims to "1".
    ''' </summary>
    Public Sub AyarlariniOku()
        If System.IO.File.Exists("\ayar.dll") = True Then
            Dim strRead As System.IO.StreamReader = System.IO.File.OpenText("\ayar.dll")
            txtyazdiryol.Text = Trim(strRead.ReadLine)
            txtokuyucu.Text = Trim(strRead.ReadLine)
            chkbasla.Checked = IIf(Trim(strRead.ReadLine) = "1", True, False)
            chkgizle.Checked = IIf(Trim(strRead.ReadLine) = "1", True, False)
            strRead.Close()
        End If
    End Sub

    ''' <summary>
    ''' Returns "" when the file is missing or holds only whitespace. Timer1_Tick takes "" to mean
    ''' there is nothing to print.
    ''' </summary>
    Public Function dosyaOku(ByVal dosya As String) As String
        bekle(50)
        Dim yaz As String = ""
        If System.IO.File.Exists(dosya) = True Then
            Dim txtoku As New System.IO.StreamReader(dosya, System.Text.Encoding.Default)
            yaz = Trim(txtoku.ReadToEnd)
            txtoku.Close()
        End If
        Return yaz
    End Function

    Public Sub dosyaSil(ByVal dosya As String)
        If System.IO.File.Exists(dosya) = True Then
            System.IO.File.Delete(dosya)
        End If
    End Sub


    ''' <summary>
    ''' Settings are loaded before the timers are enabled because the restored checkboxes decide
    ''' which timers start.
    ''' </summary>
    Private Sub Form1_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        AyarlariniOku()
        nesneleriHazirla()
        If chkbasla.Checked = True Then
            Timer1.Enabled = True
        End If
        If chkgizle.Checked = True Then
            Timer2.Enabled = True
        End If
    End Sub


    Private Sub notifyIcon_Click(ByVal sender As Object, ByVal e As EventArgs)
        Me.Visible = True
    End Sub


    Private Sub notifyIcon_DoubleClick(ByVal sender As Object, ByVal e As EventArgs)
    End Sub

    Public Sub nesneleriHazirla()
        notifyIcon = New OpenNETCF.Windows.Forms.NotifyIcon
        notifyIcon.Text = "Syvivo"
        notifyIcon.Icon = Me.Icon
        notifyIcon.Visible = True
        AddHandler notifyIcon.Click, AddressOf notifyIcon_Click
        AddHandler notifyIcon.DoubleClick, AddressOf notifyIcon_DoubleClick
    End Sub


    ''' <summary>
    ''' The timer is turned off for the whole tick, so a slow print cannot start a second tick. It
    ''' is turned on again at the end, even after an error.
    ''' </summary>
    Private Sub Timer1_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Timer1.Tick
        Timer1.Enabled = False
        Try

            okuyucuKapat()
            bekle(50)
            Dim soketyazdir As String = dosyaOku(txtyazdiryol.Text)
            If soketyazdir <> "" Then
                bekle(50)
                If yazici.Open(0) = True Then
                    yazici.SetLineSpacing(5)
                    yazici.RegisterFontType(0)
                    yazici.PrintText(soketyazdir, 0)
                    yazici.WaitUntilPrintEnd()
                    ' The file is deleted only after the print finishes. If the printer fails to
                    ' open, the file stays and is retried on the next tick.
                    dosyaSil(txtyazdiryol.Text)
                    yazici.Close()
                Else
                    MsgBox("Yazıcı Açılamadı")
                End If
                ' On the success path the printer is already closed, so this matters only when an
                ' open attempt leaves it open.
                If yazici.IsOpened = True Then
                    yazici.Close()
                End If
            End If
            bekle(50)
            okuyucuAc()
            bekle(50)


        Catch ex As Exception
            ' What failed is told, and the card reader closed above is opened again.
            okuyucuAc()
            MsgBox(ex.Message)
        End Try
        Timer1.Enabled = True
    End Sub

    Private Sub Button2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        ayarlariYaz()
    End Sub

    Private Sub Button3_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button3.Click
        ayarlariYaz()
    End Sub

    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click
        Timer1.Enabled = True
    End Sub

    Public Delegate Sub okulan()
    
    ''' <summary>
    ''' This single delegate instance is passed to every StartAsyncReadData call in okuyucuAc.
    ''' </summary>
    Dim func As New CardReaderCallbackFunc(AddressOf Callback)

    ''' <summary>
    ''' Runs on the reader's side and ignores the data it is given apart from checking it is empty.
    ''' bilgioku re-fetches the track on the UI thread, where txtokuyucu and SendKeys can be used.
    ''' </summary>
    Sub Callback(ByVal arg As UInteger, ByVal data As String)
        If data = "" Then Return
        Me.Invoke(New okulan(AddressOf bilgioku))
    End Sub

    ''' <summary>
    ''' Only digits are sent, followed by Enter. For example, "A12-3" sends 1, 2, 3 and then Enter.
    ''' </summary>
    Sub yaz(ByVal data As String)
        Dim say As Integer
        Dim sayi As String
        sayi = "0123456789"
        For say = 0 To data.Length - 1
            If InStr(sayi, data(say)) > 0 Then
                OpenNETCF.Windows.Forms.SendKeys.Send(data(say))
            End If
        Next
        OpenNETCF.Windows.Forms.SendKeys.Send(ControlChars.Cr)
    End Sub


    Private Sub Button4_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)

    End Sub

    Public Sub okuyucuAc()

        bekle(50)

        If (m_cardreader.IsOpened()) Then
            MessageBox.Show("Cardreader port already opened")
        Else
            If (Not m_cardreader.Open(0)) Then
                MessageBox.Show("CardReader Port Open Error")
            End If
        End If
        ' Asynchronous reading starts even when the open attempt failed.
        m_cardreader.StartAsyncReadData(func, 0)

    End Sub

    Public Sub okuyucuKapat()

        bekle(50)

        ' Close errors are swallowed, so Timer1_Tick can go on to print even if the reader
        ' misbehaves.
        If (Not (m_cardreader Is Nothing)) Then
            If (m_cardreader.IsOpened()) Then
                Try

                Catch ex As System.Exception

                End Try
                'As in PocketPC, Dotnet also need to close and dispose CardReader object to save power.
                Try
                    If (m_cardreader.IsOpened = True) Then m_cardreader.Close()
                Catch ex As System.Exception

                End Try
            End If
        End If


    End Sub

    Private Sub Form1_Closing(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles MyBase.Closing
        notifyIcon.Dispose()
        okuyucuKapat()
    End Sub
    ''' <summary>
    ''' The same track is typed only once within 3 seconds of the last send. For example, identical
    ''' reads at 1 s and 2.5 s send once, and a read at 4 s sends again. ilk starts at the default
    ''' date, so the first read always sends.
    ''' </summary>
    Sub bilgioku()
        If Not (m_cardreader Is Nothing) Then
            ' An empty track number, or one that is not a whole number of 0 or more, is not read.
            Dim trackIndex As UInteger
            If Not UInteger.TryParse(txtokuyucu.Text, trackIndex) Then Exit Sub
            Dim buffer As New System.Text.StringBuilder(1024)
            ' Both the buffer capacity and the length given to GetTrackData are 1024.
            Dim length As Integer = 1024

            If (m_cardreader.GetTrackData(trackIndex, buffer, length)) Then
                If Not buffer.ToString = "" Then
                    If Now.Subtract(ilk).TotalSeconds > 3 Then
                        sonyazdirilan = ""
                    End If
                    If Not sonyazdirilan = buffer.ToString() Then
                        yaz(buffer.ToString)
                        sonyazdirilan = buffer.ToString
                        ilk = Now
                    End If
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Blocks the calling thread. When called from timer ticks, this freezes the form for that
    ''' time.
    ''' </summary>
    Sub bekle(Optional ByVal sure As Integer = 50)
        System.Threading.Thread.Sleep(sure)
    End Sub

    Private Sub Button2_Click_1(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button2.Click
        Me.Visible = False
    End Sub

    ''' <summary>
    ''' Hides the form once at startup; clicking the tray icon shows it again.
    ''' </summary>
    Private Sub Timer2_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Timer2.Tick
        Me.Visible = False
        Timer2.Enabled = False
    End Sub
End Class
