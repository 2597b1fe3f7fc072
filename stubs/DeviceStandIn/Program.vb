' Stand-in for the room-control device, which is not rebuilt: a plain UDP responder on 127.0.0.1
' that lets the program's own code connect and exchange messages. "#" + CR is answered
' "~01@ OK" + CR LF, any other message "OK" + CR LF. It prints what it receives.
' Usage: mono DeviceStandIn.exe [port]   (default 50000)
Imports System.Net
Imports System.Net.Sockets
Imports System.Text

Module Program

    Sub Main(ByVal args As String())
        Dim port As Integer = If(args.Length > 0, Integer.Parse(args(0)), 50000)
        Using udp As New UdpClient(New IPEndPoint(IPAddress.Loopback, port))
            Console.WriteLine("Device stand-in listening on 127.0.0.1:" & port)
            Do
                Dim sender As New IPEndPoint(IPAddress.Any, 0)
                Dim request As Byte() = udp.Receive(sender)
                Console.WriteLine(sender.ToString() & " <- " & BitConverter.ToString(request))
                Dim reply As String = If(Encoding.ASCII.GetString(request) = "#" & vbCr, "~01@ OK", "OK") & vbCrLf
                udp.Send(Encoding.ASCII.GetBytes(reply), reply.Length, sender)
            Loop
        End Using
    End Sub

End Module
