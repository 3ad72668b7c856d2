<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' Each job through Form1 as the program builds it, under Xvfb with a window manager, on the
''' device stand-in (stubs/device) with a fresh device folder.
''' </summary>
Public Class Form1Tests
    Implements IDisposable

    ''' <summary>
    ''' Sits at the root of the current drive; the constructor moves any existing copy aside and
    ''' Dispose deletes the test's copy and puts the saved bytes back, so each test begins with no
    ''' settings.
    ''' </summary>
    Private Const Settings As String = "\ayar.dll"
    ''' <summary>
    ''' xUnit builds a new instance for every test, so each test gets its own empty folder under the
    ''' temp path.
    ''' </summary>
    Private ReadOnly device As String = Path.Combine(Path.GetTempPath(), "syvivo-" & Guid.NewGuid().ToString("N"))
    Private ReadOnly spool As String = Path.Combine(device, "yazdir.txt")
    Private ReadOnly printed As String = Path.Combine(device, "printer.txt")
    Private ReadOnly swipe As String = Path.Combine(device, "card.txt")
    Private ReadOnly savedSettings As Byte()
    Private ReadOnly messages As New List(Of String)
    Private ReadOnly forms As New List(Of Form1)
    ''' <summary>
    ''' Ticks only while the UI thread pumps messages, which WaitFor does through
    ''' Application.DoEvents, so boxes shown during a wait are answered every 100 ms.
    ''' </summary>
    Private WithEvents boxCloser As New System.Windows.Forms.Timer With {.Interval = 100}

    Public Sub New()
        Directory.CreateDirectory(device)
        Environment.SetEnvironmentVariable("SELVEMEX_DEVICE", device)
        If File.Exists(Settings) Then
            savedSettings = File.ReadAllBytes(Settings)
            File.Delete(Settings)
        End If
        boxCloser.Start()
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        For Each form In forms
            ' Timer1 is stopped before closing, so no tick of the form runs while the device
            ' folder is deleted below.
            form.Timer1.Enabled = False
            form.Close()
        Next
        boxCloser.Dispose()
        ' File.Delete does nothing when the file is absent, so tests that never saved settings
        ' pass here too.
        File.Delete(Settings)
        If savedSettings IsNot Nothing Then File.WriteAllBytes(Settings, savedSettings)
        Directory.Delete(device, True)
    End Sub

    ''' <summary>Clicks OK on each message box the program shows, as its user would, and keeps its text.</summary>
    Private Sub boxCloser_Tick(sender As Object, e As EventArgs) Handles boxCloser.Tick
        ' ToArray takes a snapshot, because clicking OK closes the box and changes OpenForms
        ' during the loop.
        For Each box As Form In Application.OpenForms.Cast(Of Form)().ToArray()
            If box.GetType().Name = "MessageBoxForm" Then
                ' Reads a non-public field by reflection; if that field does not exist, GetField
                ' returns Nothing and this line throws.
                messages.Add(CStr(box.GetType().GetField("msgbox_text", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(box)))
                CType(box.Controls(0), Button).PerformClick()
            End If
        Next
    End Sub

    Private Function Start() As Form1
        Dim form As New Form1()
        forms.Add(form)
        form.Show()
        Return form
    End Function

    ''' <summary>Runs the program's message loop until the condition holds or the time is over.</summary>
    Private Shared Function WaitFor(condition As Func(Of Boolean), Optional seconds As Double = 10) As Boolean
        ' Returns False on timeout rather than failing, so a condition of Function() False simply
        ' pumps messages for a fixed time, as at 164 and 206.
        Dim deadline As Date = Now.AddSeconds(seconds)
        Do Until condition()
            If Now > deadline Then Return False
            Application.DoEvents()
            Thread.Sleep(20)
        Loop
        Return True
    End Function

    <Fact>
    Public Sub KaydetKeepsTheSettingsForTheNextStart()
        Dim form As Form1 = Start()
        form.txtyazdiryol.Text = spool
        form.txtokuyucu.Text = "1"
        form.chkbasla.Checked = True
        form.chkgizle.Checked = True
        form.Button3.PerformClick()
        ' One line per setting, in this order: spool path, reader text, then "1" for each checked
        ' box.
        Assert.Equal({spool, "1", "1", "1"}, File.ReadAllLines(Settings))

        ' Written before the second start, so the restored settings alone must make the new form
        ' print it.
        File.WriteAllText(spool, "FİŞ 1")
        Dim again As Form1 = Start()
        Assert.Equal(spool, again.txtyazdiryol.Text)
        Assert.Equal("1", again.txtokuyucu.Text)
        Assert.True(WaitFor(Function() Not again.Visible))
        Assert.True(WaitFor(Function() Not File.Exists(spool)))
        ' The printed copy gains a trailing LF after the file's own text.
        Assert.Equal("FİŞ 1" & vbLf, File.ReadAllText(printed))
    End Sub

    <Fact>
    Public Sub SistemiAcPrintsTheFileAndDeletesIt()
        Dim form As Form1 = Start()
        form.txtyazdiryol.Text = spool
        File.WriteAllText(spool, "SATIŞ FİŞİ" & vbCrLf & "TOPLAM 10,00")
        form.Button1.PerformClick()
        Assert.True(WaitFor(Function() Not File.Exists(spool)))
        Assert.Equal("SATIŞ FİŞİ" & vbCrLf & "TOPLAM 10,00" & vbLf, File.ReadAllText(printed))
    End Sub

    <Fact>
    Public Sub AnEmptyFileIsLeftAloneAndWithoutAPrinterTheFileIsKept()
        Dim form As Form1 = Start()
        form.txtyazdiryol.Text = spool
        File.WriteAllText(spool, "")
        form.Button1.PerformClick()
        ' Gives the program 2.5 seconds to act; an empty spool file must stay and nothing may be
        ' printed.
        WaitFor(Function() False, 2.5)
        Assert.True(File.Exists(spool))
        Assert.False(File.Exists(printed))

        ' Points the device at a folder that does not exist, so the printer cannot open; boxCloser
        ' captures the one message.
        Environment.SetEnvironmentVariable("SELVEMEX_DEVICE", Path.Combine(device, "none"))
        File.WriteAllText(spool, "FİŞ 2")
        Assert.True(WaitFor(Function() messages.Count > 0))
        Assert.Equal({"Yazıcı Açılamadı"}, messages)
        Assert.True(File.Exists(spool))
    End Sub

    <Fact>
    Public Sub ASpoolFileThatCannotBeReadIsToldAndTheCardReaderReopens()
        Dim form As Form1 = Start()
        form.txtyazdiryol.Text = spool
        Dim reader = CType(GetType(Form1).GetField("m_cardreader", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(form), Cydevik.SELVEMEX.CardReader.CardReader)
        ' FileShare.None holds an exclusive lock until the Using ends, so every read of the spool
        ' fails while the asserts run.
        Using held As New FileStream(spool, FileMode.Create, FileAccess.Write, FileShare.None)
            form.Button1.PerformClick()
            Assert.True(WaitFor(Function() messages.Count > 0))
            Assert.True(WaitFor(Function() reader.IsOpened()))
        End Using
    End Sub

    <Fact>
    Public Sub ASwipeTypesTheDigitsOfItsTrackThenEnter()
        Dim form As Form1 = Start()
        form.Button1.PerformClick()
        Dim typed As TextBox = FocusedTextBox()
        ' Only the digits of the second track are typed: ";4543123412341234=0912?" gives
        ' 45431234123412340912, then LF.
        File.WriteAllLines(swipe, {"%B4543123412341234^TEST/CARD^0912?", ";4543123412341234=0912?"})
        Assert.True(WaitFor(Function() typed.Text.EndsWith(vbLf)))
        Assert.Equal("45431234123412340912" & vbLf, typed.Text)
    End Sub

    <Fact>
    Public Sub TheSameSwipeWithinThreeSecondsOrAnEmptyOrNonNumericTrackTypesNothing()
        Dim form As Form1 = Start()
        form.Button1.PerformClick()
        Dim typed As TextBox = FocusedTextBox()
        File.WriteAllLines(swipe, {"", ";1111=22?"})
        Assert.True(WaitFor(Function() typed.Text.EndsWith(vbLf)))
        File.WriteAllLines(swipe, {"", ";1111=22?"})
        Assert.True(WaitFor(Function() Not File.Exists(swipe)))
        WaitFor(Function() False, 1)
        form.txtokuyucu.Text = ""
        File.WriteAllLines(swipe, {"", ";3333=44?"})
        Assert.True(WaitFor(Function() Not File.Exists(swipe)))
        WaitFor(Function() False, 1)
        form.Timer1.Enabled = False
        form.txtokuyucu.Text = "x"
        File.WriteAllLines(swipe, {"", ";5555=66?"})
        Assert.True(WaitFor(Function() Not File.Exists(swipe)))
        WaitFor(Function() False, 1)
        form.txtokuyucu.Text = "2"
        File.WriteAllLines(swipe, {"", ";7777=88?"})
        Assert.True(WaitFor(Function() typed.Text.EndsWith("88" & vbLf)))
        ' Only the first swipe and the one after the reader text is set to "2" reach the box; the
        ' repeat, the empty text and "x" are consumed without typing.
        Assert.Equal("111122" & vbLf & "777788" & vbLf, typed.Text)
    End Sub

    <Fact>
    Public Sub GizleHidesTheWindowAndAClickOnTheTrayIconShowsIt()
        Dim form As Form1 = Start()
        form.Button2.PerformClick()
        Assert.False(form.Visible)
        Dim tray As Object = GetType(Form1).GetField("notifyIcon", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(form)
        ' VB stores the delegate for a Public Event Click in a hidden field named ClickEvent;
        ' invoking it raises the click without a real tray.
        Dim click = CType(tray.GetType().GetField("ClickEvent", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(tray), EventHandler)
        click(tray, EventArgs.Empty)
        Assert.True(form.Visible)
    End Sub

    ''' <summary>A text box in another window, active and focused, for the typed keys to land in.</summary>
    Private Function FocusedTextBox() As TextBox
        Dim window As New Form()
        Dim box As New TextBox With {.Multiline = True, .AcceptsReturn = True, .Dock = DockStyle.Fill}
        window.Controls.Add(box)
        window.Show()
        window.Activate()
        box.Focus()
        ' SendKeys goes to the active window, so the test waits until this window is active and
        ' the box has focus.
        Assert.True(WaitFor(Function() Form.ActiveForm Is window AndAlso box.Focused))
        Return box
    End Function
End Class
