Imports System.Text

''' <summary>
''' Each test drives CommSocket against a UdpPeer on the loopback address. Serial cases reach that
''' same peer through a Pty opened on the peer's port, which is why a COM request shows up in
''' device.Requests.
''' </summary>
Public Class CommandTests

    ''' <summary>
    ''' Tests read and set fields of this instance (connection, sendCOMWithHeader);
    ''' ExchangesGoByTheConnectionMethod and SerialHeaderGoesBeforeThePayload put back what they
    ''' change before they end.
    ''' </summary>
    Private ReadOnly socket As CommSocket = CommSocket.GetInstance()
    ''' <summary>
    ''' Reply bytes for Peer. Nothing makes the peer answer nothing, which the ping test uses for a
    ''' silent device.
    ''' </summary>
    Private answer As Byte()

    ' A device of the test's own that answers whatever the test last set.
    Private Function Peer() As UdpPeer
        ' The lambda reads answer when each request arrives, not when the peer is made. So
        ' AnswerWith, or a new answer set inside a Using block, changes the replies of a peer that
        ' is already running.
        Return New UdpPeer(Function(r) answer)
    End Function

    Private Sub AnswerWith(ByVal text As String)
        answer = UdpPeer.Ascii(text)
    End Sub

    Private Shared Function Udp(ByVal peer As UdpPeer) As ConnectionDetails
        ' Only the method, address and port are filled for UDP; Serial below fills only the COM
        ' number, the last argument.
        Return New ConnectionDetails(Globals.CommunicationMethods.Ethernet_UDP, "127.0.0.1", peer.Port, 0)
    End Function

    Private Shared Function Serial(ByVal number As Integer) As ConnectionDetails
        Return New ConnectionDetails(Globals.CommunicationMethods.Serial_COM, Nothing, 0, number)
    End Function

    ''' <summary>
    ''' Default details with no method: the tests expect False from pings, Nothing from getters and
    ''' -3 from setters.
    ''' </summary>
    Private Shared ReadOnly NoConnection As New ConnectionDetails()

    Private Shared Function Text(ByVal bytes As Byte()) As String
        Return Encoding.ASCII.GetString(bytes)
    End Function

    <Fact>
    Public Sub ExchangesGoByTheConnectionMethod()
        AnswerWith("OK")
        Dim rBuff As Byte() = Nothing
        Using device As UdpPeer = Peer(), port As New Pty(4, device.Port)
            socket.connection = Udp(device)
            ' With connection set to UDP the request reaches the peer unchanged, and the 2
            ' returned equals the length of the two-byte reply "OK".
            Assert.Equal(2, socket.CommunicateWithConnectedDevice({1, 2, 3}, rBuff))
            Assert.Equal({1, 2, 3}, device.Requests.Last())

            ' The explicit details are used here, not connection: the request leaves by COM4,
            ' reaches the same peer through the Pty, and rBuff gets the reply.
            Assert.Equal(2, socket.CommunicateWithDevice(Serial(4), {4, 5}, rBuff))
            Assert.Equal({4, 5}, device.Requests.Last())
            Assert.Equal("OK", Text(rBuff))
        End Using
        socket.connection = New ConnectionDetails()
        ' After the reset to default details there is no method, so the exchange returns -1.
        Assert.Equal(-1, socket.CommunicateWithConnectedDevice({1}, rBuff))
    End Sub

    <Fact>
    Public Sub PingsTakeAnyUdpReplyButCheckTheSerialReply()
        AnswerWith("NOPE")
        Using device As UdpPeer = Peer(), port As New Pty(4, device.Port)
            ' CommIdentifyDevice hands back the raw reply bytes, whatever they say.
            Assert.Equal("NOPE", Text(socket.CommIdentifyDevice(Udp(device))))
            ' Over UDP any reply counts, so both pings pass on "NOPE".
            Assert.True(socket.CommPingDevice(Udp(device)))
            Assert.True(socket.CommPingIRCaptureDevice(Udp(device)))

            ' Over serial the reply is checked: CommPingDevice wants "~01@ OK" and
            ' CommPingIRCaptureDevice wants "~02@ OK", and each fails on the other's reply.
            Assert.False(socket.CommPingDevice(Serial(4)))
            AnswerWith("~01@ OK")
            Assert.True(socket.CommPingDevice(Serial(4)))
            Assert.False(socket.CommPingIRCaptureDevice(Serial(4)))
            AnswerWith("~02@ OK")
            Assert.True(socket.CommPingIRCaptureDevice(Serial(4)))
            ' Every ping, UDP or serial, sent the same request: "#" followed by CR.
            Assert.All(device.Requests, Sub(r) Assert.Equal("#" & vbCr, Text(r)))
        End Using
        answer = Nothing
        Using silent As UdpPeer = Peer()
            ' A peer that answers nothing makes the UDP ping False.
            Assert.False(socket.CommPingDevice(Udp(silent)))
        End Using
        Assert.False(socket.CommPingDevice(NoConnection))
    End Sub

    <Fact>
    Public Sub TestButtonAndLedsStatus()
        Using device As UdpPeer = Peer()
            AnswerWith("OK")
            ' The return of 2 equals the length of the "OK" reply. The button number 9 lands at
            ' index 4 of the seven request bytes.
            Assert.Equal(2, socket.CommTestButton(Udp(device), 9))
            Assert.Equal({0, 1, 0, 4, 9, 0, 0}, device.Requests.Last())

            ' In this 40-byte reply, index 7 set to 3 returns the three bytes from index 8. Set to
            ' 33, more than the 32 bytes after index 8, it gives an empty array rather than
            ' Nothing.
            Dim leds(39) As Byte
            leds(7) = 3
            leds(8) = &HFF
            leds(9) = &HF
            leds(10) = &HFF
            answer = leds
            Assert.Equal({&HFF, &HF, &HFF}, socket.CommGetLedsStatus(Udp(device)))
            Assert.Equal({0, 0, 0, 7, 0, 0, 0}, device.Requests.Last())
            leds(7) = 33
            Assert.Empty(socket.CommGetLedsStatus(Udp(device)))
            ' A reply one byte short of 40 gives Nothing instead of an array.
            answer = leds.Take(39).ToArray()
            Assert.Null(socket.CommGetLedsStatus(Udp(device)))
        End Using
    End Sub

    <Fact>
    Public Sub PortMapAndSettingsRepliesGiveTheirCodes()
        Dim data As Byte() = {9, 8, 7}
        Using device As UdpPeer = Peer()
            ' Getters return the reply bytes as they came; the port number 5 is the eighth request
            ' byte.
            AnswerWith("OK PORTMAP 5")
            Assert.Equal("OK PORTMAP 5", Text(socket.CommGetPortMap(Udp(device), 5)))
            Assert.Equal({0, 0, 0, 13, 0, 0, 0, 5}, device.Requests.Last())
            ' Setters send data unchanged; with the port map reply current, CommSetPortMap returns
            ' 1.
            Assert.Equal(1, socket.CommSetPortMap(Udp(device), data))
            Assert.Equal(data, device.Requests.Last())

            AnswerWith("OK SRL")
            Assert.Equal("OK SRL", Text(socket.CommGetSerialSettings(Udp(device))))
            Assert.Equal({0, 0, 0, 2, 0, 0, 0}, device.Requests.Last())
            ' A setter returns 1 only when the current reply belongs to its own group; the setters
            ' of other groups return -1 on it.
            Assert.Equal(1, socket.CommSetSerialSettings(Udp(device), data))
            Assert.Equal(-1, socket.CommSetPortMap(Udp(device), data))
            Assert.Equal(-1, socket.CommSetEthernetSettings(Udp(device), data))

            AnswerWith("OK RMT")
            Assert.Equal("OK RMT", Text(socket.CommGetEthernetSettings(Udp(device))))
            Assert.Equal({0, 0, 0, 3, 0, 0, 0}, device.Requests.Last())
            Assert.Equal(1, socket.CommSetEthernetSettings(Udp(device), data))
            Assert.Equal(-1, socket.CommSetSerialSettings(Udp(device), data))
        End Using

        ' With no connection, getters give Nothing and setters give -3, with no peer needed.
        Assert.Null(socket.CommGetPortMap(NoConnection, 5))
        Assert.Null(socket.CommGetSerialSettings(NoConnection))
        Assert.Null(socket.CommGetEthernetSettings(NoConnection))
        Assert.Equal(-3, socket.CommSetPortMap(NoConnection, data))
        Assert.Equal(-3, socket.CommSetSerialSettings(NoConnection, data))
        Assert.Equal(-3, socket.CommSetEthernetSettings(NoConnection, data))
    End Sub

    <Fact>
    Public Sub ButtonHeaderRequestsHoldTheButtonAndItsMacro()
        Using device As UdpPeer = Peer()
            AnswerWith("OK BTN HDR")
            ' The request is 457 bytes: button number 3 at index 4, the name at indexes 8 to 39
            ' padded with zero bytes, the last argument 2 at index 40, and zeros after it.
            Assert.True(socket.CommSetButtonHeader(Udp(device), 3, "Lobby", 1, 2))
            Dim request As Byte() = device.Requests.Last()
            Assert.Equal(457, request.Length)
            Assert.Equal({0, 1, 0, 11, 3, 1, 194, 1}, request.Take(8).ToArray())
            Assert.Equal("Lobby" & New String(Chr(0), 27), Encoding.ASCII.GetString(request, 8, 32))
            Assert.Equal(2, request(40))
            Assert.All(request.Skip(41), Sub(b) Assert.Equal(0, b))

            ' A 40-character name is cut to 32. Bytes 40 to 43 become 1, 1, 1, 44; the last two
            ' match 300 written high byte first (1×256+44).
            Assert.True(socket.CommSetButtonHeader(Udp(device), 4, New String("x"c, 40), 0, 1, Globals.MacroTypes.DIGITAL_IN, 0, Globals.DigitalEvents.LOW_TO_HIGH, 300))
            request = device.Requests.Last()
            Assert.Equal(New String("x"c, 32), Encoding.ASCII.GetString(request, 8, 32))
            Assert.Equal({1, 1, 1, 44}, request.Skip(40).Take(4).ToArray())

            AnswerWith("ERR")
            ' True came with the reply "OK BTN HDR", and False comes with "ERR".
            Assert.False(socket.CommSetButtonHeader(Udp(device), 3, "Lobby", 1, 2))
        End Using
    End Sub

    <Fact>
    Public Sub IRLearningFlagIsReadFromByte8AndSet()
        Using device As UdpPeer = Peer()
            Dim flag As Boolean = False
            ' A nine-byte reply; the flag is read from index 8.
            Dim reply(8) As Byte
            reply(8) = 1
            answer = reply
            Assert.True(socket.CommGetIRLearningFlag(Udp(device), flag))
            Assert.True(flag)
            Assert.Equal({0, 0, 0, 8, 0, 0, 1}, device.Requests.Last())
            answer = reply.Take(8).ToArray()
            ' An eight-byte reply has no index 8, so the call returns False and flag keeps its
            ' earlier True.
            Assert.False(socket.CommGetIRLearningFlag(Udp(device), flag))
            Assert.True(flag)

            AnswerWith("OK DEVICE FLAGS")
            Assert.True(socket.CommSetIRLearningFlag(Udp(device), True))
            ' Setting True sends FF then 1. Setting False puts 0 at index 8, and the "ERR" reply
            ' makes that call False.
            Assert.Equal({0, 1, 0, 8, 0, 0, 2, &HFF, 1}, device.Requests.Last())
            AnswerWith("ERR")
            Assert.False(socket.CommSetIRLearningFlag(Udp(device), False))
            Assert.Equal(0, device.Requests.Last()(8))
        End Using
    End Sub

    <Fact>
    Public Sub CommandArraysUdpClientAndAddressNormalising()
        Using device As New UdpPeer(Function(r) UdpPeer.Ascii("RE:" & Text(r)))
            Dim replies(5) As String
            ' Two commands are sent, yet the call returns 6, the size of replies. Each reply lands
            ' in the slot of its command, and the other slots stay Nothing.
            Assert.Equal(6, socket.CommunicateWithDeviceUDPWithCmdArray("127.0.0.1", device.Port, {"#A", "#BC"}, replies))
            Assert.Equal({"RE:#A", "RE:#BC", Nothing, Nothing, Nothing, Nothing}, replies)

            For Each address As String In {"127.0.0.1", "localhost"}
                ' InitUDP opens the shared udpClientSocket. Even when given the name "localhost",
                ' it leaves the numeric loopback address in connection._IPAddress.
                socket.InitUDP(address, device.Port)
                CommSocket.udpClientSocket.Send(UdpPeer.Ascii(address), address.Length)
                ' The datagram reaches the peer asynchronously, so the test polls for up to two
                ' seconds before it checks.
                Dim until As DateTime = Now.AddSeconds(2)
                While (Text(device.Requests.Last()) <> address) AndAlso (Now < until)
                    Threading.Thread.Sleep(10)
                End While
                Assert.Equal(address, Text(device.Requests.Last()))
                socket.CloseUDP()
                ' CloseUDP disposes the client, so a later Send throws instead of sending.
                Assert.Throws(Of ObjectDisposedException)(Sub() CommSocket.udpClientSocket.Send({1}, 1))
            Next
            Assert.Equal("127.0.0.1", socket.connection._IPAddress)
            Assert.Equal(device.Port, socket.connection._UDPPort)
        End Using

        Dim padded As String = "010.000.001.002"
        ' CheckIPvalidation rewrites its argument in place, dropping the leading zeros of each
        ' octet.
        socket.CheckIPvalidation(padded)
        Assert.Equal("10.0.1.2", padded)
    End Sub

    <Fact>
    Public Sub SerialHeaderGoesBeforeThePayload()
        ' The 457 bytes count 0 to 255 and then start again from 0, so any shifted or lost byte
        ' shows in the comparison.
        Dim payload As Byte() = Enumerable.Range(0, 457).Select(Function(i) CByte(i Mod 256)).ToArray()
        AnswerWith("OK")
        Using device As UdpPeer = Peer(), port As New Pty(3, device.Port)
            socket.InitCOM(3)
            socket.sendCOMWithHeader = True
            Try
                Dim rBuff As Byte() = Nothing
                Assert.True(socket.SendCOMToDevice(payload, rBuff))
                Assert.StartsWith("OK", Text(rBuff))
            Finally
                socket.sendCOMWithHeader = False
                socket.CloseCOM()
            End Try
            ' The requests are joined in order, so the check holds however the serial stream was
            ' split into datagrams.
            Dim sent As Byte() = device.Requests.SelectMany(Function(r) r).ToArray()
            ' A 14-byte header comes first. Its bytes 8 and 9, 1 and 201, match the payload length
            ' 457 written high byte first (1×256+201).
            Assert.Equal({35, 13, 0, 0, 0, 0, 0, 0, 1, 201, 0, 0, 0, 0}, sent.Take(14).ToArray())
            Assert.Equal(payload, sent.Skip(14).ToArray())
        End Using
    End Sub

End Class
