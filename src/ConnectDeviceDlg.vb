''' <summary>
''' Collects connection settings for a device over UDP, addressed by IP or by host name, or over a
''' serial COM port, and checks that the device answers before accepting them. The OK handler
''' validates the chosen mode, disables the form while it probes and pings the device through
''' CommSocket.GetInstance, and on success writes the address or port into
''' CommSocket.GetInstance.connection. Load records the current method and COM port and fills the
''' form from My.Settings. FormClosing puts those recorded values back into the public selection
''' fields unless the dialog ended with OK.
''' </summary>
Public Class ConnectDeviceDlg

    ''' <summary>
    ''' Captured in Load so FormClosing can restore selectedComPort when the dialog is cancelled.
    ''' </summary>
    Private originalComPort As Integer

    Private originalCommunicationMethod As Globals.CommunicationMethods

    ''' <summary>
    ''' Public so they can be read after the dialog closes; they are filled during OK even if the
    ''' ping then fails.
    ''' </summary>
    Public selectedIPAddress As String
    Public selectedEthPort As Integer

    Public selectedComPort As Integer
    Public selectedCommunicationMethod As Globals.CommunicationMethods


    ''' <summary>
    ''' Any validation or ping failure shows a message and exits with the dialog still open; most
    ''' failure paths also reset Main's connect button and status label.
    ''' </summary>
    Private Sub OK_Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles OK_Button.Click
        ' Sent before the ping in the By IP and serial paths; the By Name path pings without
        ' sending it.
        Dim msg As Byte() = {&H38, &H80, &H83, &H81}
        Dim response() As Byte = {}

        If (Me.rbnEthernet.Checked = True) Then
            If (Me.rbnByIP.Checked = True) Then
                selectedCommunicationMethod = Globals.CommunicationMethods.Ethernet_UDP

                Dim ip As String
                ip = Me.iptxtAddress.IPaddress

                If ((ip = "") Or (ip = "0.0.0.0")) Then
                    MsgBox("Invalid IP address", vbCritical)
                    Main.ConnectToSlave.Text = "Connect"

                    Main.lblInfo.Text = "Disconnected"
                    Exit Sub
                End If

                selectedIPAddress = ip

                Try
                    selectedEthPort = Integer.Parse(portTxt.Text)
                Catch

                    MsgBox("Invalid Port", vbCritical)
                    Main.ConnectToSlave.Text = "Connect"
                    Main.lblInfo.Text = "Disconnected"

                    Exit Sub
                End Try

                ' The form stays disabled during the blocking send and ping so the user cannot
                ' press OK again.
                Me.Enabled = False
                Dim gotResponse As Boolean = CommSocket.GetInstance.CommunicateWithDeviceUDP(selectedIPAddress, selectedEthPort, msg, response)
                Threading.Thread.Sleep(50)

                ' The result of the UDP send is replaced here, so only the ping decides whether
                ' the connection is accepted; the 50 ms pause separates the two exchanges.
                gotResponse = CommSocket.GetInstance.CommPingDevice(New ConnectionDetails(Globals.CommunicationMethods.Ethernet_UDP, selectedIPAddress, selectedEthPort, 0))

                Me.Enabled = True
                If (gotResponse = False) Then

                    MsgBox("No response from device", vbCritical)
                    Main.ConnectToSlave.Text = "Connect"
                    Main.lblInfo.Text = "Disconnected"

                    Exit Sub
                Else

                    ' The shared connection is updated only after a successful ping; its COM port
                    ' is left as it was.
                    CommSocket.GetInstance.connection._CommunicationMethod = Globals.CommunicationMethods.Ethernet_UDP
                    CommSocket.GetInstance.connection._EthPort = selectedEthPort
                    CommSocket.GetInstance.connection._IPAddress = selectedIPAddress

                End If

            Else
                selectedCommunicationMethod = Globals.CommunicationMethods.Ethernet_UDP

                Dim name As String
                name = Me.txtName.Text

                Dim hostAddress As System.Net.IPHostEntry

                Try
                    ' A failed lookup shows a message and returns, leaving the dialog open.
                    hostAddress = System.Net.Dns.GetHostEntry(name)
                Catch ex As Exception
                    MsgBox("DNS doesn't exist.")
                    Exit Sub
                End Try

                Try
                    ' An empty, non-numeric or out-of-range port throws here and is reported as an
                    ' invalid port, as for By IP.
                    Dim machineIP As System.Net.IPEndPoint = New System.Net.IPEndPoint(hostAddress.AddressList(0), Integer.Parse(portTxt.Text))
                    ' Only the first entry of AddressList is used, so the resolver's ordering
                    ' decides which address is pinged.
                    Dim serverAddress As System.Net.IPAddress = System.Net.IPAddress.Parse(hostAddress.AddressList(0).ToString())

                    Dim ipString As String = serverAddress.ToString
                    selectedIPAddress = ipString
                    selectedEthPort = Integer.Parse(portTxt.Text)
                Catch

                    MsgBox("Invalid Port", vbCritical)
                    Main.ConnectToSlave.Text = "Connect"
                    Main.lblInfo.Text = "Disconnected"

                    Exit Sub
                End Try

                Me.Enabled = False

                Dim gotResponse As Boolean = CommSocket.GetInstance.CommPingDevice(New ConnectionDetails(Globals.CommunicationMethods.Ethernet_UDP, selectedIPAddress, selectedEthPort, 0))

                Me.Enabled = True
                If (gotResponse = False) Then

                    MsgBox("No response from device", vbCritical)
                    Main.ConnectToSlave.Text = "Connect"
                    Main.lblInfo.Text = "Disconnected"

                    Exit Sub
                Else

                    CommSocket.GetInstance.connection._CommunicationMethod = Globals.CommunicationMethods.Ethernet_UDP
                    CommSocket.GetInstance.connection._EthPort = selectedEthPort
                    CommSocket.GetInstance.connection._IPAddress = selectedIPAddress

                End If
            End If

        ElseIf (Me.rbnSerial.Checked = True) Then
            ' The -1 initial value is never used, because a missing selection exits before it
            ' would be read.
            Dim portNumber As Integer = -1
            ' SelectedItem is Nothing when the list is empty or nothing is chosen.
            Dim selectedPortItem As COMPortItem = DirectCast(cmbComPorts.SelectedItem, COMPortItem)
            If (selectedPortItem IsNot Nothing) Then
                portNumber = selectedPortItem.Number
            Else
                MsgBox("Select a COM port", vbInformation)
                Exit Sub
            End If

            selectedCommunicationMethod = Globals.CommunicationMethods.Serial_COM
            selectedComPort = portNumber

            Me.Enabled = False
            Dim comPort As New IO.Ports.SerialPort

            ' For example, item COM3 gives Number 3 and PortName "Com3", opened at 9600 baud.
            comPort.PortName = "Com" + selectedComPort.ToString
            comPort.BaudRate = 9600

            ' If opening or writing throws, the port is disposed and the code still goes on to the
            ' ping below.
            Try
                If comPort.IsOpen = False Then
                    comPort.Open()
                End If
                comPort.Write(msg, 0, msg.Length)

                Threading.Thread.Sleep(50)
                If comPort.IsOpen = True Then
                    comPort.Close()
                End If

            Catch ex As Exception
                comPort.Dispose()

            End Try

            ' Serial pings pass no IP address and Ethernet port 0, with only the COM number set.
            Dim gotResponse As Boolean = CommSocket.GetInstance.CommPingDevice(New ConnectionDetails(Globals.CommunicationMethods.Serial_COM, Nothing, 0, selectedComPort))

            Me.Enabled = True
            If (gotResponse = False) Then

                MsgBox("Device not connected to COM port " & portNumber, vbCritical)
                Main.ConnectToSlave.Text = "Connect"
                Main.lblInfo.Text = "Disconnected"

                Exit Sub
            Else

                ' Only the method and COM port change here; the stored IP address and Ethernet
                ' port are kept.
                CommSocket.GetInstance.connection._CommunicationMethod = Globals.CommunicationMethods.Serial_COM
                CommSocket.GetInstance.connection._ComPort = portNumber

            End If
        End If

        ' DialogResult must be OK before Close so FormClosing keeps the new selections.
        Me.DialogResult = Windows.Forms.DialogResult.OK
        Me.Close()
    End Sub

  
    Private Sub Cancel_Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Cancel_Button.Click
        Me.DialogResult = Windows.Forms.DialogResult.Cancel
        Me.Close()
    End Sub

    Private Sub ConnectDeviceDlg_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Me.originalCommunicationMethod = CommSocket.GetInstance.connection._CommunicationMethod
        Me.originalComPort = CommSocket.GetInstance.connection._ComPort

        cmbComPorts.Items.Clear()

        ' 0 To 12 gives 13 entries, COM1 through COM13, each with Number set to i + 1.
        For i As Integer = 0 To 12
            Dim name As String = "COM" + (i + 1).ToString
            cmbComPorts.Items.Add(New COMPortItem(name, i + 1))
        Next

        Dim telvilorCdcPorts As List(Of String) = Win32_UsbDevice.GetTelvilorCdcPorts()

        ' Any method other than serial selects Ethernet; checking a radio button raises
        ' CheckedChanged, which sets which groups are enabled.
        If Me.originalCommunicationMethod = Globals.CommunicationMethods.Serial_COM Then
            Me.rbnSerial.Checked = True
        Else
            Me.rbnEthernet.Checked = True
        End If

        ' An exception from any setting skips the assignments after it, so later fields keep their
        ' designer values.
        Try
            txtName.Text = My.Settings.DeviceName
            ' FindStringExact ignores case, so "Com3" matches "COM3"; if nothing matches it
            ' returns -1, which clears the selection.
            cmbComPorts.SelectedIndex = cmbComPorts.FindStringExact("Com" + My.Settings.ComPort.ToString)
            iptxtAddress.IPaddress = My.Settings.ipAddress
            portTxt.Text = My.Settings.UdpPort
        Catch ex As Exception

        End Try

    End Sub

    ''' <summary>
    ''' Covers Cancel and closing the window; only the method and COM port are restored, not the IP
    ''' address or Ethernet port.
    ''' </summary>
    Private Sub ConnectDeviceDlg_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles MyBase.FormClosing
        If (Me.DialogResult <> Windows.Forms.DialogResult.OK) Then
            Me.selectedCommunicationMethod = Me.originalCommunicationMethod
            Me.selectedComPort = Me.originalComPort
        End If
    End Sub

    ''' <summary>
    ''' Shared by all four radio buttons, so groups are re-enabled whichever one changes.
    ''' </summary>
    Private Sub rbnConnectionMethod_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles rbnByName.CheckedChanged, rbnByIP.CheckedChanged, rbnEthernet.CheckedChanged, rbnSerial.CheckedChanged
        If (Me.rbnEthernet.Checked = True) Then
            Me.grpEth.Enabled = True
            Me.grpSerial.Enabled = False

            If (Me.rbnByIP.Checked = True) Then
                Me.grpName.Enabled = False
                Me.grpEthernet.Enabled = True
            Else
                Me.grpName.Enabled = True
                Me.grpEthernet.Enabled = False
            End If
        ElseIf (Me.rbnSerial.Checked = True) Then
            Me.grpEthernet.Enabled = False
            Me.grpEth.Enabled = False
            Me.grpName.Enabled = False

            Me.grpSerial.Enabled = True

            ' The list can only be empty after a refresh found no ports, because Load always adds
            ' 13 entries.
            If cmbComPorts.Items.Count = 0 Then
                MsgBox("There are no available COM ports", MsgBoxStyle.Exclamation)
            End If
        Else
            ' Reached only when neither Ethernet nor serial is checked.
            Me.grpEthernet.Enabled = False
            Me.grpSerial.Enabled = False
            Me.grpName.Enabled = True
        End If
    End Sub

    ''' <summary>
    ''' Only fills the address and port fields; no connection is attempted until OK.
    ''' </summary>
    Private Sub btnFactoryDefaultAddress_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnFactoryDefaultAddress.Click
        iptxtAddress.IPaddress = "192.168.1.39"
        portTxt.Text = UDP_DEFAULT_PORT.ToString
    End Sub

    ''' <summary>
    ''' Replaces the fixed COM1 to COM13 list with the ports reported by Win32_UsbDevice.
    ''' </summary>
    Private Sub btnRefreshPorts_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnRefreshPorts.Click
        Dim telvilorCdcPorts As List(Of String) = Win32_UsbDevice.GetTelvilorCdcPorts()
        Dim number As Integer

        cmbComPorts.Items.Clear()

        For Each port As String In telvilorCdcPorts
            ' Keeps names of the form "COM" plus a number, for example "COM7" becomes Number 7,
            ' while "COMX" or plain "COM" is skipped; the prefix check is case-sensitive.
            If (port.StartsWith("COM") = True) AndAlso (port.Length > 3) Then
                Dim name As String = port

                If (Integer.TryParse(port.Substring(3), number) = True) Then
                    cmbComPorts.Items.Add(New COMPortItem(name, number))
                End If
            End If
        Next

        ' Selects the first port found; if none were found the list stays empty and OK asks for a
        ' port.
        If cmbComPorts.Items.Count > 0 Then
            cmbComPorts.SelectedIndex = 0
        End If
    End Sub

    Private Sub GroupBox2_Enter(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles GroupBox2.Enter

    End Sub

    ''' <summary>
    ''' Holds a COM port for the combo box: ToString returns Name, which is the text shown in the
    ''' list, and Number is the port number used to connect.
    ''' </summary>
    Private Class COMPortItem
        Public Property Name() As String
            Get
                Return m_Name
            End Get
            Set(ByVal value As String)
                m_Name = value
            End Set
        End Property
        Private m_Name As String

        Public Property Number() As Integer
            Get
                Return m_Number
            End Get
            Set(ByVal value As Integer)
                m_Number = value
            End Set
        End Property
        Private m_Number As Integer

        Public Sub New(ByVal name As String, ByVal number As Integer)
            Me.Name = name
            Me.Number = number
        End Sub

        Public Overrides Function ToString() As String
            Return Name
        End Function
    End Class

End Class
