Imports System.Text

''' <summary>
''' Plays a user through frmMain's Connect button and ConnectDeviceDlg against loopback peers. Each
''' test checks the messages shown, the button and label state, and the method left in the
''' CommSocket details. xUnit makes a new instance for each test and calls Dispose after it, so each
''' test gets its own window.
''' </summary>
Public Class ConnectTests
    Implements IDisposable

    Private ReadOnly main As New frmMain
    Private ReadOnly socket As CommSocket = CommSocket.GetInstance()
    Private ReadOnly settings As Global.P3KWizard.My.MySettings = Global.P3KWizard.My.MySettings.Default
    ''' <summary>
    ''' Copied when the test instance is made, before any connect writes these four settings.
    ''' </summary>
    Private ReadOnly saved() As Object = {settings.DeviceName, settings.ComPort, settings.ipAddress, settings.UdpPort}

    Public Sub New()
        ' Each test starts with default details, so a connection left by an earlier test does not
        ' show up in the dialog or on the button.
        socket.connection = New ConnectionDetails()
        main.Show()
    End Sub

    ' A connect writes the settings; each test leaves them as it found them.
    Public Sub Dispose() Implements IDisposable.Dispose
        main.Dispose()
        ' The values go back in the order saved holds them.
        settings.DeviceName = saved(0)
        settings.ComPort = saved(1)
        settings.ipAddress = saved(2)
        settings.UdpPort = saved(3)
    End Sub

    ' Clicks Connect on the main window and plays the user in the dialog; returns the messages shown.
    Private Function Connect(ByVal act As Action(Of ConnectDeviceDlg)) As List(Of String)
        Using driver As New DialogDriver(act)
            ' The click opens the dialog. The driver runs act inside it and records the messages
            ' shown; a failure it caught is rethrown here so the test fails on it.
            main.ConnectToSlave.PerformClick()
            If (driver.Failure IsNot Nothing) Then Throw driver.Failure
            Return driver.Messages
        End Using
    End Function

    Private Shared Function ByIP(ByVal ip As String, ByVal port As String) As Action(Of ConnectDeviceDlg)
        ' Each action ends with OK, so the dialog checks the fields and connects with what was
        ' filled in.
        Return Sub(d)
                   d.rbnEthernet.Checked = True
                   d.rbnByIP.Checked = True
                   d.iptxtAddress.IPaddress = ip
                   d.portTxt.Text = port
                   d.OK_Button.PerformClick()
               End Sub
    End Function

    Private Shared Function ByName(ByVal name As String, ByVal port As String) As Action(Of ConnectDeviceDlg)
        Return Sub(d)
                   d.rbnEthernet.Checked = True
                   d.rbnByName.Checked = True
                   d.txtName.Text = name
                   d.portTxt.Text = port
                   d.OK_Button.PerformClick()
               End Sub
    End Function

    Private Shared Function BySerial(ByVal portName As String) As Action(Of ConnectDeviceDlg)
        Return Sub(d)
                   d.rbnSerial.Checked = True
                   ' FindStringExact gives -1 for a name the list lacks, which leaves no port
                   ' selected; BySerial("") relies on this for the no-selection case.
                   d.cmbComPorts.SelectedIndex = d.cmbComPorts.FindStringExact(portName)
                   d.OK_Button.PerformClick()
               End Sub
    End Function

    ''' <summary>
    ''' A failed or cancelled connect must leave the button on Connect, the label on Disconnected
    ''' and no method in the socket's details.
    ''' </summary>
    Private Sub AssertDisconnected()
        Assert.Equal("Connect", main.ConnectToSlave.Text)
        Assert.Equal("Disconnected", main.lblInfo.Text)
        Assert.Equal(Globals.CommunicationMethods.No_Communication, socket.connection._CommunicationMethod)
    End Sub

    Private Sub AssertConnected(ByVal method As Globals.CommunicationMethods)
        Assert.Equal("Disconnect", main.ConnectToSlave.Text)
        Assert.Equal("Connected", main.lblInfo.Text)
        ' A connection also shows as the label's YellowGreen background.
        Assert.Equal(Color.YellowGreen, main.lblInfo.BackColor)
        Assert.Equal(method, socket.connection._CommunicationMethod)
    End Sub

    <Fact>
    Public Sub EthernetByIPConnectsAndRejectsWhatTheDialogChecks()
        Dim silentPort As Integer
        ' The peer is disposed at once, so nothing answers on silentPort.
        Using peer As New UdpPeer(Function(r) Nothing)
            silentPort = peer.Port
        End Using
        ' An empty address and an all-zero address fail the dialog's own check, and a non-numeric
        ' port fails too. Each case gives one message and connects nothing.
        Assert.Equal({"Invalid IP address"}, Connect(ByIP("", "50000")))
        Assert.Equal({"Invalid IP address"}, Connect(ByIP("0.0.0.0", "50000")))
        Assert.Equal({"Invalid Port"}, Connect(ByIP("127.0.0.1", "abc")))
        Assert.Equal({"No response from device"}, Connect(ByIP("127.0.0.1", silentPort.ToString())))
        AssertDisconnected()

        Using device As UdpPeer = UdpPeer.Device()
            ' No message at all means the connect succeeded.
            Assert.Empty(Connect(ByIP("127.0.0.1", device.Port.ToString())))

            AssertConnected(Globals.CommunicationMethods.Ethernet_UDP)
            Assert.Equal("127.0.0.1", socket.connection._IPAddress)
            Assert.Equal(device.Port, socket.connection._EthPort)
            ' Connecting sends the ping request: "#" followed by CR.
            Assert.Equal("#" & vbCr, Encoding.ASCII.GetString(device.Requests.Last()))
        End Using
    End Sub

    <Fact>
    Public Sub EthernetByNameConnectsThroughTheResolvedAddress()
        Using device As UdpPeer = UdpPeer.Device()
            ' An unresolvable name gives the DNS message. An empty port fails with "Invalid Port"
            ' even for a name that resolves.
            Assert.Equal({"DNS doesn't exist."}, Connect(ByName("no-such-device.invalid", device.Port)))
            Assert.Equal({"Invalid Port"}, Connect(ByName("localhost", "")))
            AssertDisconnected()

            Assert.Empty(Connect(ByName("localhost", device.Port)))

            AssertConnected(Globals.CommunicationMethods.Ethernet_UDP)
            ' The name is stored as its resolved numeric address, and the port is stored as
            ' _EthPort.
            Assert.Equal("127.0.0.1", socket.connection._IPAddress)
            Assert.Equal(device.Port, socket.connection._EthPort)
        End Using
    End Sub

    <Fact>
    Public Sub SerialConnectsThroughTheSelectedComPort()
        ' No selection, and a port with no device behind it, each give one message; the second
        ' names the port number.
        Assert.Equal({"Select a COM port"}, Connect(BySerial("")))
        Assert.Equal({"Device not connected to COM port 9"}, Connect(BySerial("COM9")))
        AssertDisconnected()

        Using device As UdpPeer = UdpPeer.Device(), port As New Pty(7, device.Port)
            ' COM7 connects because the Pty bridges it to the device peer, which receives the
            ' ping.
            Assert.Empty(Connect(BySerial("COM7")))

            AssertConnected(Globals.CommunicationMethods.Serial_COM)
            Assert.Equal(7, socket.connection._ComPort)
            Assert.Equal("#" & vbCr, Encoding.ASCII.GetString(device.Requests.Last()))
        End Using
    End Sub

    <Fact>
    Public Sub FactoryDefaultAddressFillsTheFieldsAndSendsNothing()
        Dim ip As String = "", port As String = ""
        ' The action never presses OK, so the dialog closes without connecting; the test only
        ' reads what the button filled in.
        Connect(Sub(d)
                    d.rbnByIP.Checked = True
                    d.btnFactoryDefaultAddress.PerformClick()
                    ip = d.iptxtAddress.IPaddress
                    port = d.portTxt.Text
                End Sub)

        Assert.Equal("192.168.1.39", ip)
        ' The factory button fills a fixed address and port 50000, and connects nothing.
        Assert.Equal("50000", port)
        AssertDisconnected()
    End Sub

    <Fact>
    Public Sub DialogOpensFromTheSettingsAndCancelKeepsTheEarlierMethod()
        settings.DeviceName = "lab-unit"
        settings.ComPort = 5
        settings.ipAddress = "127.0.0.9"
        settings.UdpPort = 50123
        ' The earlier method is serial on COM5, which decides which radio button is checked when
        ' the dialog opens.
        socket.connection._CommunicationMethod = Globals.CommunicationMethods.Serial_COM
        socket.connection._ComPort = 5
        Dim shown As String = "", serialChecked As Boolean
        Dim dlg As ConnectDeviceDlg = Nothing
        Dim messages As List(Of String) = Connect(Sub(d)
                                                      dlg = d
                                                      shown = String.Join("|", d.txtName.Text, d.cmbComPorts.Text, d.iptxtAddress.IPaddress, d.portTxt.Text)
                                                      serialChecked = d.rbnSerial.Checked
                                                      ' The all-zero address is rejected, so the dialog
                                                      ' ends with Cancel and keeps the earlier method and
                                                      ' COM port instead of the Ethernet choice.
                                                      ByIP("0.0.0.0", "50000")(d)
                                                  End Sub)
        Assert.Equal({"Invalid IP address"}, messages)

        ' Each field shows its saved setting; the COM port is shown as "COM" plus the number.
        Assert.Equal("lab-unit|COM5|127.0.0.9|50123", shown)
        Assert.True(serialChecked)
        Assert.Equal(DialogResult.Cancel, dlg.DialogResult)
        Assert.Equal(Globals.CommunicationMethods.Serial_COM, dlg.selectedCommunicationMethod)
        Assert.Equal(5, dlg.selectedComPort)
    End Sub

    <Fact>
    Public Sub ConnectionIsKeptSoTheDialogOpensWithItAndAFailedConnectKeepsNothing()
        Dim shown As String = ""
        Dim readFields As Action(Of ConnectDeviceDlg) = Sub(d) shown = String.Join("|", d.iptxtAddress.IPaddress, d.portTxt.Text, d.cmbComPorts.Text)
        Using device As UdpPeer = UdpPeer.Device(), silent As New UdpPeer(Function(r) Nothing), port As New Pty(8, device.Port)
            ' Connect, then the button click disconnects. The failed connect that follows must not
            ' overwrite the address and port kept from the success.
            Connect(ByIP("127.0.0.1", device.Port.ToString()))
            main.ConnectToSlave.PerformClick()
            Assert.Equal({"No response from device"}, Connect(ByIP("127.0.0.1", silent.Port.ToString())))
            Connect(readFields)
            Assert.StartsWith("127.0.0.1|" & device.Port & "|", shown)

            ' A serial connect adds COM8 to what is kept, while the Ethernet fields still hold the
            ' earlier device.
            Connect(BySerial("COM8"))
            main.ConnectToSlave.PerformClick()
            Connect(readFields)
            Assert.Equal("127.0.0.1|" & device.Port & "|COM8", shown)
        End Using
    End Sub

    <Fact>
    Public Sub RefreshListsOnlyTheDevicesPortsAndWarnsWhenThereAreNone()
        Dim count As Integer = -1
        ' Checking serial again after Ethernet may show the warning again; Distinct folds the
        ' repeats into one.
        Dim messages As List(Of String) = Connect(Sub(d)
                                                      d.rbnSerial.Checked = True
                                                      d.btnRefreshPorts.PerformClick()
                                                      count = d.cmbComPorts.Items.Count
                                                      d.rbnEthernet.Checked = True
                                                      d.rbnSerial.Checked = True
                                                  End Sub)

        Assert.Equal(0, count)
        Assert.Equal({"There are no available COM ports"}, messages.Distinct())
    End Sub

    <Fact>
    Public Sub DisconnectReturnsToConnectAndClosesTheOpenSerialPort()
        Using device As UdpPeer = UdpPeer.Device(), port As New Pty(6, device.Port)
            Connect(BySerial("COM6"))
            ' InitCOM opens the port directly, so the disconnect click is what must close it.
            socket.InitCOM(6)
            Assert.True(CommSocket._serialPort.IsOpen)

            main.ConnectToSlave.PerformClick()

            Assert.False(CommSocket._serialPort.IsOpen)
        End Using
        Assert.Equal("Connect", main.ConnectToSlave.Text)
        Assert.Equal("Disconnected", main.lblInfo.Text)
    End Sub

End Class
