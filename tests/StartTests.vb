<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' Tests run one at a time, as the assembly attribute sets, since each one starts the program's
''' message loop and reads Application.OpenForms.
''' </summary>
Public Class StartTests

    ' Runs the program's own entry point, as the start command does, until onShown is done.
    Private Shared Function RunProgram(ByVal onShown As Action(Of frmMain)) As frmMain
        Dim shown As frmMain = Nothing
        ' A Windows Forms timer ticks only once Main has started the message loop, so onShown sees
        ' the live window; stopping it first makes it fire once.
        Dim timer As New Timer With {.Interval = 200}
        AddHandler timer.Tick, Sub()
                                   timer.Stop()
                                   shown = CType(Application.OpenForms(0), frmMain)
                                   onShown(shown)
                                   ' Disposing the window ends the message loop so Main can return
                                   ' and RunProgram can finish.
                                   If (Not shown.IsDisposed) Then shown.Dispose()
                               End Sub
        timer.Start()
        Global.P3KWizard.My.MyApplication.Main(New String() {})
        Return shown
    End Function

    <Fact>
    Public Sub StartShowsTheDisconnectedMainWindow()
        ' Each value starts unlike what is expected, so the asserts fail if onShown never ran.
        Dim text As String = "", status As String = "", button As String = "", propertiesEnabled As Boolean = True
        RunProgram(Sub(f)
                       text = f.Text
                       status = f.lblInfo.Text
                       button = f.ConnectToSlave.Text
                       propertiesEnabled = f.btnStart.Enabled
                   End Sub)

        Assert.Equal("Device Properties", text)
        Assert.Equal("Disconnected", status)
        Assert.Equal("Connect", button)
        Assert.False(propertiesEnabled)
    End Sub

    <Fact>
    Public Sub CloseEndsTheProgram()
        Dim closedByButton As Boolean = False
        RunProgram(Sub(f)
                       f.Button1.PerformClick()
                       closedByButton = f.IsDisposed
                   End Sub)

        Assert.True(closedByButton)
    End Sub

End Class
