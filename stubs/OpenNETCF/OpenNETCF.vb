' Stand-in for OpenNETCF.Windows.Forms, the Windows CE forms extensions that no package registry
' serves: only the members that selvemex1300yaziciokuyucu's Form1 calls, handing on to
' System.Windows.Forms, which does that work here.
Namespace OpenNETCF.Windows.Forms

    ''' <summary>A tray icon, handed on to System.Windows.Forms.NotifyIcon.</summary>
    Public Class NotifyIcon
        Implements IDisposable

        Private ReadOnly trayIcon As New Global.System.Windows.Forms.NotifyIcon()

        Public Event Click As EventHandler
        Public Event DoubleClick As EventHandler

        Public Sub New()
            AddHandler trayIcon.Click, Sub(sender, e) RaiseEvent Click(Me, e)
            AddHandler trayIcon.DoubleClick, Sub(sender, e) RaiseEvent DoubleClick(Me, e)
        End Sub

        Public Property Text As String
            Get
                Return trayIcon.Text
            End Get
            Set(value As String)
                trayIcon.Text = value
            End Set
        End Property

        Public Property Icon As Global.System.Drawing.Icon
            Get
                Return trayIcon.Icon
            End Get
            Set(value As Global.System.Drawing.Icon)
                trayIcon.Icon = value
            End Set
        End Property

        Public Property Visible As Boolean
            Get
                Return trayIcon.Visible
            End Get
            Set(value As Boolean)
                trayIcon.Visible = value
            End Set
        End Property

        Public Sub Dispose() Implements IDisposable.Dispose
            trayIcon.Dispose()
        End Sub
    End Class

    ''' <summary>Keystrokes to the active window, handed on to System.Windows.Forms.SendKeys.</summary>
    Public NotInheritable Class SendKeys
        Public Shared Sub Send(keys As String)
            Global.System.Windows.Forms.SendKeys.Send(keys)
        End Sub
    End Class
End Namespace
