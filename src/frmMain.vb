' Hosts the main window that connects to a device and runs a firmware upgrade over a serial link.
' CreatePacketForUpgrade cuts the firmware file into numbered, length-tagged packets and records
' each packet's text in packetTexts. SendingUpgardeFileThrowUsb writes those packets one by one
' through CommSocket._serialPort, waiting after each for the shared flag to turn True and reading
' the reply from StringResult. Those waits keep the UI alive with Application.DoEvents, so a click
' such as Disconnect can run mid-upload and, by setting flag, release a wait. ping checks a
' network device over UDP, and ConnectToSlave_Click toggles the connection and saves the chosen
' settings.
Imports System.Net.Sockets
Imports System.Net

Imports System.IO
Imports System.IO.Ports
Imports System.Text
Public Class frmMain

    Dim WithEvents _serialPort As IO.Ports.SerialPort
    Public Event BeforeReceive As EventHandler

    Public Event AfterReceive As EventHandler

    Private cmdCounter As Integer = 0
    Private packetTexts As String() = New String() {}
    Dim IsMasterMachineDisconnected As Boolean = False

    ' Empty until a reply sets it, so the send loop can test it before the first reply.
    Private StringResult As String = String.Empty

    ''' <summary>
    ''' Shared handshake for the send loops: they clear it before writing and pump events until it
    ''' turns True, and the disconnect branch of ConnectToSlave_Click also sets it, which ends any
    ''' such wait.
    ''' </summary>
    Dim flag As Boolean = False
    ''' <summary>
    ''' Deadline for the reply to the packet being sent, moved to 30 seconds after each write.
    ''' </summary>
    Private TimeOut As DateTime = New DateTime()

    Public Delegate Sub MySubDelegate(ByVal cData As Byte())

    Private Sub btnSet_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)

    End Sub

    ''' <summary>
    ''' Each packet is a 4-byte header, up to 54 data bytes and the 2-byte "AA" trailer. Header
    ''' bytes 0-1 hold the 1-based packet number, high byte first; bytes 2-3 hold the packet length
    ''' minus 4 (data plus trailer). For a 120-byte file this gives two 60-byte packets and a 3rd of
    ''' 18 bytes whose length field is 14.
    ''' </summary>
    Public Function CreatePacketForUpgrade(ByVal f As FileStream) As Byte()()

        Dim bSizeHi As Byte
        Dim bSizeLo As Byte
        Dim bDataHi As Byte
        Dim bDataLo As Byte
        Dim PacketSize As Integer = 60
        Dim iDataLength As Integer
        ' With 54 data bytes per packet, iRepeats counts full packets and iLastRepeatSize the
        ' rest; a 1000-byte file gives 18 full packets and a final one of 28 data bytes, 34 bytes
        ' in all.
        Dim iRepeats As Integer = CInt((f.Length) \ (PacketSize - 6))
        Dim iLastRepeatSize As Integer = CInt(f.Length Mod (PacketSize - 6))

        Dim iTmp As Integer
        Dim sPacketText As String
        iDataLength = PacketSize - 6
        iTmp = PacketSize - 4

        Dim endOfMessage() As Byte = New Byte() {65, 65}

        ' One slot more than the full-packet count, so a packet is always built for the remainder;
        ' when the length is an exact multiple of 54, say 108 bytes, the last packet carries no
        ' data, only header and trailer, 6 bytes with a length field of 2.
        Dim SendBufferArr()() As Byte = New Byte(iRepeats)() {}


        ' packetTexts receives the ASCII text of each packet's data, at the same index as the
        ' packet.
        ReDim Preserve packetTexts(iRepeats)
        For iCount As Integer = 0 To iRepeats

            If iCount = iRepeats Then
                Dim LastBuffer(iLastRepeatSize + 6 - 1) As Byte
                PacketSize = iLastRepeatSize + 6
                iTmp = PacketSize - 4
                f.Read(LastBuffer, 4, iLastRepeatSize)


                ' The packet number fits in two bytes only up to 65535; a file of 3,538,890 bytes
                ' or more reaches packet 65536, whose high byte of 256 makes CByte throw
                ' OverflowException.
                bSizeHi = CByte(((iCount + 1) \ 256))
                bSizeLo = CByte(((iCount + 1) Mod 256))
                bDataHi = CByte(iTmp \ 256)
                bDataLo = CByte(iTmp Mod 256)
                LastBuffer(0) = bSizeHi
                LastBuffer(1) = bSizeLo
                LastBuffer(2) = bDataHi
                LastBuffer(3) = bDataLo
                LastBuffer(PacketSize - 2) = endOfMessage(0)
                LastBuffer(PacketSize - 1) = endOfMessage(1)
                SendBufferArr(iCount) = LastBuffer
                sPacketText = Encoding.ASCII.GetString(LastBuffer, 4, PacketSize - 6)
                packetTexts(iCount) = sPacketText

            Else
                Dim tmp(PacketSize - 1) As Byte
                ' Reads continue from the stream's current position, so the stream should be at
                ' its start when passed in; data lands at offset 4, after the header.
                f.Read(tmp, 4, iDataLength)
                bSizeHi = CByte(((iCount + 1) \ 256))
                bSizeLo = CByte(((iCount + 1) Mod 256))
                bDataHi = CByte(iTmp \ 256)
                bDataLo = CByte(iTmp Mod 256)
                tmp(0) = bSizeHi
                tmp(1) = bSizeLo
                tmp(2) = bDataHi
                tmp(3) = bDataLo
                tmp(PacketSize - 2) = endOfMessage(0)
                tmp(PacketSize - 1) = endOfMessage(1)
                SendBufferArr(iCount) = tmp
                sPacketText = Encoding.ASCII.GetString(tmp, 4, PacketSize - 6)
                packetTexts(iCount) = sPacketText

            End If
        Next

        Return SendBufferArr
    End Function


    Private Sub frmMain_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load

        ' Start begins disabled, and ControlBox is turned off so the title bar offers no close
        ' button; Button1 closes the form instead.
        btnStart.Enabled = False
        Me.ControlBox = False
        ConnectToSlave.Text = "Connect"
        Me.lblInfo.Text = "Disconnected"
        Me.lblInfo.BackColor = Color.FromArgb(233, 233, 233)
        ConnectToSlave.BackColor = Color.FromArgb(233, 233, 233)
    End Sub
    Private Function SendingUpgardeFileThrowUsb(ByVal f As FileStream) As Boolean

        Dim iFilesize As Integer = CInt(f.Length)
        Dim sLoadFirmwareCommand As String = "#LDFW " + iFilesize.ToString + Chr(&HD)
        Dim SendStringData As Byte() = Encoding.ASCII.GetBytes(sLoadFirmwareCommand)
        ' Building the packets also refills packetTexts as a side effect.
        Dim SendData As Byte()() = CreatePacketForUpgrade(f)

        Dim k As Integer
        Me.lblInfo.Visible = True


        For k = 0 To SendData.Length - 1
            ' flag is cleared before each write so the wait below ends only on a signal raised
            ' after this packet went out.
            flag = False
            If Not (k = SendData.Length) Then
                CommSocket._serialPort.Write(SendData(k), 0, SendData(k).Length)
            End If
            TimeOut = Now.AddSeconds(30)
            While (Not flag)
                ' DoEvents keeps the form responsive and lets other handlers, such as the
                ' disconnect button, run while waiting; each packet gets 30 seconds before the
                ' upload fails with No Answer.
                Application.DoEvents()
                If (Now > TimeOut) Then
                    If Not (k = SendData.Length) Then
                        Me.lblInfo.Text = "No Answer"
                        Return False
                    Else
                        Exit While
                    End If

                End If
                ' An ERR in the latest reply aborts at once, even before flag is set.
                If (StringResult.Contains("ERR") = True) Then
                    Return False
                End If
            End While

        Next
        ' Success rests only on the text left in StringResult after the last packet's wait.
        If (StringResult.Contains("OK") = True) Then
            Return True
        Else
            Return False
        End If
    End Function
    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)

        Timer1.Enabled = True
        lblInfo.Text = ""
        Me.lblInfo.Visible = True
        If (CommSocket._serialPort.IsOpen = False) Then
            CommSocket._serialPort.Open()
        End If

        ' Sends the name query 40001 times, waiting for flag after each; unlike the upload, this
        ' wait has no deadline, so it ends only when flag becomes True.
        For i As Integer = 0 To 40000

            Dim Buff As String = "#NAME? " & Chr(&HD)
            Dim SendStringData As Byte() = Encoding.ASCII.GetBytes(Buff)
            flag = False
            CommSocket._serialPort.Write(SendStringData, 0, SendStringData.Length)
            While (Not flag)
                Application.DoEvents()
            End While
        Next

    End Sub

    Private Sub btnStartUpgrade_CursorChanged(ByVal sender As Object, ByVal e As System.EventArgs)

    End Sub


    Private Sub btnStartUpgrade_Disposed(ByVal sender As Object, ByVal e As System.EventArgs)

    End Sub
    Private Sub btnStartUpgrade_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)

    End Sub

    Private Function ping(ByVal address As IPEndPoint, ByVal timeOut As DateTime) As Boolean
        ' The probe is a lone '#' plus carriage return, sent again roughly every 100 ms until a
        ' reply containing OK arrives or timeOut passes.
        Dim data As Byte() = Encoding.ASCII.GetBytes("#" & Chr(&HD))
        Dim s As Socket = Nothing
        Dim bytesSent As Integer = 0
        s = New Socket(AddressFamily.InterNetwork, SocketType.Dgram, ProtocolType.Udp)
        s.SetSocketOption(SocketOptionLevel.Socket, SocketOptionName.ReceiveTimeout, UDP_TIMEOUT_THRESHOLD)
        s.SetSocketOption(SocketOptionLevel.Socket, SocketOptionName.SendTimeout, UDP_TIMEOUT_THRESHOLD)

        While (timeOut > Now)
            ' Any socket error, such as a receive timeout, is swallowed so the probe simply
            ' retries until the deadline.
            Try

                bytesSent = s.SendTo(data, 0, data.Length, SocketFlags.None, address)
                Application.DoEvents()
                System.Threading.Thread.Sleep(100) 'Give time to the device to get back to us

                ' The reply buffer is sized to what is queued at this moment; a reply without OK
                ' is dropped and the loop sends again after a short pause.
                If (s.Available > 0) Then
                    Dim reply(s.Available - 1) As Byte
                    bytesSent = s.ReceiveFrom(reply, 0, s.Available, SocketFlags.None, address)

                    s.SetSocketOption(SocketOptionLevel.Socket, SocketOptionName.Broadcast, False)
                    If Encoding.ASCII.GetString(reply).Contains("OK") Then
                        s.Close()
                        Return True
                    End If
                    System.Threading.Thread.Sleep(50)
                End If
            Catch ex As Exception

            End Try
        End While

        ' Reached only when the deadline passes without an OK; the socket is closed on both return
        ' paths.
        s.Close()
        Return False

    End Function

    ''' <summary>
    ''' Waits sec seconds while still pumping window messages, so the UI keeps painting and handling
    ''' input during the pause.
    ''' </summary>
    Private Sub SyncSleep(ByVal sec As Double)

        Dim n1 As DateTime = Now
        Dim n2 As DateTime = Now.AddSeconds(sec)
        While (n2 > Now)
            Application.DoEvents()
            If (n1.Second <> Now.Second) Then
                n1 = Now
            End If
        End While
        Return

    End Sub



    Private Sub Button1_Click_1(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click
        Me.Close()
    End Sub

    Private Sub btnStart_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnStart.Click
        Main.ShowDialog()
    End Sub

    Private Sub ConnectToSlave_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ConnectToSlave.Click
        ' The button's own caption holds the connection state: any caption without "Disconnect"
        ' means not connected.
        If (Not ConnectToSlave.Text.Contains("Disconnect")) Then
            If (ConnectDeviceDlg.ShowDialog = Windows.Forms.DialogResult.OK) Then
                Me.lblInfo.Text = "Connected"
                Me.lblInfo.BackColor = Color.YellowGreen
                ConnectToSlave.Text = "Disconnect"
                ConnectToSlave.BackColor = Color.YellowGreen
                ' Keeps what was connected, so the dialog opens with it next time.
                If (ConnectDeviceDlg.selectedCommunicationMethod = Globals.CommunicationMethods.Serial_COM) Then
                    My.Settings.ComPort = ConnectDeviceDlg.selectedComPort
                Else
                    My.Settings.ipAddress = ConnectDeviceDlg.selectedIPAddress
                    My.Settings.UdpPort = ConnectDeviceDlg.selectedEthPort
                    My.Settings.DeviceName = ConnectDeviceDlg.txtName.Text
                End If
            End If
        Else
            ConnectToSlave.Text = "Connect"
            Me.lblInfo.Text = "Disconnected"
            Me.lblInfo.BackColor = Color.FromArgb(233, 233, 233)
            ConnectToSlave.BackColor = Color.FromArgb(233, 233, 233)
            ' Setting flag releases any send loop still waiting for a reply, so an upload or query
            ' in progress stops waiting once the link is dropped.
            flag = True
            btnStart.BackColor = Color.FromArgb(233, 233, 233)
            btnStart.Enabled = False
            ' Closing is best effort: errors from checking or closing the port are ignored so the
            ' UI still shows disconnected.
            Try
                If CommSocket._serialPort.IsOpen Then
                    CommSocket.GetInstance().CloseCOM()
                End If

            Catch

            End Try
            btnStart.Enabled = False
        End If

    End Sub
End Class
