<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

Public Class StartTests

    ' The program's own entry point: My.Application creates frmMain as its main form and runs it.
    <Fact>
    Public Sub StartShowsTheDisconnectedMainWindow()
        Dim shown As frmMain = Nothing
        Dim closer As New Timer With {.Interval = 200}
        AddHandler closer.Tick, Sub()
                                    closer.Stop()
                                    shown = CType(Application.OpenForms(0), frmMain)
                                    shown.Button1.PerformClick()
                                End Sub
        closer.Start()

        Global.P3KWizard.My.MyApplication.Main(New String() {})

        Assert.Equal("Device Properties", shown.Text)
        Assert.Equal("Disconnected", shown.lblInfo.Text)
        Assert.Equal("Connect", shown.ConnectToSlave.Text)
        Assert.False(shown.btnStart.Enabled)
    End Sub

End Class
