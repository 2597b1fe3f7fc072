Imports System.Management
Imports System.Text.RegularExpressions

''' <summary>
''' Finds the serial ports of Telvilor's USB CDC devices through WMI.
''' </summary>
Public Class Win32_UsbDevice

    ''' <summary>
    ''' The "COMn" names of the Win32_PnPEntity entries whose manufacturer names Telvilor and whose
    ''' name carries "(COMn)". Where WMI can't be queried the list is empty.
    ''' </summary>
    Public Shared Function GetTelvilorCdcPorts() As List(Of String)
        Dim ports As New List(Of String)
        Try
            Using searcher As New ManagementObjectSearcher("SELECT Name, Manufacturer FROM Win32_PnPEntity WHERE Manufacturer LIKE '%Telvilor%'")
                For Each entity As ManagementObject In searcher.Get()
                    Dim m As Match = Regex.Match("" & entity("Name"), "\((COM\d+)\)")
                    If (m.Success) Then ports.Add(m.Groups(1).Value)
                Next
            End Using
        Catch ex As Exception
        End Try
        Return ports
    End Function

End Class
