''' <summary>
''' Holds one connection's settings: a communication method, an IP address, Ethernet and UDP ports,
''' and a COM port, either defaulted or supplied by the caller.
''' </summary>
Public Class ConnectionDetails
    Public _CommunicationMethod As Globals.CommunicationMethods
    Public _IPAddress As String
    ''' <summary>
    ''' Neither constructor assigns this, so it starts at UDP_DEFAULT_PORT whatever pEthPort is
    ''' passed.
    ''' </summary>
    Public _UDPPort As Integer = UDP_DEFAULT_PORT
    Public _ComPort As Integer
    Public _EthPort As Integer
    Public Sub New()
        _CommunicationMethod = Globals.CommunicationMethods.No_Communication
        _IPAddress = "0.0.0.0"
        _EthPort = UDP_DEFAULT_PORT
        _ComPort = 1
    End Sub
    Public Sub New(ByVal pCommunicationMethod As Globals.CommunicationMethods, ByVal pIPAddress As String, ByVal pEthPort As Integer, ByVal pComPort As Integer)
        _CommunicationMethod = pCommunicationMethod
        _IPAddress = pIPAddress
        _ComPort = pComPort
        _EthPort = pEthPort
    End Sub
End Class
