Imports System.Net.Sockets
Imports System.Reflection
Imports System.Text
Imports System.Threading

''' <summary>
''' A UDP peer of the tests' own on 127.0.0.1. It keeps every request and answers it with
''' reply(request); a reply of Nothing sends no answer.
''' </summary>
Friend Class UdpPeer
    Implements IDisposable

    Private ReadOnly udp As New UdpClient(New Net.IPEndPoint(Net.IPAddress.Loopback, 0))
    Private ReadOnly received As New List(Of Byte())

    Public Sub New(ByVal reply As Func(Of Byte(), Byte()))
        Dim serve As New Thread(
            Sub()
                Try
                    Do
                        Dim from As New Net.IPEndPoint(Net.IPAddress.Any, 0)
                        Dim request As Byte() = udp.Receive(from)
                        SyncLock received
                            received.Add(request)
                        End SyncLock
                        Dim answer As Byte() = reply(request)
                        If (answer IsNot Nothing) Then udp.Send(answer, answer.Length, from)
                    Loop
                Catch ex As Exception
                End Try
            End Sub) With {.IsBackground = True}
        serve.Start()
    End Sub

    ''' <summary>Answers as the device does: "#" CR with "~01@ OK", anything else with "OK".</summary>
    Public Shared Function Device() As UdpPeer
        Return New UdpPeer(Function(r) Ascii(If(Encoding.ASCII.GetString(r) = "#" & vbCr, "~01@ OK", "OK") & vbCrLf))
    End Function

    Public Shared Function Ascii(ByVal s As String) As Byte()
        Return Encoding.ASCII.GetBytes(s)
    End Function

    Public ReadOnly Property Port As Integer
        Get
            Return CType(udp.Client.LocalEndPoint, Net.IPEndPoint).Port
        End Get
    End Property

    Public ReadOnly Property Requests As List(Of Byte())
        Get
            SyncLock received
                Return New List(Of Byte())(received)
            End SyncLock
        End Get
    End Property

    Public Sub Dispose() Implements IDisposable.Dispose
        udp.Close()
    End Sub

End Class

''' <summary>
''' Plays the user while a modal dialog runs on the test's thread: reads and closes every message
''' box, runs act once on the Connect dialog when it shows, and cancels the dialog if act leaves it
''' open. Two timers, as a timer does not tick again while its own Tick runs.
''' </summary>
Friend Class DialogDriver
    Implements IDisposable

    Public ReadOnly Messages As New List(Of String)
    ' What act threw; thrown inside a timer it would stop the run in an error dialog.
    Public Failure As Exception
    Private ReadOnly boxTimer As New System.Windows.Forms.Timer With {.Interval = 50}
    Private ReadOnly dialogTimer As New System.Windows.Forms.Timer With {.Interval = 50}
    Private ReadOnly act As Action(Of ConnectDeviceDlg)
    Private acted As Boolean

    Public Sub New(ByVal act As Action(Of ConnectDeviceDlg))
        Me.act = act
        AddHandler boxTimer.Tick, AddressOf CloseMessageBoxes
        AddHandler dialogTimer.Tick, AddressOf ActOnDialog
        boxTimer.Start()
        dialogTimer.Start()
    End Sub

    Private Sub CloseMessageBoxes(ByVal sender As Object, ByVal e As EventArgs)
        For Each f As Form In Application.OpenForms.Cast(Of Form)().ToList()
            If (f.GetType().Name = "MessageBoxForm") Then
                Messages.Add(CStr(f.GetType().GetField("msgbox_text", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(f)))
                f.Close()
            End If
        Next
    End Sub

    Private Sub ActOnDialog(ByVal sender As Object, ByVal e As EventArgs)
        Dim dlg As ConnectDeviceDlg = Global.P3KWizard.My.MyProject.Forms.ConnectDeviceDlg
        If (Not dlg.Visible) Then Return
        If (acted) Then
            dlg.Cancel_Button.PerformClick()
        Else
            acted = True
            Try
                act(dlg)
            Catch ex As Exception
                Failure = ex
            End Try
        End If
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        boxTimer.Dispose()
        dialogTimer.Dispose()
    End Sub

End Class

''' <summary>
''' The device's COM port: a pseudo-terminal linked as ./COMn, which Mono opens for port n,
''' bridged by socat to a UDP peer. The serial code needs stubs/ptyshim.so in LD_PRELOAD.
''' </summary>
Friend Class Pty
    Implements IDisposable

    Private ReadOnly socat As Process
    Private ReadOnly link As String

    Public Sub New(ByVal number As Integer, ByVal peerPort As Integer)
        link = IO.Path.Combine(Environment.CurrentDirectory, "COM" & number)
        socat = Process.Start(New ProcessStartInfo("socat", "pty,link=" & link & ",raw,echo=0 udp:127.0.0.1:" & peerPort) With {.UseShellExecute = False})
        Dim until As DateTime = Now.AddSeconds(5)
        While (Not IO.File.Exists(link)) AndAlso (Now < until)
            Thread.Sleep(20)
        End While
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        socat.Kill()
        socat.WaitForExit()
        IO.File.Delete(link)
    End Sub

End Class
