Imports System.Net.Sockets
Imports System.Net
Imports System.IO.Ports
Imports System.IO
Imports System.Threading
Imports System.Text

Public Class CommSocket

#Region "Singleton Implementation"
    ' Singleton implementation of CommSocket object
    Private Shared WithEvents _singleton As CommSocket
    Public Shared udpClientSocket As UdpClient

    Private Shared _mu As New Mutex
    Private Shared _muBuff As New Mutex

    Public Shared Function GetInstance() As CommSocket
        ' The Mutex is released in Finally on the same thread that acquired it, as a Mutex
        ' requires. It guards only creation; the constructor is Private, so this is the only way
        ' to get an instance.
        _mu.WaitOne()
        Try
            If (_singleton Is Nothing) Then
                _singleton = New CommSocket
            End If
        Finally
            _mu.ReleaseMutex()
        End Try
        GetInstance = _singleton
    End Function

#End Region

    ' The connection details for current connetion
    <Xml.Serialization.XmlElement("drvDevice")> Public connection As ConnectionDetails
    ' Boolean flag indicating is we need to expect a header on Serial connection
    Public sendCOMWithHeader As Boolean = False
    ' Global number representing the type of connection we are using for the current socket
    Private gCommType As Int32
    ' _serialPort is a SerialPort object connection to a specific serial port.
    Public Shared _serialPort As IO.Ports.SerialPort
    ' Keeps details about the current local UDP connection.
    Public UdpLocalEndPoint As IPEndPoint
    ' Indicates whether binding on the previous communication with the device failed.
    Public IsBindingFailed As Boolean
    ' Contains the timeout for our background thread for device discovery.
    Public threadDiscoverTimeout As Int32
    ' Contains the return code for device discovery
    Public threadDiscoverRC As Int32
    ' Boolean flag indicating whether the background thread is working or not
    Public threadDiscoverProcessing As Boolean

    Public Event DiscoverDeviceComplete()

    ' Current timeout used for discovery
    Public th_timeout As Int32
    ' Global list box to be filled by discovery thread
    Public th_list As ListBox

    Public Event GotIP(ByVal address As String)
    Private threadConnectionDetails As ConnectionDetails
    Private threadSBuff As Byte()
    Private threadRBuff As Byte()
    Private threadRC As Int32

    Private Sub New()
        gCommType = 0
        IsBindingFailed = False
        connection = New ConnectionDetails()

    End Sub
#Region "Communication Functions - Serial"
    ' InitCOM - Initializes COM interface
    ' INPUT: comPort - number of COM port to initialize
    Public Sub InitCOM(ByVal comPort As Integer)
        ' _serialPort is Shared, so every CommSocket instance uses one port object.
        If (_serialPort Is Nothing) Then
            _serialPort = New IO.Ports.SerialPort()
        Else
            ' While the port is open, the call returns without changes, so a different comPort
            ' number is ignored until CloseCOM runs.
            If (_serialPort.IsOpen) Then
                Exit Sub
            End If
        End If

        Try
            _serialPort.PortName = "COM" & comPort
            ' Settings are fixed at 115200 baud, 8 data bits, no parity, 1 stop bit.
            _serialPort.BaudRate = 115200
            _serialPort.DataBits = 8
            _serialPort.StopBits = StopBits.One
            _serialPort.Parity = Parity.None
            _serialPort.ReadTimeout = 1000
            _serialPort.WriteTimeout = 1000
            ' Open failures are swallowed. Callers detect them through ValidateCOM returning
            ' False.
            _serialPort.Open()

        Catch ex As Exception
        End Try
    End Sub
    ' CloseCOM - Closes COM port
    Public Sub CloseCOM()
        ' A failure to close shows a message box instead of throwing.
        If (Not (_serialPort Is Nothing)) Then
            If (_serialPort.IsOpen) Then
                Try
                    _serialPort.Close()
                Catch
                    MsgBox("Device is not ansewring")
                End Try
            End If
        End If

    End Sub

    Public Function ValidateCOM() As Boolean
        If (_serialPort Is Nothing) Then
            ValidateCOM = False
        Else
            ValidateCOM = _serialPort.IsOpen
        End If
    End Function

    ' SendCOM - Send COM message
    ' INPUT: byte array to send
    ' OUTPUT: true if successful, false otherwise
    Public Function SendCOM(ByVal bytes As Byte()) As Boolean
        If (ValidateCOM() = False) Then
            SendCOM = False
            Exit Function
        End If

        If (bytes Is Nothing) Then
            SendCOM = False
            Exit Function
        End If

        ' Discarding the input buffer drops any unread reply. Write blocks up to WriteTimeout
        ' (1000 ms) and throws TimeoutException, which is not caught here.
        _serialPort.DiscardInBuffer()
        _serialPort.DiscardOutBuffer()

        _serialPort.Write(bytes, 0, bytes.Length())

        SendCOM = True
    End Function

    Public Function SendCOMToDevice_OLD(ByVal sBuffer As Byte(), ByRef rBuffer As Byte()) As Boolean
        If (sBuffer Is Nothing) Then
            SendCOMToDevice_OLD = False
            Exit Function
        End If

        ' Send the SEND HEADER command

        Dim sBufferLen As Integer
        Dim strCommand2 As String
        Dim sBuff2 As Byte()
        Dim rBuff2 As Byte()

        sBufferLen = sBuffer.Length()
        strCommand2 = "xxxx"
        sBuff2 = System.Text.Encoding.ASCII.GetBytes(strCommand2)

        WaitByMilliseconds(100)

        ' Handshake order: send this string and expect "SEND HEADER", send "OK" + 2-byte length
        ' and expect "SEND CMD", then send the payload and read the reply. Each step must succeed
        ' before the next.
        If (SendWaitCOMWithReply(sBuff2, 1000) = False) Then
            SendCOMToDevice_OLD = False
            Exit Function
        End If

        rBuff2 = Nothing
        If (ReceiveWaitCOM(rBuff2, 1000) = False) Then
            SendCOMToDevice_OLD = False
            Exit Function
        End If

        If (System.Text.Encoding.ASCII.GetString(rBuff2).StartsWith("SEND HEADER") = False) Then
            SendCOMToDevice_OLD = False
            Exit Function
        End If

        ' Send the OK command with the header
        strCommand2 = "OK"
        sBuff2 = System.Text.Encoding.ASCII.GetBytes(strCommand2)

        ReDim Preserve sBuff2(sBuff2.Length() + 1)
        ' \ binds tighter than Mod, so this is (len \ 256) Mod 256. With the 2 bytes of "OK" the
        ' array now holds 4 bytes, and the last two are the payload length high/low. For example,
        ' 300 gives 1 and 44.
        sBuff2(sBuff2.Length() - 2) = sBufferLen \ 256 Mod 256
        sBuff2(sBuff2.Length() - 1) = sBufferLen Mod 256

        If (SendWaitCOMWithReply(sBuff2, 1000) = False) Then
            SendCOMToDevice_OLD = False
            Exit Function
        End If

        rBuff2 = Nothing
        If (ReceiveWaitCOM(rBuff2, 1000) = False) Then
            SendCOMToDevice_OLD = False
            Exit Function
        End If

        If (System.Text.Encoding.ASCII.GetString(rBuff2).StartsWith("SEND CMD") = False) Then
            SendCOMToDevice_OLD = False
            Exit Function
        End If

        If (SendWaitCOMWithReply(sBuffer, 5000) = False) Then
            SendCOMToDevice_OLD = False
            Exit Function
        End If

        If (ReceiveWaitCOM(rBuffer, 1000) = False) Then
            SendCOMToDevice_OLD = False
            Exit Function
        End If

        SendCOMToDevice_OLD = True
    End Function

    Public Function SendCOMToDevice(ByVal sBuffer As Byte(), ByRef rBuffer As Byte()) As Boolean
        If sBuffer Is Nothing Then
            SendCOMToDevice = False
            Exit Function
        End If

        Dim sBufferLen As Integer = sBuffer.Length()
        If sendCOMWithHeader = True Then
            Dim tmpHeader As Byte() = System.Text.Encoding.ASCII.GetBytes("#" & vbCr)
            ' ReDim Preserve grows the 2-byte "#"+CR prefix to a 14-byte header. Bytes 2-13 are
            ' zero except 8 and 9, which carry the payload length high byte first. For example, a
            ' 457-byte payload gives 1 and 201. A payload of 65536 bytes or more makes the high
            ' byte exceed 255, and the Byte conversion throws OverflowException.
            ReDim Preserve tmpHeader(0 To 13)
            tmpHeader(8) = Math.Floor(sBufferLen / 256)
            tmpHeader(9) = sBufferLen Mod 256

            ' The framed message is 14 header bytes followed by the unchanged payload, so its
            ' length is 14 + sBuffer.Length.
            Dim tmpsBuffer(0 To tmpHeader.Length + sBuffer.Length - 1) As Byte
            Array.Copy(tmpHeader, 0, tmpsBuffer, 0, tmpHeader.Length)
            Array.Copy(sBuffer, 0, tmpsBuffer, tmpHeader.Length, sBuffer.Length)
            sBuffer = tmpsBuffer
        End If

        ' Both the send and the first-byte wait use 8 s, and the reply collection uses another 8 s
        ' deadline.
        If (SendWaitCOMWithReply(sBuffer, 8000) = False) Then
            SendCOMToDevice = False
            Exit Function
        End If

        Dim tmpBuffer As Byte() = Nothing
        If (ReceiveWaitCOM(tmpBuffer, 8000) = False) Then
            SendCOMToDevice = False
            Exit Function
        End If

        rBuffer = tmpBuffer

        SendCOMToDevice = True
    End Function

    ' ReceiveCOM - receives COM messages
    ' OUTPUT: inputBytes from the serial port, empty if no bytes have been buffered into incomming serial queue
    Public Function ReceiveCOM(ByRef inputBytes As Byte()) As Boolean
        If (ValidateCOM() = False) Then
            ReceiveCOM = False
            Exit Function
        End If

        inputBytes = Nothing
        Dim readBufferSize As Integer = _serialPort.BytesToRead()

        If (readBufferSize > 0) Then
            ReDim inputBytes(readBufferSize - 1)
            _serialPort.Read(inputBytes, 0, readBufferSize)
        Else
            ReceiveCOM = False
            Exit Function
        End If

        ReceiveCOM = True
    End Function

