' Stand-in for the outside ipTextbox control (ipTextbox.ipTextBox), which no package registry
' serves: a small working replacement written for this project. The user types an IPv4 address
' into four octet boxes, A to D; each octet can be enabled and kept within a minimum and maximum.
Public Class ipTextBox
    Inherits UserControl

    Private ReadOnly octets(3) As TextBox
    Private ReadOnly minimums() As Byte = {0, 0, 0, 0}
    Private ReadOnly maximums() As Byte = {255, 255, 255, 255}

    Public Sub New()
        For i As Integer = 0 To 3
            octets(i) = New TextBox With {.BorderStyle = BorderStyle.None, .MaxLength = 3, .Width = 24,
                                          .TextAlign = HorizontalAlignment.Center, .Location = New Point(2 + i * 31, 4)}
            AddHandler octets(i).KeyPress, AddressOf Octet_KeyPress
            AddHandler octets(i).Leave, AddressOf Octet_Leave
            Controls.Add(octets(i))
            If (i < 3) Then Controls.Add(New Label With {.Text = ".", .AutoSize = True, .Location = New Point(26 + i * 31, 4)})
        Next
    End Sub

    ''' <summary>
    ''' The typed address, each octet kept within its range; an empty octet counts as its minimum.
    ''' Empty when nothing is typed. Setting it fills the octets from dotted text.
    ''' </summary>
    Public Property IPaddress As String
        Get
            If (octets.All(Function(t) t.Text = "")) Then Return ""
            Return String.Join(".", Enumerable.Range(0, 4).Select(Function(i) GetOctet(i).ToString()))
        End Get
        Set(ByVal value As String)
            Dim parts() As String = If(value, "").Split("."c)
            For i As Integer = 0 To 3
                octets(i).Text = If(i < parts.Length, parts(i).Trim(), "")
            Next
        End Set
    End Property

    Private Function GetOctet(ByVal index As Integer) As Byte
        Dim n As Integer
        If (Not Integer.TryParse(octets(index).Text, n)) Then n = minimums(index)
        Return CByte(Math.Max(minimums(index), Math.Min(maximums(index), n)))
    End Function

    Private Sub SetOctet(ByVal index As Integer, ByVal value As Byte)
        octets(index).Text = value.ToString()
    End Sub

    ' Digits only; a dot moves on to the next octet.
    Private Sub Octet_KeyPress(ByVal sender As Object, ByVal e As KeyPressEventArgs)
        If (e.KeyChar = "."c) Then
            Dim i As Integer = Array.IndexOf(octets, sender)
            If (i < 3) Then
                octets(i + 1).Focus()
                octets(i + 1).SelectAll()
            End If
            e.Handled = True
        ElseIf (Not Char.IsDigit(e.KeyChar)) AndAlso (Not Char.IsControl(e.KeyChar)) Then
            e.Handled = True
        End If
    End Sub

    Private Sub Octet_Leave(ByVal sender As Object, ByVal e As EventArgs)
        Dim i As Integer = Array.IndexOf(octets, sender)
        If (octets(i).Text <> "") Then SetOctet(i, GetOctet(i))
    End Sub

    Public Property rangeAEnabled As Boolean
        Get
            Return octets(0).Enabled
        End Get
        Set(ByVal value As Boolean)
            octets(0).Enabled = value
        End Set
    End Property

    Public Property rangeAMininum As Byte
        Get
            Return minimums(0)
        End Get
        Set(ByVal value As Byte)
            minimums(0) = value
        End Set
    End Property

    Public Property rangeAMaximun As Byte
        Get
            Return maximums(0)
        End Get
        Set(ByVal value As Byte)
            maximums(0) = value
        End Set
    End Property

    Public Property RangeAValue As Byte
        Get
            Return GetOctet(0)
        End Get
        Set(ByVal value As Byte)
            SetOctet(0, value)
        End Set
    End Property

    Public Property rangeBEnabled As Boolean
        Get
            Return octets(1).Enabled
        End Get
        Set(ByVal value As Boolean)
            octets(1).Enabled = value
        End Set
    End Property

    Public Property rangeBMininum As Byte
        Get
            Return minimums(1)
        End Get
        Set(ByVal value As Byte)
            minimums(1) = value
        End Set
    End Property

    Public Property rangeBMaximun As Byte
        Get
            Return maximums(1)
        End Get
        Set(ByVal value As Byte)
            maximums(1) = value
        End Set
    End Property

    Public Property RangeBValue As Byte
        Get
            Return GetOctet(1)
        End Get
        Set(ByVal value As Byte)
            SetOctet(1, value)
        End Set
    End Property

    Public Property rangeCEnabled As Boolean
        Get
            Return octets(2).Enabled
        End Get
        Set(ByVal value As Boolean)
            octets(2).Enabled = value
        End Set
    End Property

    Public Property rangeCMininum As Byte
        Get
            Return minimums(2)
        End Get
        Set(ByVal value As Byte)
            minimums(2) = value
        End Set
    End Property

    Public Property rangeCMaximun As Byte
        Get
            Return maximums(2)
        End Get
        Set(ByVal value As Byte)
            maximums(2) = value
        End Set
    End Property

    Public Property RangeCValue As Byte
        Get
            Return GetOctet(2)
        End Get
        Set(ByVal value As Byte)
            SetOctet(2, value)
        End Set
    End Property

    Public Property rangeDEnabled As Boolean
        Get
            Return octets(3).Enabled
        End Get
        Set(ByVal value As Boolean)
            octets(3).Enabled = value
        End Set
    End Property

    Public Property rangeDMininum As Byte
        Get
            Return minimums(3)
        End Get
        Set(ByVal value As Byte)
            minimums(3) = value
        End Set
    End Property

    Public Property rangeDMaximun As Byte
        Get
            Return maximums(3)
        End Get
        Set(ByVal value As Byte)
            maximums(3) = value
        End Set
    End Property

    Public Property RangeDValue As Byte
        Get
            Return GetOctet(3)
        End Get
        Set(ByVal value As Byte)
            SetOctet(3, value)
        End Set
    End Property

End Class
