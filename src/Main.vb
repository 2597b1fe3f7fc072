''' <summary>
''' The upload window: the connection button and status, and the progress that
''' CommSocket.CommunicateWithDeviceUDPForFwFunction shows while it sends a firmware file.
''' </summary>
Public Class Main

End Class