#End Region

#Region "Communication Functions - Ethernet"
    Public Function CommunicateWithDeviceUDPForFwFunction(ByVal pIPAddress As String, ByVal pPort As Integer, ByVal f As FileStream, ByRef rBuff As Byte()) As Integer
        ' pIPAddress is normalized in place before parsing. This call sits outside the Try, so a
        ' malformed address throws to the caller instead of returning -2.
        CheckIPvalidation(pIPAddress)

        Dim sendingBackColor As Color
        sendingBackColor = Main.lblInfo.BackColor

        Dim devIP As Net.IPAddress = Net.IPAddress.Parse(pIPAddress)
        Dim countSentBytes As Integer = 102
        ' The packet layout is 2 bytes page number, 2 bytes length, 100 data bytes, then a 2-byte
        ' "AA" trailer: 106 bytes, indexes 0..105.
        Dim tmpBuff(0 To countSentBytes + 3) As Byte
        Dim receiveTimeout As DateTime
        Dim s As Socket = Nothing
        Dim receivedMessage(-1) As String  'This is an array of string (containing messages we receive from device)
        Dim ByteSentOrError As Integer
        Dim PageAddress0, PageAddress1, PageLenght0, PageLenght1 As Byte

        Dim PageMapSize As Integer
        Dim PageMapResidual As Integer
        Dim Percentage As Integer

        Try

            s = New Socket(AddressFamily.InterNetwork, SocketType.Dgram, ProtocolType.Udp)
            s.SetSocketOption(SocketOptionLevel.Socket, SocketOptionName.ReceiveTimeout, UDP_TIMEOUT_THRESHOLD)
            s.SetSocketOption(SocketOptionLevel.Socket, SocketOptionName.SendTimeout, UDP_TIMEOUT_THRESHOLD)

            If (UdpLocalEndPoint Is Nothing) = False Then
                ' Make sure to set a specific local endpoint when the connection already exists
                Try
                    ' A failed Bind is not fatal. The socket then sends from an ephemeral port,
                    ' and IsBindingFailed records that.
                    s.Bind(UdpLocalEndPoint)
                    IsBindingFailed = False
                Catch ex As Exception
                    IsBindingFailed = True
                End Try
            End If

            Dim remoteEndPoint As New IPEndPoint(devIP, pPort)

            ' Each full packet holds countSentBytes - 2 = 100 file bytes. A 1050-byte file gives
            ' PageMapSize 10 and PageMapResidual 50, so the loop runs i = 0..10.
            PageMapSize = CInt(f.Length \ (countSentBytes - 2))
            PageMapResidual = CInt(f.Length Mod (countSentBytes - 2))

            Dim endOfMessage() As Byte = {AscW("A"), AscW("A")}

            ' This method writes to Main's controls directly, so it must run on the UI thread.
            Main.ProgressBar2.Value = 0
            Main.ProgressBar2.Maximum = 100

            Main.lblInfo.Visible = True
            Main.ProgressBar2.Visible = True
            Main.lblLeftTime.Visible = True

            Main.lblLeftTime.Text = "Uploading ... " & vbCrLf & Main.ProgressBar1.Value.ToString() & "% Completed"

            'Sending the file segment on the fly
            For i As Integer = 0 To PageMapSize
                If (i = PageMapSize) Then
                    ' ReDim without Preserve gives a fresh zeroed buffer of residual + 6 bytes.
                    ' For a residual of 50 that is 56 bytes: 4 header, 50 data, 2 trailer.
                    ReDim tmpBuff(0 To PageMapResidual + 5)
                    ' The length field counts data plus trailer, so a residual of 50 is sent as
                    ' 52.
                    countSentBytes = PageMapResidual + 2
                End If

                If (i < PageMapSize + 2) Then

                    ' Reads continue from the stream's current position, so f must be positioned
                    ' at the start of the image. The stream belongs to the caller and is not
                    ' closed here.
                    f.Read(tmpBuff, 4, countSentBytes - 2) 'This is the buffer containing the ONE CHUCK of the file

                    ' Page numbers start at 1 and go high byte first. For example, i = 299 gives
                    ' page 300, sent as 1, 44. A page number above 65535 does not fit the Byte and
                    ' ends in the -2 catch.
                    PageAddress0 = (i + 1) \ 256
                    PageAddress1 = (i + 1) Mod 256
                    ' A full packet reports 102 here (0, 102): 100 data bytes plus the 2 trailer
                    ' bytes, not counting the 4 header bytes.
                    PageLenght0 = countSentBytes \ 256
                    PageLenght1 = countSentBytes Mod 256

                    tmpBuff(0) = PageAddress0
                    tmpBuff(1) = PageAddress1
                    tmpBuff(2) = PageLenght0
                    tmpBuff(3) = PageLenght1

                    tmpBuff(4 + countSentBytes - 2) = endOfMessage(0)
                    tmpBuff(4 + countSentBytes - 1) = endOfMessage(1)

                    ByteSentOrError = s.SendTo(tmpBuff, 0, tmpBuff.Length, SocketFlags.None, remoteEndPoint)

                End If

                If ByteSentOrError > 0 Or i = PageMapSize + 2 Then
                    receiveTimeout = DateAndTime.Now.AddMilliseconds(UDP_TIMEOUT_THRESHOLD)

                    ' DoEvents keeps the UI responsive while waiting, which also means other UI
                    ' handlers can run inside this call.
                    Do Until (s.Available <> 0) OrElse (DateAndTime.Now >= receiveTimeout)
                        Application.DoEvents()
                        System.Threading.Thread.Sleep(1)
                    Loop

                    ' -3 means no reply arrived within 5 s. The socket is still closed by the
                    ' Finally block.
                    If (s.Available = 0) Then
                        CommunicateWithDeviceUDPForFwFunction = -3
                        Exit Function
                    End If

                    ' At this point, we have an open socket connection.
                    ReDim rBuff(s.Available - 1) 'Receive buffer
                    ReDim Preserve receivedMessage(i) ''' Here we have an array containing all messages returned by device 
                    ' ReceiveFrom rewrites remoteEndPoint with the sender's address, so later
                    ' packets in this loop go to whichever endpoint answered.
                    ByteSentOrError = s.ReceiveFrom(rBuff, 0, s.Available, SocketFlags.None, remoteEndPoint)
                    receivedMessage(i) = System.Text.Encoding.ASCII.GetString(rBuff) '' Here we get the received message at this point of the loop

                    ' Disable broadcast option
                    s.SetSocketOption(SocketOptionLevel.Socket, SocketOptionName.Broadcast, False)

                    If (UdpLocalEndPoint Is Nothing) OrElse IsBindingFailed = True OrElse UdpLocalEndPoint.Port = 0 Then
                        ' Keeps the local endpoint the OS assigned, so the next call's Bind reuses
                        ' the same local port.
                        UdpLocalEndPoint = s.LocalEndPoint
                    End If

                    ' Every packet must be acknowledged by a reply containing "OK" before the next
                    ' one is read from the file. The first missing acknowledgement stops the
                    ' upload with -1.
                    If Not System.Text.Encoding.ASCII.GetString(rBuff).Contains("OK") Then
                        CommunicateWithDeviceUDPForFwFunction = -1
                        Exit Function
                    End If
                Else
                    CommunicateWithDeviceUDPForFwFunction = -1
                    Exit Function
                End If

                ' Progress counts the pages sent out of PageMapSize + 1, so the last page, i =
                ' PageMapSize, shows 85.
                Percentage = CInt((i + 1) / (PageMapSize + 1) * 85)

                Main.ProgressBar2.Value = Percentage
                Main.lblLeftTime.Text = "Uploading ... " & vbCrLf & Percentage.ToString() & "% Completed"

            Next i

        Catch ex As Exception
            CommunicateWithDeviceUDPForFwFunction = -2
            Exit Function
        Finally
            If Not (s Is Nothing) Then
                s.Close()
            End If
        End Try

        ' On success this is the byte count of the last acknowledgement. Negative codes: -1 no OK
        ' or nothing sent, -2 exception, -3 reply timeout.
        CommunicateWithDeviceUDPForFwFunction = ByteSentOrError

    End Function

    Public Function SendWaitCOMWithReply(ByVal outputBytes As Byte(), ByVal timeoutMilliseconds As Long) As Boolean
        Dim bytesAvailableIncomming As Integer
        Dim timeoutTicks As Long
        ' The deadline is taken before sending, so time spent draining the write buffer shortens
        ' the wait for the first reply byte.
        timeoutTicks = Now.Ticks + timeoutMilliseconds * 10000

        If (SendWaitCOM(outputBytes, timeoutMilliseconds) = False) Then
            SendWaitCOMWithReply = False
            Exit Function
        End If

        ' Only waits for the first reply byte and leaves it queued for ReceiveWaitCOM. This loop
        ' does not call DoEvents, so the UI is blocked while it runs.
        Do
            bytesAvailableIncomming = _serialPort.BytesToRead()
            If (bytesAvailableIncomming = 0) Then
                Thread.Sleep(1)
                bytesAvailableIncomming = _serialPort.BytesToRead()
            End If

        Loop While (bytesAvailableIncomming = 0 And Now.Ticks < timeoutTicks)

        If (bytesAvailableIncomming = 0) Then
            SendWaitCOMWithReply = False
            Exit Function
        End If

        SendWaitCOMWithReply = True
    End Function

    Public Function SendWaitCOM(ByVal outputBytes As Byte(), ByVal timeoutMilliseconds As Long) As Boolean
        Dim bytesAvailableOutgoing As Integer
        Dim timeoutTicks As Long
        Dim slept As Long = 0
        Dim currentTicks As Long
        If (ValidateCOM() = False) Then
            SendWaitCOM = False
            Exit Function
        End If

        If (outputBytes Is Nothing) Then
            SendWaitCOM = False
            Exit Function
        End If

        ' Discarding here drops stale bytes from earlier exchanges, so they are not read as this
        ' reply. Any reply not yet read is lost.
        _serialPort.DiscardInBuffer()
        _serialPort.DiscardOutBuffer()

        currentTicks = Now.Ticks()
        timeoutTicks = currentTicks + timeoutMilliseconds * 10000

        _serialPort.Write(outputBytes, 0, outputBytes.Length())

        Do
            ' Waits until the driver has sent everything or the deadline passes. 1000 ms is
            ' 10,000,000 ticks.
            Application.DoEvents()
            System.Threading.Thread.Sleep(1)
            bytesAvailableOutgoing = _serialPort.BytesToWrite()

        Loop While ((bytesAvailableOutgoing > 0) And (Now.Ticks < timeoutTicks))

        If (bytesAvailableOutgoing > 0) Then
            SendWaitCOM = False
            Exit Function
        End If

        SendWaitCOM = True
    End Function

    ' WaitReceiveCOM - receives COM messages timeout
    ' OUTPUT: inputBytes from the serial port, empty if no bytes have been buffered into incomming serial queue
    ' and 'timeoutMilliseconds' has expired
    Public Function ReceiveWaitCOM(ByRef inputBytes As Byte(), ByVal timeoutMilliseconds As Long) As Boolean
        Dim readBufferSize, currentReadBufferSize As Integer
        Dim timeoutTicks, currentTicks, lastCheckTicks, deltaTicks As Long
        Dim lastReadBufferSize As Integer

        If (ValidateCOM() = False) Then
            ReceiveWaitCOM = False
            Exit Function
        End If

        inputBytes = Nothing

        '100000 ticks = 10 milliseconds
        '10000 ticks = 1 millisecond
        timeoutTicks = Now.Ticks() + timeoutMilliseconds * 10000
        lastCheckTicks = Now.Ticks()
        deltaTicks = 0
        lastReadBufferSize = 0

        'Wait to receive first byte
        Do
            Thread.Sleep(1)
            currentTicks = Now.Ticks()
            currentReadBufferSize = _serialPort.BytesToRead()

        Loop While ((currentReadBufferSize = 0) And (currentTicks < timeoutTicks))

        If ((currentReadBufferSize = 0) And (currentTicks >= timeoutTicks)) Then
            ReceiveWaitCOM = False
            Exit Function
        End If

        ' Second phase: keep collecting until no new bytes have arrived for 1,000,000 ticks (100
        ' ms) or the overall deadline passes. A device that pauses more than 100 ms mid-reply has
        ' its reply split.
        Do While (deltaTicks < 1000000) And (currentTicks < timeoutTicks)
            '100000 ticks = 10 milliseconds
            '10000 ticks = 1 millisecond
            Thread.Sleep(1)

            currentTicks = Now.Ticks()
            currentReadBufferSize = _serialPort.BytesToRead()

            If (currentReadBufferSize > lastReadBufferSize) Then
                lastCheckTicks = currentTicks
                lastReadBufferSize = currentReadBufferSize
            End If

            deltaTicks = currentTicks - lastCheckTicks

        Loop

        ' Only the count seen at the last growth is read. Bytes arriving later stay queued, and
        ' the next send discards them. lastReadBufferSize only grows inside the loop above, so if
        ' the deadline passed before that loop ran, nothing is read and the call returns False.
        readBufferSize = lastReadBufferSize

        If (readBufferSize > 0) Then
            ReDim inputBytes(readBufferSize - 1)
            _serialPort.Read(inputBytes, 0, readBufferSize)
        Else
            ReceiveWaitCOM = False
            Exit Function
        End If

        ReceiveWaitCOM = True
    End Function

    ' WaitReceiveCOM - receives COM messages timeout
    ' OUTPUT: forced reading for inputBytes regardless if bytes have been 
    ' buffered into incomming serial queue
    ' and 'timeoutMilliseconds' has expired (need to adjust for each 10 milliseconds this function has been stalled)
    Public Function ReceiveForceWaitCOM(ByRef inputBytes As Byte(), ByVal milliseconds As Long) As Boolean
        Dim readBufferSize As Integer
        Dim timeoutTicks, currentTicks As Double

        If (ValidateCOM() = False) Then
            ReceiveForceWaitCOM = False
            Exit Function
        End If

        inputBytes = Nothing

        '1 millisecond => 10,000 ticks per 1/1,000 second    
        currentTicks = Now.Ticks
        timeoutTicks = currentTicks + (milliseconds * 10000)

        ' Always waits the full time, then reads whatever is queued, even if the reply finished
        ' earlier.
        Do While (Now.Ticks() < timeoutTicks)
            Application.DoEvents()
            System.Threading.Thread.Sleep(1)
        Loop

        readBufferSize = _serialPort.BytesToRead()

        If (readBufferSize > 0) Then
            ReDim inputBytes(readBufferSize - 1)
            _serialPort.Read(inputBytes, 0, readBufferSize)
        Else
            ReceiveForceWaitCOM = False
            Exit Function
        End If

        ReceiveForceWaitCOM = True
    End Function

    ' WaitByMilliseconds - Waiting 'milliseconds' without pumping messages (to simulate Thread.Sleep)
    Public Sub WaitByMilliseconds(ByVal milliseconds As Long)
        Dim timeoutTicks As Double
        timeoutTicks = Now.Ticks + milliseconds * 10000
        ' DoEvents runs on each pass, so UI events are handled during the wait.
        Do While (Now.Ticks() < timeoutTicks)
            Application.DoEvents()
            System.Threading.Thread.Sleep(1)
        Loop
    End Sub

    ' InitUDP - Initializes UDP socket for the device IP address and port
    ' INPUT: device IP address and UDP device port
    Public Sub InitUDP(ByVal IPStr As String, ByVal DevicePort As Integer)
        Try
            udpClientSocket = New UdpClient
            connection._IPAddress = Net.IPAddress.Parse(IPStr).ToString()
            connection._UDPPort = DevicePort

            udpClientSocket.Connect(New IPEndPoint(
                             Net.IPAddress.Parse(connection._IPAddress),
                             connection._UDPPort))
        Catch ex As Exception
            ' Falls back to Connect with a host name only when the exception text contains this
            ' phrase. Any other failure is swallowed and leaves the client unconnected.
            If (ex.Message.Contains("invalid IP address")) Then
                udpClientSocket.Connect(IPStr, DevicePort)
            End If
        End Try
    End Sub

    ' CloseUDP - Closes UDP connection to device
    Public Sub CloseUDP()
        ' Requires a prior InitUDP; udpClientSocket is Nothing until then.
        udpClientSocket.Close()
    End Sub

    ' CommunicateWithDeviceUDP - Sends UDP message to the device and waits for response
    ' INPUT: pIPAddress - device IP address, pPort - device UDP port, 
    ' sBuff - send buffer
    ' OUTPUT: rBuff - receive buffer, function return the number of received bytes
    ' or negative number in the case connection error
    Public Function CommunicateWithDeviceUDP(ByVal pIPAddress As String,
                                             ByVal pPort As Integer,
                                             ByVal sBuff As Byte(),
                                             ByRef rBuff As Byte()) As Integer
        ' This normalization also makes the broadcast comparison below match padded forms of
        ' 255.255.255.255.
        CheckIPvalidation(pIPAddress)

        Dim count As Integer
        Dim devIP As Net.IPAddress = Net.IPAddress.Parse(pIPAddress)
        Dim receiveTimeout As DateTime
        Dim s As Socket = Nothing

        Try
            s = New Socket(AddressFamily.InterNetwork, SocketType.Dgram, ProtocolType.Udp)
            s.SetSocketOption(SocketOptionLevel.Socket, SocketOptionName.ReceiveTimeout, UDP_TIMEOUT_THRESHOLD)
            s.SetSocketOption(SocketOptionLevel.Socket, SocketOptionName.SendTimeout, UDP_TIMEOUT_THRESHOLD)

            If (UdpLocalEndPoint Is Nothing) = False Then
                ' Make sure to set a specific local endpoint when the connection already exists
                Try
                    s.Bind(UdpLocalEndPoint)
                    IsBindingFailed = False
                Catch ex As Exception
                    IsBindingFailed = True
                End Try
            End If

            Dim remoteEndPoint As New IPEndPoint(devIP, pPort)

            ' Enable broadcast option if we are sending to broadcast address
            If (pIPAddress = "255.255.255.255") Then
                ' Sending to the limited broadcast address requires the Broadcast option; without
                ' it SendTo fails.
                s.SetSocketOption(SocketOptionLevel.Socket, SocketOptionName.Broadcast, True)
            End If

            ' 5 s send and receive timeouts apply only to the blocking calls; the wait loop below
            ' uses its own 5 s deadline.
            count = s.SendTo(sBuff, 0, sBuff.Length, SocketFlags.None, remoteEndPoint)
            If (count > 0) Then
                receiveTimeout = Now.AddMilliseconds(UDP_TIMEOUT_THRESHOLD)

                Do Until (s.Available <> 0) OrElse
                        (Now >= receiveTimeout)
                    Application.DoEvents()
                    System.Threading.Thread.Sleep(1)
                Loop

                If (s.Available = 0) Then
                    CommunicateWithDeviceUDP = -3
                    Exit Function
                End If

                ' At this point, we have an open socket connection.

                If Not Encoding.ASCII.GetString(sBuff).Contains("VERSION") Then
                    ' Only the first queued datagram is read here. count, not rBuff.Length, is the
                    ' number of bytes received.
                    ReDim rBuff(s.Available - 1)
                    count = s.ReceiveFrom(rBuff, 0, s.Available, SocketFlags.None, remoteEndPoint)
                    s.SetSocketOption(SocketOptionLevel.Socket, SocketOptionName.Broadcast, False)
                Else
                    ' The pause lets a multi-datagram reply arrive. tmpBuff is then sized once to
                    ' what is queued, and each ReceiveFrom returns one datagram, appended at
                    ' totalCount. Bytes arriving after the pause that push past that size throw
                    ' and end in -2.
                    System.Threading.Thread.Sleep(500)
                    Dim totalCount As Integer = 0
                    Dim tmpBuff(0 To s.Available - 1) As Byte
                    Do While (s.Available > 0)
                        ReDim rBuff(s.Available - 1)
                        count = s.ReceiveFrom(rBuff, 0, s.Available, SocketFlags.None, remoteEndPoint)
                        s.SetSocketOption(SocketOptionLevel.Socket, SocketOptionName.Broadcast, False)

                        For i As Integer = 0 To count - 1
                            tmpBuff(totalCount + i) = rBuff(i)
                        Next

                        totalCount += count
                    Loop

                    ReDim rBuff(0 To tmpBuff.Length - 1)
                    rBuff = tmpBuff
                End If

                If (UdpLocalEndPoint Is Nothing) OrElse IsBindingFailed = True OrElse UdpLocalEndPoint.Port = 0 Then
                    UdpLocalEndPoint = s.LocalEndPoint
                End If
            Else
                CommunicateWithDeviceUDP = -1
                Exit Function
            End If
        Catch ex As Exception
            CommunicateWithDeviceUDP = -2
            Exit Function
        Finally
            If Not (s Is Nothing) Then
                s.Close()
            End If
        End Try

        ' Returns the byte count of the last ReceiveFrom; with the VERSION branch that is the last
        ' datagram, not the total.
        CommunicateWithDeviceUDP = count
    End Function

    ' CommunicateWithDeviceUDPWithCmdArray - Sends UDP commands to the device and waits for response
    ' INPUT: pIPAddress - device IP address, pPort - device UDP port, 
    ' cmdArray - command array
    ' OUTPUT: cmdArrayRes - response array, function returns the number of bytes of the last reply if succeeded
    ' and negative number if failed
    Public Function CommunicateWithDeviceUDPWithCmdArray(ByVal pIPAddress As String,
                                             ByVal pPort As Integer,
                                             ByVal cmdArray() As String,
                                             ByRef cmdArrayRes() As String) As Integer
        Dim count As Integer
        ' cmdArrayRes must already hold at least 6 elements, or Array.Clear throws before the Try.
        ' It must also be at least as long as cmdArray, or the assignment below throws and the
        ' call returns -2.
        Array.Clear(cmdArrayRes, 0, 6)
        CheckIPvalidation(pIPAddress)

        Dim devIP As Net.IPAddress = Net.IPAddress.Parse(pIPAddress)
        Dim receiveTimeout As DateTime
        Dim s As Socket = Nothing

        Try
            Dim piid As Byte() = System.Text.Encoding.ASCII.GetBytes("#" & vbCr)
            For j As Integer = 0 To cmdArray.Length - 1

                ' A new unbound socket is made per command, so each command leaves from a fresh
                ' ephemeral port, and UdpLocalEndPoint is neither used nor updated here.
                s = New Socket(AddressFamily.InterNetwork, SocketType.Dgram, ProtocolType.Udp)
                s.SetSocketOption(SocketOptionLevel.Socket, SocketOptionName.ReceiveTimeout, UDP_TIMEOUT_THRESHOLD)
                s.SetSocketOption(SocketOptionLevel.Socket, SocketOptionName.SendTimeout, UDP_TIMEOUT_THRESHOLD)

                Dim remoteEndPoint As New IPEndPoint(devIP, pPort)

                Dim sBuf As Byte() = System.Text.Encoding.ASCII.GetBytes(cmdArray(j))
                count = s.SendTo(sBuf, 0, sBuf.Length, SocketFlags.None, remoteEndPoint)

                If (count > 0) Then
                    receiveTimeout = Now.AddMilliseconds(UDP_TIMEOUT_THRESHOLD)

                    Do Until (s.Available <> 0) OrElse
                        (Now >= receiveTimeout)
                        Application.DoEvents()
                        System.Threading.Thread.Sleep(1)
                    Loop

                    If (s.Available = 0) Then
                        CommunicateWithDeviceUDPWithCmdArray = -3
                        Exit Function
                    End If

                    ' At this point, we have an open socket connection.
                    Dim rBuff(0 To s.Available - 1) As Byte
                    count = s.ReceiveFrom(rBuff, 0, s.Available, SocketFlags.None, remoteEndPoint)

                    cmdArrayRes(j) = System.Text.Encoding.ASCII.GetString(rBuff)
                Else
                    CommunicateWithDeviceUDPWithCmdArray = -1
                    Exit Function
                End If

                s.Close()
            Next

        Catch ex As Exception
            CommunicateWithDeviceUDPWithCmdArray = -2
            Exit Function
        Finally
            If Not (s Is Nothing) Then
                s.Close()
            End If
        End Try

        ' On success this is the byte count of the last command's reply only.
        CommunicateWithDeviceUDPWithCmdArray = count
    End Function

    ' CheckIPvalidation - Code to fill possile empty left spaces when recognising IP address
    Public Sub CheckIPvalidation(ByRef pIpAddress As String)

        ' Needs at least four dot-separated numeric parts. Fewer parts throw
        ' IndexOutOfRangeException, non-numeric parts throw FormatException, and parts beyond the
        ' fourth are dropped.
        Dim ipArray() As String = pIpAddress.Split("."c)

        pIpAddress = Integer.Parse(ipArray(0)).ToString() & "." _
                              & Integer.Parse(ipArray(1)).ToString() & "." _
                              & Integer.Parse(ipArray(2)).ToString() & "." _
                              & Integer.Parse(ipArray(3)).ToString()

    End Sub

    Public Sub UDPDiscoverDevicesAsync(ByVal timeout As Int32)
    End Sub

    ' End Ethernet Section
#End Region

#Region "High level functions"

#Region "Misc"

    ' CommIdentifyDevice - Sends global IP command and waits against certain timeout 
    ' to receave response from the connected device
    ' INPUTS:  reference to actual connection details
    ' OUTPUT: response string
    Public Function CommIdentifyDevice(ByRef pConnectionDetails As ConnectionDetails) As Byte()
        Dim comIPDiscoverReply As String = "~01@ OK"
        Dim comIPDiscover As String = "#" & vbCr
        Dim sBuffIP As Byte() = System.Text.Encoding.ASCII.GetBytes(comIPDiscover)
        Dim rBuffIP As Byte() = Nothing
        Dim rcIP As Int32

        rcIP = CommunicateWithDevice(pConnectionDetails, sBuffIP, rBuffIP)

        ' A negative code gives Nothing, and a serial exchange that got no bytes also leaves
        ' rBuffIP as Nothing.
        If (rcIP < 0) Then
            CommIdentifyDevice = Nothing
        Else
            CommIdentifyDevice = rBuffIP
        End If
    End Function

    ' CommPingDevice - Sends a global IP command and check if we get proper reply
    ' INPUTS: pConnectionDetails - connection details to be checked
    ' OUTPUT: true or false if successful or not
    Public Function CommPingDevice(ByRef pConnectionDetails As ConnectionDetails) As Boolean
        If (pConnectionDetails Is Nothing = False) Then
            If (pConnectionDetails._CommunicationMethod = Globals.CommunicationMethods.Serial_COM) Then
                Dim sBuffButton As Byte() = {35, 13}
                Dim rBuffButton As Byte() = Nothing
                Dim rcButton As Int32

                rcButton = CommunicateWithDevice(pConnectionDetails, sBuffButton, rBuffButton)

                ' On serial, success needs a reply containing "OK".
                If (rcButton < 0) OrElse (rBuffButton Is Nothing) Then
                Else
                    If (System.Text.Encoding.ASCII.GetString(rBuffButton).Contains("OK")) Then
                        CommPingDevice = True
                        Exit Function
                    End If
                End If

                CommPingDevice = False
                Exit Function
            ElseIf (pConnectionDetails._CommunicationMethod = Globals.CommunicationMethods.Ethernet_UDP) Then
                Dim rcBuff As Byte()

                rcBuff = CommIdentifyDevice(pConnectionDetails)

                ' On UDP any non-Nothing reply counts as success; the content is not checked.
                If (rcBuff Is Nothing) Then
                    CommPingDevice = False
                    Exit Function
                Else
                    CommPingDevice = True
                    Exit Function
                End If
            End If
        End If
        CommPingDevice = False
    End Function

    ' CommPingIRCaptureDevice - Sends a global string we get from IR message and pings the device
    ' INPUTS: pConnectionDetails - connection details to be checked
    ' OUTPUT: true or false if successful or not
    Public Function CommPingIRCaptureDevice(ByRef pConnectionDetails As ConnectionDetails) As Boolean
        If (pConnectionDetails Is Nothing = False) Then
            If (pConnectionDetails._CommunicationMethod = Globals.CommunicationMethods.Serial_COM) Then
                Dim sBuffButton As Byte() = {35, 13}
                Dim rBuffButton As Byte() = Nothing
                Dim rcButton As Int32

                rcButton = CommunicateWithDevice(pConnectionDetails, sBuffButton, rBuffButton)

                If (rcButton < 0) OrElse (rBuffButton Is Nothing) Then
                Else
                    ' On serial this probe succeeds only if the reply contains "~02@ OK".
                    If (System.Text.Encoding.ASCII.GetString(rBuffButton).Contains("~02@ OK")) Then
                        CommPingIRCaptureDevice = True
                        Exit Function
                    End If
                End If

                CommPingIRCaptureDevice = False
                Exit Function
            ElseIf (pConnectionDetails._CommunicationMethod = Globals.CommunicationMethods.Ethernet_UDP) Then
                Dim rcBuff As Byte()

                rcBuff = CommIdentifyDevice(pConnectionDetails)

                If (rcBuff Is Nothing) Then
                    CommPingIRCaptureDevice = False
                    Exit Function
                Else
                    CommPingIRCaptureDevice = True
                    Exit Function
                End If
            End If
        End If
        CommPingIRCaptureDevice = False
    End Function

    ' CommTestButton -  COM interface for Test Macro button
    ' INPUT: pConnectionDetails - Connection details
    '        buttonIndex - index of Test Macro button
    ' OUTPUT: result code of the communication, < 0 - if failed
    Public Function CommTestButton(ByRef pConnectionDetails As ConnectionDetails, ByVal buttonIndex As Integer) As Integer
        ' CByte throws OverflowException for an index outside 0..255 before anything is sent.
        Dim sBuffButton As Byte() = {0, 1, 0, 4, CByte(buttonIndex), 0, 0}
        Dim rBuffButton As Byte() = Nothing
        Dim rcButton As Int32

        rcButton = CommunicateWithDevice(pConnectionDetails, sBuffButton, rBuffButton)

        CommTestButton = rcButton
    End Function

#End Region
   
    ' CommGetLedsStatus -  Gets Led Status command to communicate with device
    ' INPUT: reference to device connection details
    ' OUTPUT: array of bytets containing Led status for LOW (0xFF) or HIGH (0x0F) states
    Public Function CommGetLedsStatus(ByRef pConnectionDetails As ConnectionDetails) As Byte()
        Dim sBuffPort As Byte() = {0, 0, 0, 7, 0, 0, 0}
        Dim rBuffPort As Byte() = Nothing
        Dim rcPort As Int32
        Dim ledMapCount As Byte
        Dim rBuffLeds As Byte()

        rcPort = CommunicateWithDevice(pConnectionDetails, sBuffPort, rBuffPort)

        rBuffLeds = Nothing

        Dim i As Integer
        ' The reply must be at least 40 bytes. With the count capped at 32, the highest index read
        ' is 8 + 31 = 39.
        If Not ((rcPort < 0) OrElse (rBuffPort Is Nothing) OrElse (rBuffPort.Length < 40)) Then
            ledMapCount = rBuffPort(7)
            ' A count over 32 becomes 0, which yields an empty array rather than Nothing. Nothing
            ' therefore means the exchange failed, and empty means no usable LED count.
            If (ledMapCount > 32) Then
                ledMapCount = 0
            End If

            ReDim rBuffLeds(ledMapCount - 1)

            For i = 0 To ledMapCount - 1
                rBuffLeds(i) = rBuffPort(8 + i)
            Next
        End If

        CommGetLedsStatus = rBuffLeds
    End Function

    ' CommGetPortMap -  Gets port map command to communicate with device
    ' INPUT: reference to device connection details
    ' OUTPUT: array of bytes for parsing of PortMap data
    Public Function CommGetPortMap(ByRef pConnectionDetails As ConnectionDetails, ByVal portIndex As Integer) As Byte()
        Dim sBuffPortMap As Byte() = {0, 0, 0, 13, 0, 0, 0, CByte(portIndex)}
        Dim rBuffPortMap As Byte() = Nothing
        Dim rcPort As Int32

        rcPort = CommunicateWithDevice(pConnectionDetails, sBuffPortMap, rBuffPortMap)

        If (rcPort < 0) Then
            CommGetPortMap = Nothing
        Else
            CommGetPortMap = rBuffPortMap
        End If
    End Function

    ' CommSetPortMap - Sets port map settings to communicate with device
    ' INPUT: pConnectionDetails - connection details
    '           sBuff - data to send to device
    ' OUTPUT: status of operation
    Public Function CommSetPortMap(ByRef pConnectionDetails As ConnectionDetails, ByRef sBuff As Byte()) As Integer
        Dim rBuff As Byte() = Nothing

        ' Codes: 1 reply starts with "OK PORTMAP", -1 other reply, -2 no reply bytes, -3
        ' communication error. A result of 0 passes the first check and is caught by the Nothing
        ' check.
        Dim rc As Int32 = CommunicateWithDevice(pConnectionDetails, sBuff, rBuff)

        If rc < 0 Then
            CommSetPortMap = -3
            Exit Function
        End If

        If rBuff Is Nothing Then
            CommSetPortMap = -2
            Exit Function
        End If

        If Not System.Text.Encoding.ASCII.GetString(rBuff).StartsWith("OK PORTMAP") Then
            CommSetPortMap = -1
            Exit Function
        End If

        CommSetPortMap = 1
    End Function

    ' CommGetSerialSettings - Gets serial setting command to communicate with device
    ' INPUT: reference to device connection details
    ' OUTPUT: array of bytes for parsing of Serial settings data
    Public Function CommGetSerialSettings(ByRef pConnectionDetails As ConnectionDetails) As Byte()
        Dim sBuffPort As Byte() = {0, 0, 0, 2, 0, 0, 0}
        Dim rBuffPort As Byte() = Nothing
        Dim rcPort As Int32

        rcPort = CommunicateWithDevice(pConnectionDetails, sBuffPort, rBuffPort)

        If (rcPort < 0) Then
            CommGetSerialSettings = Nothing
        Else
            CommGetSerialSettings = rBuffPort
        End If
    End Function

    ' CommSetSerialSettings - Sets serial setting to communicate with device
    ' INPUT: pConnectionDetails - connection details
    '           sBuff - data to send to device
    ' OUTPUT: status of operation
    Public Function CommSetSerialSettings(ByRef pConnectionDetails As ConnectionDetails, ByRef sBuff As Byte()) As Integer
        Dim rBuff As Byte() = Nothing

        ' Same code scheme as CommSetPortMap, with "OK SRL" as the expected reply.
        Dim rc As Int32 = CommunicateWithDevice(pConnectionDetails, sBuff, rBuff)

        If rc < 0 Then
            CommSetSerialSettings = -3
            Exit Function
        End If

        If rBuff Is Nothing Then
            CommSetSerialSettings = -2
            Exit Function
        End If

        If Not System.Text.Encoding.ASCII.GetString(rBuff).StartsWith("OK SRL") Then
            CommSetSerialSettings = -1
            Exit Function
        End If

        CommSetSerialSettings = 1
    End Function

    ' CommGetEthernetSettings - Gets ethernet setting command to communicate with device
    ' INPUT: reference to device connection details
    ' OUTPUT: array of bytes for parsing of Ethernet settings data
    Public Function CommGetEthernetSettings(ByRef pConnectionDetails As ConnectionDetails) As Byte()
        Dim sBuffPort As Byte() = {0, 0, 0, 3, 0, 0, 0}
        Dim rBuffPort As Byte() = Nothing
        Dim rcPort As Int32

        rcPort = CommunicateWithDevice(pConnectionDetails, sBuffPort, rBuffPort)

        If (rcPort < 0) Then
            CommGetEthernetSettings = Nothing
        Else
            CommGetEthernetSettings = rBuffPort
        End If
    End Function

    ' CommSetEthernetSettings - Set ethernet setting to communicate with device
    ' INPUT: pConnectionDetails - connection details
    '           sBuff - data to send to device
    ' OUTPUT: status of operation
    Public Function CommSetEthernetSettings(ByRef pConnectionDetails As ConnectionDetails, ByRef sBuff As Byte()) As Integer
        Dim rBuff As Byte() = Nothing

        ' Same code scheme as CommSetPortMap, with "OK RMT" as the expected reply.
        Dim rc As Int32 = CommunicateWithDevice(pConnectionDetails, sBuff, rBuff)

        If rc < 0 Then
            CommSetEthernetSettings = -3
            Exit Function
        End If

        If rBuff Is Nothing Then
            CommSetEthernetSettings = -2
            Exit Function
        End If

        If Not System.Text.Encoding.ASCII.GetString(rBuff).StartsWith("OK RMT") Then
            CommSetEthernetSettings = -1
            Exit Function
        End If

        CommSetEthernetSettings = 1
    End Function

    ' CommSetButtonHeader - OVERLOADED Sets the Button Header for the current Macro Button
    ' INPUT:  pConnectionDetails - connection details
    '          buttonIndex - index of Test Macro button  (1 - 20)
    '          description - buttons description (string with max of 31 character can be empty but not Nothing)
    '          mode - button mode must be 1 (Latched), 0 (Momentary) or 2 (Toggle)
    '          macrosCount - Number of macros button contains (1 - 20)
    ' OUTPUT: True or False
    Public Function CommSetButtonHeader(ByRef pConnectionDetails As ConnectionDetails, ByVal buttonIndex As Integer, ByVal description As String, ByVal mode As Byte, ByVal macrosCount As Byte) As Boolean
        ' Passes BUTTON, so bytes 41-43 stay zero.
        Return CommSetButtonHeader(pConnectionDetails, buttonIndex, description, mode, macrosCount, Globals.MacroTypes.BUTTON, 0, Globals.DigitalEvents.HIGH_TO_LOW, 0)
    End Function

    ' CommSetButtonHeader - OVERLOADED Sets the Button Header for the current Macro Button
    ' INPUT:  pConnectionDetails - connection details
    '          buttonIndex - index of Test Macro button  (1 - 20)
    '          description - buttons description (string with max of 31 character can be empty but not Nothing)
    '          mode - button mode must be 1 (Latched), 0 (Momentary) or 2 (Toggle)
    '          macrosCount - Number of macros button contains (1 - 20)
    '          macroType - type if the macro calling (BUTTON, INACITIVITY or DIGITAL_IN)
    '          inactivityThreshold - inactivity threshold in seconds (max 65536 or 18 hours) for inactivity macro
    '          digitalEvent - event that triggers digtal input macro
    '          digitalTimeout - timeout for the digital input macro
    ' OUTPUT: True or False
    Public Function CommSetButtonHeader(ByRef pConnectionDetails As ConnectionDetails, ByVal buttonIndex As Integer, ByVal description As String,
                                        ByVal mode As Byte, ByVal macrosCount As Byte, ByVal macroType As Globals.MacroTypes, ByVal inactivityThreshold As Integer, ByVal digitalEvent As Globals.DigitalEvents, ByVal digitalTimeout As Integer) As Boolean
        Dim sBuffPort(0 To 456) As Byte
        Dim rBuffPort As Byte() = Nothing
        Dim rcPort As Int32

        sBuffPort(0) = 0
        sBuffPort(1) = 1
        sBuffPort(2) = 0
        sBuffPort(3) = 11
        sBuffPort(4) = CByte(buttonIndex)
        ' Bytes 5-6 carry msgLen high byte first: 450 gives 1 and 194. With the 7-byte prefix that
        ' makes the 457-byte buffer.
        Dim msgLen As Integer = 450
        sBuffPort(5) = Math.Floor(msgLen / 256)
        sBuffPort(6) = msgLen Mod 256
        sBuffPort(PROTOCOL_INDEX_HEADER_BUTTON_MODE) = mode

        If (description Is Nothing) Then
            description = ""
        End If

        ' Bytes 8-39 hold exactly 32 description bytes, zero-padded. Longer text is cut at 32
        ' characters, and a 32-character text leaves no zero byte. Non-ASCII characters are sent
        ' as '?'.
        For i As Integer = 0 To MAX_BUTTON_NAME_LENGTH - 1
            If (i < description.Length()) Then
                sBuffPort(PROTOCOL_INDEX_HEADER_BUTTON_DESCRIPTION + i) = System.Text.Encoding.ASCII.GetBytes(description)(i)
            Else
                sBuffPort(PROTOCOL_INDEX_HEADER_BUTTON_DESCRIPTION + i) = 0
            End If
        Next

        ' Byte 40 is the macro count. Bytes 41-43 are set only for DIGITAL_IN, and every other
        ' byte up to 456 stays zero.
        sBuffPort(PROTOCOL_INDEX_HEADER_BUTTON_MACROS_COUNT) = macrosCount

        If (macroType = Globals.MacroTypes.INACTIVITY) Then
        ElseIf (macroType = Globals.MacroTypes.DIGITAL_IN) Then
            sBuffPort(PROTOCOL_INDEX_HEADER_SPECIAL_DIGITAL_EVENT) = digitalEvent
            ' digitalTimeout goes high byte first and must be 0..65535. For example, 300 gives 1
            ' and 44; larger values overflow the Byte.
            sBuffPort(PROTOCOL_INDEX_HEADER_SPECIAL_DIGITAL_TIMEOUT) = Math.Floor(digitalTimeout / 256)
            sBuffPort(PROTOCOL_INDEX_HEADER_SPECIAL_DIGITAL_TIMEOUT + 1) = digitalTimeout Mod 256
        End If

        rcPort = CommunicateWithDevice(pConnectionDetails, sBuffPort, rBuffPort)

        ' Success requires a positive result code and a reply starting with "OK BTN HDR". Any
        ' other outcome returns False.
        If ((rcPort <= 0) OrElse (rBuffPort Is Nothing) OrElse (rBuffPort.Length <= 0) OrElse (Not System.Text.Encoding.ASCII.GetString(rBuffPort).StartsWith("OK BTN HDR"))) Then
            Return False
        Else
            Return True
        End If
    End Function

#Region "IR Learning Implementation"

    ' CommGetIRLearningFlag - Acquires the current IR Learning flag for the currently connected device.
    ' INPUT: reference to device connection details, reference to boolean holding return value
    ' OUTPUT: returns true/false, but doesn't mean success.. We always return true unless we have a gross error.
    ' It can only fail due to timeout errors or a bad flag read that exceeds the number of data bytes being set
    Public Function CommGetIRLearningFlag(ByRef pConnectionDetails As ConnectionDetails, ByRef flag As Boolean) As Boolean
        ' Send the command to get this flag
        Dim sBuffFlag() As Byte = {0, 0, 0, 8, 0, 0, 1}
        Dim rBuffFlag As Byte() = Nothing

        ' The result code is ignored; validity is judged only from the reply bytes.
        CommunicateWithDevice(pConnectionDetails, sBuffFlag, rBuffFlag)

        ' Check the return buffer for validity
        If (rBuffFlag Is Nothing) Then
            CommGetIRLearningFlag = False
            Exit Function
        End If

        ' The flag sits at byte 8, so at least 9 bytes are needed. On False, flag keeps its
        ' previous value.
        If (rBuffFlag.Length < 9) Then
            CommGetIRLearningFlag = False
            Exit Function
        End If

        flag = (rBuffFlag(8) <> 0)

        ' Finally, return success
        CommGetIRLearningFlag = True
    End Function

    ' CommSetIRLearningFlag - Sets the current IR Learning flag for the currently connected device.
    ' INPUT: reference to device connection details, boolean holding new value
    ' OUTPUT: returns true/false, success/fail
    Public Function CommSetIRLearningFlag(ByRef pConnectionDetails As ConnectionDetails, ByVal flag As Boolean) As Boolean
        ' Send the command to set this flag
        Dim sBuffFlag() As Byte = {0, 1, 0, 8, 0, 0, 2, &HFF, IIf(flag, 1, 0)}
        Dim rBuffFlag As Byte() = Nothing

        ' The result code is ignored; only a reply starting with "OK DEVICE FLAGS" counts as
        ' success.
        CommunicateWithDevice(pConnectionDetails, sBuffFlag, rBuffFlag)

        ' Check the return buffer for validity
        If (rBuffFlag Is Nothing) Then
            CommSetIRLearningFlag = False
            Exit Function
        End If

        Dim comReply As String = System.Text.Encoding.ASCII.GetString(rBuffFlag)

        ' Validate the Reply
        If (comReply.StartsWith("OK DEVICE FLAGS")) Then
            CommSetIRLearningFlag = True
            Exit Function
        Else
            CommSetIRLearningFlag = False
            Exit Function
        End If
    End Function

#End Region

#End Region

#Region "Main function - Communicate with device"
    ' CommunicateWithDeviceCOM - Sends COM message to the device and waits for response
    ' INPUT: sBuff - send buffer
    ' OUTPUT: rBuff - receive buffer, function returns the number of received bytes, or negative number in the case connection error
    Public Function CommunicateWithDeviceCOM(ByVal comPort As Integer, ByVal sBuff As Byte(), ByRef rBuff As Byte()) As Integer
        ' Every exchange opens and then closes the port (see Finally), so no serial session
        ' persists between calls. A port that fails to open surfaces as -1 through the send path.
        Try
            ' Init COM
            GetInstance().InitCOM(comPort)

            If (GetInstance().SendCOMToDevice(sBuff, rBuff) = True) Then
                If (rBuff Is Nothing) Then
                    CommunicateWithDeviceCOM = 0 ' Not Successful
                Else
                    CommunicateWithDeviceCOM = rBuff.Length()
                End If
            Else
                CommunicateWithDeviceCOM = -1 ' Not successful
            End If
        Catch ex As Exception
            CommunicateWithDeviceCOM = -2 ' Unknown exception
        Finally
            GetInstance().CloseCOM()
        End Try
    End Function

    ' CommunicateWithConnectedDevice - Sends message to the connected device (wrapper function for CommunicateWithDevice)
    ' INPUT: sBuff - the send buffer
    ' OUTPUT: rBuff - the receiver buffer
    Public Function CommunicateWithConnectedDevice(ByVal sBuff As Byte(), ByRef rBuff As Byte()) As Int32
        Return CommunicateWithDevice(Nothing, sBuff, rBuff)
    End Function

    ' CommunicateWithDevice - Main function to communicate with device
    ' INPUT: pConnectionDetails - specific connection details, sBuff - send buffer
    ' OUTPUT: rBuff - receive buffer, function returns the number of received bytes, or negative number in the case connection error
    Public Function CommunicateWithDevice(ByRef pConnectionDetails As ConnectionDetails,
                                          ByVal sBuff As Byte(),
                                          ByRef rBuff As Byte()) As Int32

        Return CommunicateWithDeviceSync(pConnectionDetails, sBuff, rBuff)
    End Function

    Public Function CommunicateWithDeviceSync(ByRef pConnectionDetails As ConnectionDetails,
                                          ByVal sBuff As Byte(),
                                          ByRef rBuff As Byte()) As Int32
        Dim localComPort As Int32
        Dim localCommunicationMethod As Globals.CommunicationMethods
        Dim localUDPAddress As String
        Dim localUDPPort As Int32

        ' Nothing means use the singleton's own connection details.
        If (pConnectionDetails Is Nothing) Then
            localCommunicationMethod = connection._CommunicationMethod
            localUDPAddress = connection._IPAddress
            localUDPPort = connection._EthPort
            localComPort = connection._ComPort
        Else
            localCommunicationMethod = pConnectionDetails._CommunicationMethod
            localUDPAddress = pConnectionDetails._IPAddress
            localUDPPort = pConnectionDetails._EthPort
            localComPort = pConnectionDetails._ComPort
        End If

        If (localCommunicationMethod = Globals.CommunicationMethods.Ethernet_UDP) Then
            ' The UDP port comes from _EthPort here.
            CommunicateWithDeviceSync = CommunicateWithDeviceUDP(localUDPAddress, localUDPPort, sBuff, rBuff)
        ElseIf (localCommunicationMethod = Globals.CommunicationMethods.Serial_COM) Then
            CommunicateWithDeviceSync = CommunicateWithDeviceCOM(localComPort, sBuff, rBuff)
        Else
            CommunicateWithDeviceSync = -1
        End If

    End Function
    ' CommunicateWithDeviceAsync - OBSOLETE Code to communicate with devices using the thread buffers
    Public Sub CommunicateWithDeviceAsync()
        Dim localComPort As Int32
        Dim localCommunicationMethod As Globals.CommunicationMethods
        Dim localUDPAddress As String
        Dim localUDPPort As Int32

        ' Results are left in threadRC and threadRBuff. The UDP port is _UDPPort or UDP_DEFAULT_PORT.
        If (threadConnectionDetails Is Nothing) Then
            localCommunicationMethod = connection._CommunicationMethod
            localUDPAddress = connection._IPAddress
            localUDPPort = connection._UDPPort
            localComPort = connection._ComPort
        Else
            localCommunicationMethod = threadConnectionDetails._CommunicationMethod
            localUDPAddress = threadConnectionDetails._IPAddress
            localUDPPort = UDP_DEFAULT_PORT
            localComPort = threadConnectionDetails._ComPort
        End If

        If (localCommunicationMethod = Globals.CommunicationMethods.Ethernet_UDP) Then
            threadRC = CommunicateWithDeviceUDP(localUDPAddress, localUDPPort, threadSBuff, threadRBuff)
        ElseIf (localCommunicationMethod = Globals.CommunicationMethods.Serial_COM) Then
            threadRC = CommunicateWithDeviceCOM(localComPort, threadSBuff, threadRBuff)
        Else
            threadRC = -1
        End If
    End Sub

#End Region
End Class
