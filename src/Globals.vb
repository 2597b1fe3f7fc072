' Holds the definitions shared across the program: size limits and byte offsets of a
' button-and-macro protocol record, colour helpers, small address and parameter classes, device
' enums, and text helpers for byte vectors and port names. Everything sits in one Module, so its
' constants, fields and functions can be used project-wide without qualification, and its nested
' types act like namespace-level types. The central piece is DeviceProperties. Setting its Type
' runs ApplyType, which fills in the name, family, button count and port counts, builds a
' DeviceGUI of positioned DeviceButtonGUI objects, sizes it with AutoDimensions and rebuilds the
' logical-to-visual index table. GetTypeByDeviceFactorySettings turns a motherboard byte and a
' type byte into a DeviceTypes member that can be passed to that Type property. Module-level
' fields such as lastCommunicateMetod, portGroups and the LED colours are mutable shared state.
Imports System.IO.Ports
Imports System.Xml.Serialization
Imports System.ComponentModel
Imports System.Net

''' <summary>
''' A Module cannot be instantiated and its members are implicitly Shared, so every field declared
''' here is a single process-wide value seen by all callers.
''' </summary>
Public Module Globals


#Region " Constants "


    ''' <summary>
    ''' The MAX_* limits match field sizes in the protocol layout below.
    ''' </summary>
    Public Const MAX_BUTTON_COUNT As Integer = 48

    ''' <summary>
    ''' Matches the header description field, which starts at offset 8 and ends just before the
    ''' macros count at offset 40 (40 - 8 = 32 bytes).
    ''' </summary>
    Public Const MAX_BUTTON_NAME_LENGTH As Integer = 32

    ''' <summary>
    ''' Matches the gap between PROTOCOL_INDEX_COMMAND_DESCRIPTION (57) and
    ''' PROTOCOL_INDEX_COMMAND_DELAY (82), so changing it moves every later command offset.
    ''' </summary>
    Public Const MAX_COMMAND_DESCRIPTION_LENGTH As Integer = 25

    Public Const MAX_MACROS_IN_BUTTON As Integer = 4

    Public Const MAX_COMMANDS_IN_MACRO As Integer = 15

    ''' <summary>
    ''' The size of the command byte area: with PROTOCOL_INDEX_COMMAND_BYTES at 87, that area runs
    ''' from byte 87 through byte 410.
    ''' </summary>
    Public Const MAX_COMMAND_LENGTH As Integer = 324


    Public Const MAX_RESPONSE_LENGTH As Integer = 30

    ''' <summary>
    ''' Module-wide record of a CommunicationMethods value; until something assigns it, it holds the
    ''' enum's zero member, No_Communication.
    ''' </summary>
    Public lastCommunicateMetod As CommunicationMethods

#Region " Protocol "

    ''' <summary>
    ''' Equals PROTOCOL_INDEX_HEADER_BUTTON_MODE, so the first header field starts exactly at this
    ''' offset.
    ''' </summary>
    Private Const PROTOCOL_INDEX_HEADER_OFFSET As Integer = 7
    ''' <summary>
    ''' Evaluates to 40 + 15 = 55. VB constants may refer to constants declared further down, so the
    ''' forward reference to the macros-count offset resolves at compile time.
    ''' </summary>
    Private Const PROTOCOL_INDEX_BODY_OFFSET As Integer = PROTOCOL_INDEX_HEADER_BUTTON_MACROS_COUNT + 15


    ''' <summary>
    ''' Header layout: mode at byte 7, the 32-byte description at 8 to 39, macros count at 40, then
    ''' the special fields at 41 and 42.
    ''' </summary>
    Public Const PROTOCOL_INDEX_HEADER_BUTTON_MODE As Integer = 7
    Public Const PROTOCOL_INDEX_HEADER_BUTTON_DESCRIPTION As Integer = 8
    Public Const PROTOCOL_INDEX_HEADER_BUTTON_MACROS_COUNT As Integer = 40

    ''' <summary>
    ''' The inactivity threshold and the digital event both map to byte 41, so a record carries only
    ''' one of the two values in that byte.
    ''' </summary>
    Public Const PROTOCOL_INDEX_HEADER_SPECIAL_INACTIVITY_THRESHOLD As Integer = 41
    Public Const PROTOCOL_INDEX_HEADER_SPECIAL_DIGITAL_EVENT As Integer = 41
    Public Const PROTOCOL_INDEX_HEADER_SPECIAL_DIGITAL_TIMEOUT As Integer = 42

    ''' <summary>
    ''' The command section is a chain of offsets starting at the body offset: macro index 55,
    ''' command index 56, description 57, delay 82, port 84, length 85, bytes 87.
    ''' </summary>
    Public Const PROTOCOL_INDEX_MACRO_INDEX As Integer = PROTOCOL_INDEX_BODY_OFFSET
    Public Const PROTOCOL_INDEX_COMMAND_INDEX As Integer = PROTOCOL_INDEX_MACRO_INDEX + 1
    Public Const PROTOCOL_INDEX_COMMAND_DESCRIPTION As Integer = PROTOCOL_INDEX_COMMAND_INDEX + 1
    ''' <summary>
    ''' The delay takes two bytes (82 and 83), which is why the port offset adds 2.
    ''' </summary>
    Public Const PROTOCOL_INDEX_COMMAND_DELAY As Integer = PROTOCOL_INDEX_COMMAND_DESCRIPTION + MAX_COMMAND_DESCRIPTION_LENGTH
    Public Const PROTOCOL_INDEX_COMMAND_PORT As Integer = PROTOCOL_INDEX_COMMAND_DELAY + 2
    ''' <summary>
    ''' The length field takes two bytes (85 and 86), so the command bytes begin at 87.
    ''' </summary>
    Public Const PROTOCOL_INDEX_COMMAND_LENGTH As Integer = PROTOCOL_INDEX_COMMAND_PORT + 1
    Public Const PROTOCOL_INDEX_COMMAND_BYTES As Integer = PROTOCOL_INDEX_COMMAND_LENGTH + 2

    ''' <summary>
    ''' Everything after this offset shifts if the command byte area changes size.
    ''' </summary>
    Public Const PROTOCOL_INDEX_COMMAND_LEDS_ENABLE As Integer = PROTOCOL_INDEX_COMMAND_BYTES + MAX_COMMAND_LENGTH
    ''' <summary>
    ''' With LEDS_ENABLE at 87 + 324 = 411, the enable field spans four bytes (411 to 414) and the
    ''' set field starts at 415.
    ''' </summary>
    Public Const PROTOCOL_INDEX_COMMAND_LEDS_SET As Integer = PROTOCOL_INDEX_COMMAND_LEDS_ENABLE + 4


    ''' <summary>
    ''' The trailing single-byte fields follow the four-byte LED set field: response length 419,
    ''' response delay 420, branch case 421 and branch action 422.
    ''' </summary>
    Public Const PROTOCOL_INDEX_COMMAND_RESPONSE_LENGTH As Integer = PROTOCOL_INDEX_COMMAND_LEDS_SET + 4
    Public Const PROTOCOL_INDEX_COMMAND_RESPONSE_DELAY As Integer = PROTOCOL_INDEX_COMMAND_RESPONSE_LENGTH + 1
    Public Const PROTOCOL_INDEX_COMMAND_BRANCH_CASE As Integer = PROTOCOL_INDEX_COMMAND_RESPONSE_DELAY + 1
    Public Const PROTOCOL_INDEX_COMMAND_BRANCH_ACTION As Integer = PROTOCOL_INDEX_COMMAND_BRANCH_CASE + 1


#End Region


    Public Const UDP_DEFAULT_PORT As Integer = 50000

    ''' <summary>
    ''' 64 to 67 are the values of Ports.IR_1 through Ports.IR_4 (&amp;H40 to &amp;H43).
    ''' </summary>
    Public Const PORT_IR_FIRST As Integer = 64
    Public Const PORT_IR_LAST As Integer = 67
    ''' <summary>
    ''' 255 lies outside every group in the Ports enum, whose highest member is &amp;H55.
    ''' </summary>
    Public Const PORT_UNDEFINED As Integer = 255

    Public Const UDP_TIMEOUT_THRESHOLD As Integer = 5000 '[ms]


    ''' <summary>
    ''' These are Public fields rather than constants, because a Color structure cannot be Const;
    ''' any code can therefore reassign them for the whole program.
    ''' </summary>
    Public COLOR_LED_STATE_ON As Color = Color.FromArgb(255, 255, 64)
    Public COLOR_LED_STATE_OFF As Color = Color.FromArgb(64, 64, 64)
    ''' <summary>
    ''' Has the same ARGB value as COLOR_LED_STATE_DISABLED, so the two states cannot be told apart
    ''' by comparing colours.
    ''' </summary>
    Public COLOR_LED_STATE_DONT_CHANGE As Color = Color.FromArgb(&HA0, &HA0, &HA0)
    Public COLOR_LED_STATE_DISABLED As Color = Color.FromArgb(&HA0, &HA0, &HA0)

    ''' <summary>
    ''' Seventeen labels, in the same order as the descriptions given to logical buttons 9 to 25 in
    ''' the RC84 and RC84E layouts built by ApplyType.
    ''' </summary>
    Public TransportControlLabels() As String = {"Source 1", "Source 2", "Source 3", "Source 4", "Power", "Enter", "Title", "Menu", "Rew", "Play", "Stop", "Pause", "Fwd", "UP", "LEFT", "RIGHT", "DOWN"}

#End Region

#Region " Colors "

    ''' <summary>
    ''' Scales each channel by pct and clamps the result to 0-255; alpha is dropped and the result
    ''' is opaque. Example: (200,100,50) at 1.5 gives (300→255,150,75); a negative pct clamps every
    ''' channel to 0.
    ''' </summary>
    Public Function GetColorRelativePCT(ByVal c As Color, ByVal pct As Single) As Color
        Dim b, g As Integer
        ' CInt rounds half to even, so 0.5-step products such as 101 * 0.5 = 50.5 round to 50.
        Dim r As Integer = CInt(c.R * pct)
        g = CInt(c.G * pct)
        b = CInt(c.B * pct)

        ' The clamps are needed because Color.FromArgb throws ArgumentException for any component
        ' outside 0-255.
        If (r < 0) Then r = 0
        If (r > 255) Then r = 255
        If (g < 0) Then g = 0
        If (g > 255) Then g = 255
        If (b < 0) Then b = 0
        If (b > 255) Then b = 255

        Return Color.FromArgb(r, g, b)
    End Function

    ''' <summary>
    ''' Adds the same offset to each channel and clamps the result. Example: (250,10,0) with abs 20
    ''' gives (255,30,20); with abs -20 it gives (230,0,0).
    ''' </summary>
    Public Function GetColorRelativeABS(ByVal c As Color, ByVal abs As Integer) As Color
        Dim b, g As Integer
        Dim r As Integer = c.R + abs
        g = c.G + abs
        b = c.B + abs

        If (r < 0) Then r = 0
        If (r > 255) Then r = 255
        If (g < 0) Then g = 0
        If (g > 255) Then g = 255
        If (b < 0) Then b = 0
        If (b > 255) Then b = 255

        Return Color.FromArgb(r, g, b)
    End Function

    ''' <summary>
    ''' Moves each channel toward the grey average: pct 1 keeps the colour, 0 gives pure grey, and
    ''' values above 1 push it further from grey, clamped. Example: (200,100,0) has average 100; at
    ''' 0.5 it becomes (150,100,50).
    ''' </summary>
    Public Function GetColorRelativeSaturation(ByVal c As Color, ByVal pct As Single) As Color
        Dim b, g, r As Integer
        ' The channels are widened to Integer before adding, so the sum cannot overflow Byte; "/"
        ' produces a Double, which CInt then rounds.
        Dim avg As Integer = CInt((CInt(c.R) + CInt(c.G) + CInt(c.B)) / 3)
        r = CInt(c.R + (avg - c.R) * (1 - pct))
        g = CInt(c.G + (avg - c.G) * (1 - pct))
        b = CInt(c.B + (avg - c.B) * (1 - pct))

        If (r < 0) Then r = 0
        If (r > 255) Then r = 255
        If (g < 0) Then g = 0
        If (g > 255) Then g = 255
        If (b < 0) Then b = 0
        If (b > 255) Then b = 255

        Return Color.FromArgb(r, g, b)
    End Function

    ''' <summary>
    ''' Same desaturation as GetColorRelativeSaturation, then scaled so the brightest channel
    ''' regains its original level. Example: (200,100,0) at 0.5 gives (150,100,50), factor 200/150,
    ''' final (200,133,67).
    ''' </summary>
    Public Function GetColorRelativeSaturationMax(ByVal c As Color, ByVal pct As Single) As Color
        Dim b, g As Integer
        Dim maxNew As Integer = 0
        Dim maxOrig As Integer = 0
        Dim r As Integer
        Dim factor As Single
        Dim avg As Integer = CInt((CInt(c.R) + CInt(c.G) + CInt(c.B)) / 3)
        r = CInt(c.R + (avg - c.R) * (1 - pct))
        g = CInt(c.G + (avg - c.G) * (1 - pct))
        b = CInt(c.B + (avg - c.B) * (1 - pct))

        ' When channels tie, several conditions are true, but they all assign the same maximum, so
        ' order does not matter.
        If (c.R >= c.G And c.R >= c.B) Then maxOrig = c.R
        If (c.G >= c.R And c.G >= c.B) Then maxOrig = c.G
        If (c.B >= c.R And c.B >= c.G) Then maxOrig = c.B

        If (r >= g And r >= b) Then maxNew = r
        If (g >= r And g >= b) Then maxNew = g
        If (b >= r And b >= g) Then maxNew = b

        ' IIf evaluates both branches, but "/" on Integers yields a Double, so a zero maxNew gives
        ' Infinity or NaN rather than an exception; that value is discarded and factor becomes 0.
        factor = CSng(IIf(maxNew = 0, 0, maxOrig / maxNew))
        r = CInt(r * factor)
        g = CInt(g * factor)
        b = CInt(b * factor)

        If (r < 0) Then r = 0
        If (r > 255) Then r = 255
        If (g < 0) Then g = 0
        If (g > 255) Then g = 255
        If (b < 0) Then b = 0
        If (b > 255) Then b = 255

        Return Color.FromArgb(r, g, b)
    End Function

#End Region

#Region " Button Mode "

    ''' <summary>
    ''' Numeric values are fixed explicitly, so they can be stored as the single mode byte at
    ''' PROTOCOL_INDEX_HEADER_BUTTON_MODE.
    ''' </summary>
    Public Enum ButtonModes
        UNDEFINED = 0
        MACRO_ON_RELEASE = 1
        MACRO_ON_HOLD = 2
        MACRO_TOGGLE_STATES = 3
        MACRO_TOGGLE_PRESS_RELEASE = 4
        DISABLED = 5
    End Enum

    ''' <summary>
    ''' Wraps a ButtonModes value for list-style display: ToString supplies the caption and Value
    ''' exposes the numeric code.
    ''' </summary>
    Public Class ButtonModeOption
        Public Property Mode As ButtonModes

        ''' <summary>
        ''' Converts the enum to its underlying Integer, for example MACRO_TOGGLE_STATES to 3.
        ''' </summary>
        Public ReadOnly Property Value As Integer
            Get
                Return Mode
            End Get
        End Property

        Public Sub New(ByVal mode As ButtonModes)
            Me.Mode = mode
        End Sub

        ''' <summary>
        ''' UNDEFINED, and any value outside the enum, fall through every If and yield an empty
        ''' caption.
        ''' </summary>
        Public Overrides Function ToString() As String
            Dim s As String = String.Empty

            If (Mode = ButtonModes.MACRO_ON_RELEASE) Then
                s = "Activate on Release (default)"
            End If
            If (Mode = ButtonModes.MACRO_ON_HOLD) Then
                s = "Activate while Pressed"
            End If
            If (Mode = ButtonModes.MACRO_TOGGLE_STATES) Then
                s = "Toggle 1-2-3-4"
            End If
            If (Mode = ButtonModes.MACRO_TOGGLE_PRESS_RELEASE) Then
                s = "Toggle Press-Release"
            End If
            If (Mode = ButtonModes.DISABLED) Then
                s = "Disabled"
            End If

            Return s
        End Function
    End Class

#End Region

#Region " MAC / IP Address "

    ''' <summary>
    ''' Holds six bytes behind the Address1 to Address6 properties; the array is created in the
    ''' parameterless constructor, which every other constructor chains to.
    ''' </summary>
    Public Class MACAddress

        Private _address() As Byte

        Public Property Address1 As Byte
            Get
                Return _address(0)
            End Get
            Set(ByVal value As Byte)
                _address(0) = value
            End Set
        End Property

        Public Property Address2 As Byte
            Get
                Return _address(1)
            End Get
            Set(ByVal value As Byte)
                _address(1) = value
            End Set
        End Property

        Public Property Address3 As Byte
            Get
                Return _address(2)
            End Get
            Set(ByVal value As Byte)
                _address(2) = value
            End Set
        End Property

        Public Property Address4 As Byte
            Get
                Return _address(3)
            End Get
            Set(ByVal value As Byte)
                _address(3) = value
            End Set
        End Property

        Public Property Address5 As Byte
            Get
                Return _address(4)
            End Get
            Set(ByVal value As Byte)
                _address(4) = value
            End Set
        End Property

        Public Property Address6 As Byte
            Get
                Return _address(5)
            End Get
            Set(ByVal value As Byte)
                _address(5) = value
            End Set
        End Property

        ''' <summary>
        ''' ReDim with upper bound 5 creates six slots, and the explicit zeroing gives a default of
        ''' 00.00.00.00.00.00.
        ''' </summary>
        Public Sub New()
            ReDim _address(5)
            Me.Address1 = 0
            Me.Address2 = 0
            Me.Address3 = 0
            Me.Address4 = 0
            Me.Address5 = 0
            Me.Address6 = 0
        End Sub

        ''' <summary>
        ''' Parses dot-separated hexadecimal parts; a null or empty string leaves the all-zero
        ''' address.
        ''' </summary>
        Public Sub New(ByVal address As String)
            Me.New()

            If (String.IsNullOrEmpty(address)) Then Return

            ' Only "." is treated as a separator. Each part goes through Convert.ToByte with base
            ' 16, which throws FormatException on a non-hex part and OverflowException above FF.
            Dim parts As String() = address.Split(".")
            For i As Integer = 0 To parts.Length - 1
                ' Parts beyond the sixth are dropped by SetAddress's range check, and missing
                ' parts stay 0, so "1A.2B" gives 1A.2B.00.00.00.00.
                Me.SetAddress(i + 1, Convert.ToByte(parts(i), 16))
            Next
        End Sub

        ''' <summary>
        ''' Takes a 1-based index; values outside 1-6 are ignored silently rather than raising an
        ''' error.
        ''' </summary>
        Public Sub SetAddress(ByVal index As Integer, ByVal value As Byte)
            If ((index < 1) Or (index > 6)) Then Return
            _address(index - 1) = value
        End Sub

        ''' <summary>
        ''' Writes uppercase hex padded to two digits and joined with dots, for example
        ''' "00.1A.2B.03.04.FF". This is the same form the string constructor parses, so the text
        ''' round-trips.
        ''' </summary>
        Public Overrides Function ToString() As String
            Dim s As String = String.Empty
            For i As Integer = 0 To 5
                s &= Hex(_address(i)).PadLeft(2, "0")
                If (i < 5) Then s &= "."
            Next
            Return s
        End Function

    End Class

    ''' <summary>
    ''' Shares its name with System.Net.IPAddress, which is imported at the top; the module's own
    ''' type is declared closer, so unqualified uses inside the module bind to this class. It stores
    ''' four bytes in the same way as MACAddress.
    ''' </summary>
    Public Class IPAddress

        Private _address() As Byte

        Public Property Address1 As Byte
            Get
                Return _address(0)
            End Get
            Set(ByVal value As Byte)
                _address(0) = value
            End Set
        End Property

        Public Property Address2 As Byte
            Get
                Return _address(1)
            End Get
            Set(ByVal value As Byte)
                _address(1) = value
            End Set
        End Property

        Public Property Address3 As Byte
            Get
                Return _address(2)
            End Get
            Set(ByVal value As Byte)
                _address(2) = value
            End Set
        End Property

        Public Property Address4 As Byte
            Get
                Return _address(3)
            End Get
            Set(ByVal value As Byte)
                _address(3) = value
            End Set
        End Property

        Public Sub New()
            ReDim _address(3)
            Me.Address1 = 0
            Me.Address2 = 0
            Me.Address3 = 0
            Me.Address4 = 0
        End Sub

        Public Sub New(ByVal address As String)
            Me.New()

            If (String.IsNullOrEmpty(address)) Then Return

            Dim parts As String() = address.Split(".")
            For i As Integer = 0 To parts.Length - 1
                ' Convert.ToByte without a base reads decimal text, so "300" raises
                ' OverflowException and "a" raises FormatException.
                Me.SetAddress(i + 1, Convert.ToByte(parts(i)))
            Next
        End Sub

        Public Sub SetAddress(ByVal index As Integer, ByVal value As Byte)
            If ((index < 1) Or (index > 4)) Then Return
            _address(index - 1) = value
        End Sub

        Public Overrides Function ToString() As String
            Dim s As String = String.Empty
            For i As Integer = 0 To 3
                s &= _address(i).ToString()
                If (i < 3) Then s &= "."
            Next
            Return s
        End Function

    End Class

#End Region

#Region " GUI Buttons "

    ''' <summary>
    ''' A Label that draws its own centred text, cut to at most MaxLines lines (3 by default), with
    ''' no wrapping.
    ''' </summary>
    Public Class LabelForButton : Inherits Label

        Private _maxLines As Byte

        ''' <summary>
        ''' Declared without a type, so it is an Object property; assigned values are converted to
        ''' Byte, so a value above 255 throws OverflowException.
        ''' </summary>
        Public Property MaxLines
            Get
                Return _maxLines
            End Get
            Set(value)
                _maxLines = value
            End Set
        End Property

        Public Sub New()
            MyBase.New()
            _maxLines = 3
            ' The label starts out disabled. Because OnPaint below never calls the base painter,
            ' the text is still drawn in ForeColor rather than in the greyed disabled style.
            MyBase.Enabled = False
        End Sub

        ''' <summary>
        ''' Replaces the base text rendering completely. Since MyBase.OnPaint is not called,
        ''' handlers attached to this label's Paint event are not raised; the background is still
        ''' painted by OnPaintBackground.
        ''' </summary>
        Protected Overrides Sub OnPaint(ByVal e As System.Windows.Forms.PaintEventArgs)
            Dim s As String = String.Empty
            ' Splits only on CR+LF and drops empty lines. Example: "CV" & vbCrLf & vbCrLf &
            ' "Audio" yields two lines, and with MaxLines 1 only "CV" is drawn.
            Dim lines() As String = Me.Text.Split(New String() {vbCrLf}, StringSplitOptions.RemoveEmptyEntries)
            If (lines IsNot Nothing) Then
                ' Takes the smaller of the line count and _maxLines. IIf returns Object, which is
                ' converted back to Integer here.
                Dim n As Integer = IIf(lines.Length > _maxLines, _maxLines, lines.Length)
                For i As Integer = 0 To (n - 1)
                    If (i > 0) Then s &= vbCrLf
                    s &= lines(i)
                Next
            End If

            ' The brush and the StringFormat are created on each paint and disposed at the end, so
            ' no GDI objects are held between paints.
            Dim b As New SolidBrush(ForeColor)

            Dim sf As StringFormat
            sf = New StringFormat
            sf.Alignment = StringAlignment.Center
            sf.LineAlignment = StringAlignment.Center
            sf.Trimming = StringTrimming.None
            ' NoWrap keeps each line from breaking at the control width, and LineLimit suppresses
            ' a partially visible last line when the height is too small.
            sf.FormatFlags = (StringFormatFlags.NoWrap Or StringFormatFlags.LineLimit)

            Dim r As New RectangleF
            r.Location = New PointF(0, 0)
            r.Size = New SizeF(Me.Width, Me.Height)

            ' Draws into the full client rectangle, so Center alignment places the text block in
            ' the middle both horizontally and vertically.
            e.Graphics.DrawString(s, Me.Font, b, r, sf)
            b.Dispose()
            sf.Dispose()
        End Sub

    End Class

#End Region

#Region " Data Tree "

    ''' <summary>
    ''' A generic tree node: the payload is an untyped Object, and the children are in a list
    ''' created by the constructor that cannot be replaced afterwards.
    ''' </summary>
    Public Class DataTreeNode

        Public Property Parent As DataTreeNode
        Public ReadOnly Property Nodes As List(Of DataTreeNode)
        Public Property Data As Object
        ''' <summary>
        ''' A node counts as the root only because its Parent is Nothing, so a detached node made
        ''' with New() also reports True.
        ''' </summary>
        Public ReadOnly Property IsRoot As Boolean
            Get
                Return (Parent Is Nothing)
            End Get
        End Property

        Public Sub New()
            Me.Parent = Nothing
            Me.Nodes = New List(Of DataTreeNode)
            Me.Data = Nothing
        End Sub

        ''' <summary>
        ''' Sets Parent but does not add the node to parent.Nodes; the caller has to add it there
        ''' too, or the parent will not list it.
        ''' </summary>
        Public Sub New(ByVal parent As DataTreeNode, ByVal data As Object)
            Me.New()
            Me.Parent = parent
            Me.Data = data
        End Sub

    End Class

    ''' <summary>
    ''' Root is assigned once in the constructor and cannot be replaced afterwards, so all content
    ''' hangs beneath that single node.
    ''' </summary>
    Public Class DataTree

        Public ReadOnly Property Root As DataTreeNode

        Public Sub New()
            Me.Root = New DataTreeNode
        End Sub

    End Class

#End Region

#Region " Place Item "

    ''' <summary>
    ''' A flat record for one item in a place. The constructor puts every field into a defined empty
    ''' state instead of relying on defaults.
    ''' </summary>
    Public Class PlaceItem

        Public Enum ItemTypes
            UNDEFINED = 0
            CONTROLLER = 1
        End Enum

        Public Property Type As ItemTypes
        Public Property Name As String
        Public Property Item As Object
        Public Property MACAddress As MACAddress
        Public Property IPAddress As IPAddress
        Public Property EthPort As Integer
        Public Property Version As Version
        Public Property ControllerType As DeviceTypes
        Sub New()

            Type = ItemTypes.UNDEFINED
            Name = String.Empty
            Item = Nothing
            MACAddress = Nothing
            IPAddress = Nothing
            ' Assigning Nothing to an Integer stores 0.
            EthPort = Nothing
            Version = Nothing
            ControllerType = DeviceTypes.UNKNOWN
        End Sub

    End Class

    ''' <summary>
    ''' A named container whose Items list is created once in the constructor and cannot be replaced
    ''' afterwards.
    ''' </summary>
    Public Class Place

        Public Property Name As String
        Public ReadOnly Property Items As List(Of PlaceItem)

        Public Sub New()
            Me.Name = ""
            Me.Items = New List(Of PlaceItem)
        End Sub

        Public Sub New(ByVal name As String)
            Me.New()
            Me.Name = name
        End Sub

    End Class

    ''' <summary>
    ''' Holds a DataTree. Because DataTreeNode.Data is untyped, anything can be stored at its nodes.
    ''' </summary>
    Public Class SiteOverview

        Public Property Places As DataTree

        Public Sub New()
            Places = New DataTree
        End Sub

    End Class

#End Region

#Region " Connections "

    ''' <summary>
    ''' The first member, No_Communication, has value 0 and is therefore the default of any
    ''' unassigned variable of this type.
    ''' </summary>
    Public Enum CommunicationMethods
        No_Communication
        Ethernet_UDP
        Serial_COM
    End Enum

#End Region

#Region " Device GUI (old) "

    ''' <summary>
    ''' Describes a block of Ports values: baseValue is the first code of the group, and it equals
    ''' the PortTypes value times 16.
    ''' </summary>
    Public Structure PortGroup
        Public type As PortTypes
        Public baseValue As Integer
        Public portCount As Integer

        Public Sub New(ByVal pType As PortTypes, ByVal pBaseValue As Integer, ByVal pPortCount As Integer)
            type = pType
            baseValue = pBaseValue
            portCount = pPortCount
        End Sub
    End Structure

    ''' <summary>
    ''' A mutable module array. The bases 16, 32, 48 and 64 are &amp;H10, &amp;H20, &amp;H30 and
    ''' &amp;H40, the first members of the serial, relay, Ethernet and IR blocks in the Ports enum.
    ''' </summary>
    Public portGroups() As PortGroup = {New PortGroup(PortTypes.SERIAL, 16, 3), New PortGroup(PortTypes.RELAY, 32, 4), New PortGroup(PortTypes.ETH, 48, 5), New PortGroup(PortTypes.IR, 64, 3)}

    ''' <summary>
    ''' Linear search by type that returns the first matching group. Example: RELAY returns base 32
    ''' with a count of 4.
    ''' </summary>
    Public Function GetPortGroup(ByVal type As PortTypes) As PortGroup
        Dim notFound As PortGroup
        For i As Integer = 0 To portGroups.Length - 1
            If (portGroups(i).type = type) Then Return portGroups(i)
        Next
        ' notFound is never assigned, so an unlisted type such as GENERIC gets a zeroed structure:
        ' type GENERIC, base 0, count 0.
        Return notFound
    End Function

#End Region

#Region " Device GUI "

    ''' <summary>
    ''' Describes one drawable button: Index is the button number it represents, Position and
    ''' Dimensions place it inside the device drawing, and GroupID lets buttons be grouped (0 by
    ''' default).
    ''' </summary>
    Public Class DeviceButtonGUI

        Private _index As Integer
        Private _color As Color = Color.FromArgb(128, 128, 128)
        Private _position As Point
        Private _dimensions As Size
        Private _caption As String
        Private _description As String
        Private _font As Font
        Private _groupID As Integer = 0

        Public Property Index As Integer
            Get
                Return _index
            End Get
            Set(ByVal value As Integer)
                _index = value
            End Set
        End Property

        Public Property Color As Color
            Get
                Return _color
            End Get
            Set(ByVal value As Color)
                _color = value
            End Set
        End Property

        Public Property Position As Point
            Get
                Return _position
            End Get
            Set(ByVal value As Point)
                _position = value
            End Set
        End Property

        Public Property Dimensions As Size
            Get
                Return _dimensions
            End Get
            Set(ByVal value As Size)
                _dimensions = value
            End Set
        End Property

        Public Property Caption As String
            Get
                Return _caption
            End Get
            Set(ByVal value As String)
                _caption = value
            End Set
        End Property

        Public Property Description As String
            Get
                Return _description
            End Get
            Set(ByVal value As String)
                _description = value
            End Set
        End Property

        Public Property Font As Font
            Get
                Return _font
            End Get
            Set(ByVal value As Font)
                _font = value
            End Set
        End Property

        Public Property GroupID As Integer
            Get
                Return _groupID
            End Get
            Set(ByVal value As Integer)
                _groupID = value
            End Set
        End Property

        ''' <summary>
        ''' The base overload copies the caption into Description, so Description is never left
        ''' unset by these constructors.
        ''' </summary>
        Public Sub New(ByVal index As Integer, ByVal position As Point, ByVal dimensions As Size, ByVal caption As String, ByVal font As Font)
            Me.Index = index
            Me.Position = position
            Me.Dimensions = dimensions
            Me.Caption = caption
            Me.Description = caption
            Me.Font = font
        End Sub

        Public Sub New(ByVal index As Integer, ByVal position As Point, ByVal dimensions As Size, ByVal caption As String, ByVal font As Font, ByVal groupID As Integer)
            Me.New(index, position, dimensions, caption, font)
            Me.GroupID = groupID
        End Sub

        ''' <summary>
        ''' Chains through the other overloads and then overwrites the caption-based Description
        ''' with the explicit text.
        ''' </summary>
        Public Sub New(ByVal index As Integer, ByVal position As Point, ByVal dimensions As Size, ByVal caption As String, ByVal description As String, ByVal font As Font, ByVal groupID As Integer)
            Me.New(index, position, dimensions, caption, font, groupID)
            Me.Description = description
        End Sub

    End Class

    ''' <summary>
    ''' A plain holder of a position, a size and a colour, all stored in private fields.
    ''' </summary>
    Public Class GUIVisualObject

        Private _position As Point
        Private _dimensions As Size
        Private _color As Color

        Public Property Position As Point
            Get
                Return _position
            End Get
            Set(ByVal value As Point)
                _position = value
            End Set
        End Property

        Public Property Dimensions As Size
            Get
                Return _dimensions
            End Get
            Set(ByVal value As Size)
                _dimensions = value
            End Set
        End Property

        Public Property Color As Color
            Get
                Return _color
            End Get
            Set(ByVal value As Color)
                _color = value
            End Set
        End Property

    End Class

    ''' <summary>
    ''' Collects a device's buttons and works out the drawing size from them through AutoDimensions.
    ''' </summary>
    Public Class DeviceGUI

        Private _dimensions As Size
        Private _controlsArea As Rectangle
        Private _margin As Padding
        Private _buttons As New List(Of DeviceButtonGUI)
        ''' <summary>
        ''' Unlike _buttons, this list is not created here, so VisualObjects stays Nothing until a
        ''' caller assigns a list.
        ''' </summary>
        Private _visualObjects As List(Of GUIVisualObject)

        Public Property Dimensions As Size
            Get
                Return _dimensions
            End Get
            Set(ByVal value As Size)
                _dimensions = value
            End Set
        End Property

        Public Property ControlsArea As Rectangle
            Get
                Return _controlsArea
            End Get
            Set(ByVal value As Rectangle)
                _controlsArea = value
            End Set
        End Property

        Public Property Margin As Padding
            Get
                Return _margin
            End Get
            Set(ByVal value As Padding)
                _margin = value
            End Set
        End Property

        Public Property Buttons As List(Of DeviceButtonGUI)
            Get
                Return _buttons
            End Get
            Set(ByVal value As List(Of DeviceButtonGUI))
                _buttons = value
            End Set
        End Property

        Public Property VisualObjects As List(Of GUIVisualObject)
            Get
                Return _visualObjects
            End Get
            Set(ByVal value As List(Of GUIVisualObject))
                _visualObjects = value
            End Set
        End Property

        ''' <summary>
        ''' Computes the bounding box of all buttons into ControlsArea, then adds the margins to
        ''' give Dimensions. Example (RC8IR): buttons span x 0-125 and y 0-195, and margins
        ''' 50/70/50/70 give 225 x 335.
        ''' </summary>
        Public Sub AutoDimensions()
            Dim maxX, maxY As Integer
            Dim minX As Integer = -1
            Dim minY As Integer = -1
            maxX = -1
            maxY = -1

            For Each btn As DeviceButtonGUI In _buttons
                Dim x1, x2, y1, y2 As Integer
                x1 = btn.Position.X
                y1 = btn.Position.Y
                x2 = btn.Position.X + btn.Dimensions.Width
                y2 = btn.Position.Y + btn.Dimensions.Height

                ' -1 marks "not set yet", so the first button always initialises all four bounds,
                ' and negative positions such as RC6x's y = -22 still win the minimum test.
                If ((minX = -1) OrElse (x1 < minX)) Then minX = x1
                If ((minY = -1) OrElse (y1 < minY)) Then minY = y1
                If ((maxX = -1) OrElse (x2 > maxX)) Then maxX = x2
                If ((maxY = -1) OrElse (y2 > maxY)) Then maxY = y2
            Next

            ' With no buttons every bound stays -1, so ControlsArea becomes (-1,-1,0,0) and
            ' Dimensions equals the margins alone.
            _controlsArea.X = minX
            _controlsArea.Y = minY
            _controlsArea.Width = maxX - minX
            _controlsArea.Height = maxY - minY
            _dimensions.Width = maxX - minX + _margin.Left + _margin.Right
            _dimensions.Height = maxY - minY + _margin.Top + _margin.Bottom
        End Sub

    End Class

    ''' <summary>
    ''' Describes one device model. Assigning Type, which both constructors do, runs ApplyType,
    ''' which replaces every other field, so the read-only properties always reflect the most recent
    ''' Type.
    ''' </summary>
    Public Class DeviceProperties

        Private _type As DeviceTypes
        Private _family As DeviceFamilies
        Private _name As String
        Private _buttonsCount As Integer
        Private _layout As DeviceLayouts
        Private _gui As DeviceGUI
        ''' <summary>
        ''' Maps a 1-based logical button number to a visual number; slot 0 is unused. ApplyLayout
        ''' fills it as an identity table.
        ''' </summary>
        Private _visualByLogical() As Integer
        Private _portsCountIR As Integer
        Private _portsCountRS232 As Integer
        Private _portsCountRS485 As Integer
        Private _portsCountEthernet As Integer
        Private _portsCountRelay As Integer

        ''' <summary>
        ''' Every assignment rebuilds the properties from scratch, including a new DeviceGUI, so
        ''' references to the old GUI object stop reflecting the current type.
        ''' </summary>
        Public Property Type As DeviceTypes
            Get
                Return _type
            End Get
            Set(ByVal value As DeviceTypes)
                _type = value
                ApplyType()
            End Set
        End Property

        Public ReadOnly Property Family As DeviceFamilies
            Get
                Return _family
            End Get
        End Property

        Public ReadOnly Property Name As String
            Get
                Return _name
            End Get
        End Property

        Public ReadOnly Property ButtonsCount As Integer
            Get
                Return _buttonsCount
            End Get
        End Property

        Public ReadOnly Property Layout As DeviceLayouts
            Get
                Return _layout
            End Get
        End Property

        Public ReadOnly Property GUI As DeviceGUI
            Get
                Return _gui
            End Get
        End Property

        Public ReadOnly Property PortsCountIR As Integer
            Get
                Return _portsCountIR
            End Get
        End Property

        Public ReadOnly Property PortsCountRS232 As Integer
            Get
                Return _portsCountRS232
            End Get
        End Property

        Public ReadOnly Property PortsCountRS485 As Integer
            Get
                Return _portsCountRS485
            End Get
        End Property

        Public ReadOnly Property PortsCountEthernet As Integer
            Get
                Return _portsCountEthernet
            End Get
        End Property

        Public ReadOnly Property PortsCountRelay As Integer
            Get
                Return _portsCountRelay
            End Get
        End Property

        ''' <summary>
        ''' RC6x is the default model used when no type is given.
        ''' </summary>
        Public Sub New()
            Me.Type = DeviceTypes.RC6x
        End Sub

        Public Sub New(ByVal type As DeviceTypes)
            Me.Type = type
        End Sub

        ''' <summary>
        ''' Returns the logical slot whose visual number equals index, scanning from 1. Indices not
        ''' found return themselves when they are 40 or above and 0 otherwise. Example with 8
        ''' buttons: 5 → 5, 12 → 0, 45 → 45.
        ''' </summary>
        Public Function GetIndexLogicalByVisual(ByVal index As Integer) As Object
            For i As Integer = 1 To _visualByLogical.Length - 1
                If (_visualByLogical(i) = index) Then Return i
            Next
            If (index >= 40) Then Return index Else Return 0
        End Function

        ''' <summary>
        ''' The range check keeps slot 0 and anything beyond ButtonsCount from being read; those
        ''' cases return 0. The result is typed Object, so callers receive a boxed Integer.
        ''' </summary>
        Public Function GetIndexVisualByLogical(ByVal index As Integer) As Object
            If ((index > 0) And (index <= ButtonsCount)) Then
                Return _visualByLogical(index)
            Else
                Return 0
            End If
        End Function

        ''' <summary>
        ''' Must run after _buttonsCount is set, because it sizes the table from ButtonsCount; that
        ''' is why ApplyType calls it last.
        ''' </summary>
        Private Sub ApplyLayout()
            ' ReDim with an upper bound of ButtonsCount gives ButtonsCount + 1 slots, so the table
            ' can be indexed directly from 1 to ButtonsCount.
            ReDim _visualByLogical(ButtonsCount)
            For i As Integer = 1 To _visualByLogical.Length - 1
                _visualByLogical(i) = i
            Next
        End Sub

        ''' <summary>
        ''' A negative argument leaves that count unchanged, so a caller can update only some of the
        ''' port counts.
        ''' </summary>
        Private Sub SetPortsCount(ByVal countIR As Integer, ByVal countRS232 As Integer, ByVal countRS485 As Integer, ByVal countEthernet As Integer, ByVal countRelay As Integer)
            If (countIR >= 0) Then _portsCountIR = countIR
            If (countRS232 >= 0) Then _portsCountRS232 = countRS232
            If (countRS485 >= 0) Then _portsCountRS485 = countRS485
            If (countEthernet >= 0) Then _portsCountEthernet = countEthernet
            If (countRelay >= 0) Then _portsCountRelay = countRelay
        End Sub

        ''' <summary>
        ''' Sets name, family, button count, layout and port counts for the current Type, and places
        ''' each button in pixels using the step values below. The unknown branch leaves the GUI
        ''' empty.
        ''' </summary>
        Private Sub ApplyType()
            Dim stepX, stepY, spaceX, spaceY As Integer
            Dim fnt As Font
            Dim gapX, gapY, x0, y0, stepXSmall, stepYSmall As Integer
            ' Large buttons are 45 px squares on a 50 px pitch (45 + 5 spacing); small buttons are
            ' 25 px on a 35 px horizontal and 43 px vertical pitch.
            Dim btnSize As New Size(45, 45)
            Dim btnSizeSmall As New Size(25, 25)
            fnt = New Font(FontFamily.GenericSansSerif, 7, FontStyle.Regular)
            Dim fntSymbols As New Font(New FontFamily("Webdings"), 7, FontStyle.Regular)
            Dim fntArrows As New Font(New FontFamily("Wingdings 3"), 8, FontStyle.Bold)
            x0 = 0
            y0 = 0
            gapX = 0
            gapY = 0
            spaceX = 5
            spaceY = 5
            stepX = btnSize.Width + spaceX
            stepY = btnSize.Height + spaceY
            stepXSmall = btnSizeSmall.Width + 10
            stepYSmall = btnSizeSmall.Height + 18
            ' These defaults (3 IR, 2 RS-232, 1 RS-485, 5 Ethernet, 2 relay) apply to every type
            ' whose branch does not call SetPortsCount again.
            SetPortsCount(3, 2, 1, 5, 2)
            ' A fresh DeviceGUI per call, so buttons from an earlier type never carry over.
            _gui = New DeviceGUI

            ' Two columns, at x 0 and 80 (stepX + gapX), with four rows 50 px apart; odd numbers
            ' are on the left and even numbers on the right.
            If (Type = DeviceTypes.RC8IR) Then
                _name = "RC-8IR"
                _family = DeviceFamilies.RC8
                _buttonsCount = 8
                _layout = DeviceLayouts.DYNAMIC
                gapX = 30
                _gui.Buttons.Add(New DeviceButtonGUI(1, New Point(0, stepY * 0), btnSize, "", fnt))
                _gui.Buttons.Add(New DeviceButtonGUI(3, New Point(0, stepY * 1), btnSize, "", fnt))
                _gui.Buttons.Add(New DeviceButtonGUI(5, New Point(0, stepY * 2), btnSize, "", fnt))
                _gui.Buttons.Add(New DeviceButtonGUI(7, New Point(0, stepY * 3), btnSize, "", fnt))
                _gui.Buttons.Add(New DeviceButtonGUI(2, New Point(stepX + gapX, stepY * 0), btnSize, "", fnt))
                _gui.Buttons.Add(New DeviceButtonGUI(4, New Point(stepX + gapX, stepY * 1), btnSize, "", fnt))
                _gui.Buttons.Add(New DeviceButtonGUI(6, New Point(stepX + gapX, stepY * 2), btnSize, "", fnt))
                _gui.Buttons.Add(New DeviceButtonGUI(8, New Point(stepX + gapX, stepY * 3), btnSize, "", fnt))
                _gui.Margin = New Padding(50, 70, 50, 70)
                _gui.AutoDimensions()
            ElseIf (Type = DeviceTypes.RC8IRE) Then
                _name = "RC-8IRE"
                _family = DeviceFamilies.RC8
                _buttonsCount = 8
                _layout = DeviceLayouts.DYNAMIC
                gapY = 30
                _gui.Buttons.Add(New DeviceButtonGUI(7, New Point(stepX * 0, 0), btnSize, "", fnt))
                _gui.Buttons.Add(New DeviceButtonGUI(5, New Point(stepX * 1, 0), btnSize, "", fnt))
                _gui.Buttons.Add(New DeviceButtonGUI(3, New Point(stepX * 2, 0), btnSize, "", fnt))
                _gui.Buttons.Add(New DeviceButtonGUI(1, New Point(stepX * 3, 0), btnSize, "", fnt))
                _gui.Buttons.Add(New DeviceButtonGUI(8, New Point(stepX * 0, stepY + gapY), btnSize, "", fnt))
                _gui.Buttons.Add(New DeviceButtonGUI(6, New Point(stepX * 1, stepY + gapY), btnSize, "", fnt))
                _gui.Buttons.Add(New DeviceButtonGUI(4, New Point(stepX * 2, stepY + gapY), btnSize, "", fnt))
                _gui.Buttons.Add(New DeviceButtonGUI(2, New Point(stepX * 3, stepY + gapY), btnSize, "", fnt))
                _gui.Margin = New Padding(80, 50, 80, 50)
                _gui.AutoDimensions()
            ElseIf (Type = DeviceTypes.RC8IRP) Then
                _name = "RC-8IRP"
                _family = DeviceFamilies.RC8
                _buttonsCount = 8
                _layout = DeviceLayouts.DYNAMIC
                gapX = 30
                _gui.Buttons.Add(New DeviceButtonGUI(8, New Point(0, stepY * 0), btnSize, "", fnt))
                _gui.Buttons.Add(New DeviceButtonGUI(6, New Point(0, stepY * 1), btnSize, "", fnt))
                _gui.Buttons.Add(New DeviceButtonGUI(4, New Point(0, stepY * 2), btnSize, "", fnt))
                _gui.Buttons.Add(New DeviceButtonGUI(2, New Point(0, stepY * 3), btnSize, "", fnt))
                _gui.Buttons.Add(New DeviceButtonGUI(7, New Point(stepX + gapX, stepY * 0), btnSize, "", fnt))
                _gui.Buttons.Add(New DeviceButtonGUI(5, New Point(stepX + gapX, stepY * 1), btnSize, "", fnt))
                _gui.Buttons.Add(New DeviceButtonGUI(3, New Point(stepX + gapX, stepY * 2), btnSize, "", fnt))
                _gui.Buttons.Add(New DeviceButtonGUI(1, New Point(stepX + gapX, stepY * 3), btnSize, "", fnt))
                _gui.Margin = New Padding(50, 70, 50, 70)
                _gui.AutoDimensions()
            ElseIf (Type = DeviceTypes.RC6IR) Then
                _name = "RC-6IR"
                _family = DeviceFamilies.RC8
                _buttonsCount = 8
                _layout = DeviceLayouts.DYNAMIC
                gapX = 30
                ' The rows sit at y 35, 135 and 185. Row 1 is left empty and logical buttons 3 and
                ' 4 get no button, although ButtonsCount stays 8.
                _gui.Buttons.Add(New DeviceButtonGUI(1, New Point(0, stepY * 0 + 35), btnSize, "", fnt))
                _gui.Buttons.Add(New DeviceButtonGUI(5, New Point(0, stepY * 2 + 35), btnSize, "", fnt))
                _gui.Buttons.Add(New DeviceButtonGUI(7, New Point(0, stepY * 3 + 35), btnSize, "", fnt))
                _gui.Buttons.Add(New DeviceButtonGUI(2, New Point(stepX + gapX, stepY * 0 + 35), btnSize, "", fnt))
                _gui.Buttons.Add(New DeviceButtonGUI(6, New Point(stepX + gapX, stepY * 2 + 35), btnSize, "", fnt))
                _gui.Buttons.Add(New DeviceButtonGUI(8, New Point(stepX + gapX, stepY * 3 + 35), btnSize, "", fnt))
                _gui.Margin = New Padding(50, 70, 50, 70)
                _gui.AutoDimensions()
            ElseIf (Type = DeviceTypes.RC6IRE) Then
                _name = "RC-6IRE"
                _family = DeviceFamilies.RC8
                _buttonsCount = 8
                _layout = DeviceLayouts.DYNAMIC
                gapY = 30
                _gui.Buttons.Add(New DeviceButtonGUI(7, New Point(stepX * 0, 0), btnSize, "", fnt))
                _gui.Buttons.Add(New DeviceButtonGUI(5, New Point(stepX * 1, 0), btnSize, "", fnt))
                _gui.Buttons.Add(New DeviceButtonGUI(1, New Point(stepX * 3, 0), btnSize, "", fnt))
                _gui.Buttons.Add(New DeviceButtonGUI(8, New Point(stepX * 0, stepY + gapY), btnSize, "", fnt))
                _gui.Buttons.Add(New DeviceButtonGUI(6, New Point(stepX * 1, stepY + gapY), btnSize, "", fnt))
                _gui.Buttons.Add(New DeviceButtonGUI(2, New Point(stepX * 3, stepY + gapY), btnSize, "", fnt))
                _gui.Margin = New Padding(80, 50, 80, 50)
                _gui.AutoDimensions()
            ElseIf (Type = DeviceTypes.RC62) Then
                _name = "RC-62"
                _family = DeviceFamilies.RC8
                ' Six buttons placed in rows 0, 2 and 3, the same pattern as RC6IR but without the
                ' 35 px shift.
                _buttonsCount = 6
                _layout = DeviceLayouts.DYNAMIC
                gapX = 30
                _gui.Buttons.Add(New DeviceButtonGUI(1, New Point(0, stepY * 0), btnSize, "", fnt))
                _gui.Buttons.Add(New DeviceButtonGUI(3, New Point(0, stepY * 2), btnSize, "", fnt))
                _gui.Buttons.Add(New DeviceButtonGUI(5, New Point(0, stepY * 3), btnSize, "", fnt))
                _gui.Buttons.Add(New DeviceButtonGUI(2, New Point(stepX + gapX, stepY * 0), btnSize, "", fnt))
                _gui.Buttons.Add(New DeviceButtonGUI(4, New Point(stepX + gapX, stepY * 2), btnSize, "", fnt))
                _gui.Buttons.Add(New DeviceButtonGUI(6, New Point(stepX + gapX, stepY * 3), btnSize, "", fnt))
                _gui.Margin = New Padding(50, 70, 50, 70)
                _gui.AutoDimensions()
            ElseIf (Type = DeviceTypes.RC6x) Then
                _name = "RC-6x"
                _family = DeviceFamilies.RC8
                _buttonsCount = 6
                _layout = DeviceLayouts.DYNAMIC
                gapX = 30
                ' Shifting by -22 produces negative positions, so ControlsArea.Y becomes -22. The
                ' buttons are numbered row by row rather than column by column.
                _gui.Buttons.Add(New DeviceButtonGUI(1, New Point(0, stepY * 0 - 22), btnSize, "", fnt))
                _gui.Buttons.Add(New DeviceButtonGUI(2, New Point(stepX + gapX, stepY * 0 - 22), btnSize, "", fnt))
                _gui.Buttons.Add(New DeviceButtonGUI(3, New Point(0, stepY * 2 - 22), btnSize, "", fnt))
                _gui.Buttons.Add(New DeviceButtonGUI(4, New Point(stepX + gapX, stepY * 2 - 22), btnSize, "", fnt))
                _gui.Buttons.Add(New DeviceButtonGUI(5, New Point(0, stepY * 3 - 22), btnSize, "", fnt))
                _gui.Buttons.Add(New DeviceButtonGUI(6, New Point(stepX + gapX, stepY * 3 - 22), btnSize, "", fnt))
                _gui.Margin = New Padding(50, 70, 50, 70)
                _gui.AutoDimensions()
            ElseIf (Type = DeviceTypes.RC6IRP) Then
                _name = "RC-6IRP"
                _family = DeviceFamilies.RC8
                _buttonsCount = 8
                _layout = DeviceLayouts.DYNAMIC
                gapX = 30
                _gui.Buttons.Add(New DeviceButtonGUI(8, New Point(0, stepY * 0), btnSize, "", fnt))
                _gui.Buttons.Add(New DeviceButtonGUI(6, New Point(0, stepY * 1), btnSize, "", fnt))
                _gui.Buttons.Add(New DeviceButtonGUI(2, New Point(0, stepY * 3), btnSize, "", fnt))
                _gui.Buttons.Add(New DeviceButtonGUI(7, New Point(stepX + gapX, stepY * 0), btnSize, "", fnt))
                _gui.Buttons.Add(New DeviceButtonGUI(5, New Point(stepX + gapX, stepY * 1), btnSize, "", fnt))
                _gui.Buttons.Add(New DeviceButtonGUI(1, New Point(stepX + gapX, stepY * 3), btnSize, "", fnt))
                _gui.Margin = New Padding(50, 70, 50, 70)
                _gui.AutoDimensions()
            ElseIf (Type = DeviceTypes.VP23RC) Then
                _name = "VP-23RC"
                _family = DeviceFamilies.VP23RC
                _buttonsCount = 24
                _layout = DeviceLayouts.DYNAMIC
                gapX = 30
                ' Three blocks of eight. The first is a 4 x 2 grid of numbers 1-8, whose second
                ' row sits at y 80 (stepY + gapX).
                _gui.Buttons.Add(New DeviceButtonGUI(1, New Point(x0 + stepX * 0, y0 + 0), btnSize, "", fnt))
                _gui.Buttons.Add(New DeviceButtonGUI(2, New Point(x0 + stepX * 1, y0 + 0), btnSize, "", fnt))
                _gui.Buttons.Add(New DeviceButtonGUI(3, New Point(x0 + stepX * 2, y0 + 0), btnSize, "", fnt))
                _gui.Buttons.Add(New DeviceButtonGUI(4, New Point(x0 + stepX * 3, y0 + 0), btnSize, "", fnt))
                _gui.Buttons.Add(New DeviceButtonGUI(5, New Point(x0 + stepX * 0, y0 + stepY + gapX), btnSize, "", fnt))
                _gui.Buttons.Add(New DeviceButtonGUI(6, New Point(x0 + stepX * 1, y0 + stepY + gapX), btnSize, "", fnt))
                _gui.Buttons.Add(New DeviceButtonGUI(7, New Point(x0 + stepX * 2, y0 + stepY + gapX), btnSize, "", fnt))
                _gui.Buttons.Add(New DeviceButtonGUI(8, New Point(x0 + stepX * 3, y0 + stepY + gapX), btnSize, "", fnt))
                ' gapY is reused as the horizontal gap between blocks: x0 = 200 + 50 - 20 = 230
                ' for buttons 9-16, whose columns are at 230, 280, 330 and 380.
                gapY = stepX
                x0 = stepX * 4 + gapY - 20
                _gui.Buttons.Add(New DeviceButtonGUI(9, New Point(x0 + 0, y0 + 0), btnSize, "CV1", fnt))
                _gui.Buttons.Add(New DeviceButtonGUI(10, New Point(x0 + 50, y0 + 0), btnSize, "CV2", fnt))
                _gui.Buttons.Add(New DeviceButtonGUI(11, New Point(x0 + 100, y0 + 0), btnSize, "CV3", fnt))
                _gui.Buttons.Add(New DeviceButtonGUI(12, New Point(x0 + 150, y0 + 0), btnSize, "CV4", fnt))
                _gui.Buttons.Add(New DeviceButtonGUI(13, New Point(x0 + 0, y0 + 80), btnSize, "YC1", fnt))
                _gui.Buttons.Add(New DeviceButtonGUI(14, New Point(x0 + 50, y0 + 80), btnSize, "YC2", fnt))
                _gui.Buttons.Add(New DeviceButtonGUI(15, New Point(x0 + 100, y0 + 80), btnSize, "YC3", fnt))
                _gui.Buttons.Add(New DeviceButtonGUI(16, New Point(x0 + 150, y0 + 80), btnSize, "YC4", fnt))
                ' The third block starts at 230 + 200 + 50 - 20 = 460. AutoDimensions then gives
                ' 655 x 125 of controls and 815 x 225 overall.
                x0 = x0 + stepX * 4 + gapY - 20
                ' The vbCrLf in a caption produces two lines when a LabelForButton draws it.
                _gui.Buttons.Add(New DeviceButtonGUI(17, New Point(x0 + 0, y0 + 0), btnSize, "CV" & vbCrLf & "Audio", fnt))
                _gui.Buttons.Add(New DeviceButtonGUI(18, New Point(x0 + 50, y0 + 0), btnSize, "YC" & vbCrLf & "Audio", fnt))
                _gui.Buttons.Add(New DeviceButtonGUI(19, New Point(x0 + 100, y0 + 0), btnSize, "VGA" & vbCrLf & "Audio", fnt))
                _gui.Buttons.Add(New DeviceButtonGUI(20, New Point(x0 + 150, y0 + 0), btnSize, "MIC" & vbCrLf & "Audio", fnt))
                _gui.Buttons.Add(New DeviceButtonGUI(21, New Point(x0 + 0, y0 + 80), btnSize, "VGA1", fnt))
                _gui.Buttons.Add(New DeviceButtonGUI(22, New Point(x0 + 50, y0 + 80), btnSize, "VGA2", fnt))
                _gui.Buttons.Add(New DeviceButtonGUI(23, New Point(x0 + 100, y0 + 80), btnSize, "VGA3", fnt))
                _gui.Buttons.Add(New DeviceButtonGUI(24, New Point(x0 + 150, y0 + 80), btnSize, "VGA4", fnt))
                _gui.Margin = New Padding(80, 50, 80, 50)
                _gui.AutoDimensions()
                ' Overrides the default relay count with 4 for this model only.
                SetPortsCount(3, 2, 1, 5, 4)
            ElseIf (Type = DeviceTypes.RC24) Then
                _name = "RC-24"
                _family = DeviceFamilies.RC84
                ' ButtonsCount is 25 while only buttons 9 to 21 are placed, so the index table has
                ' slots for buttons that have no drawing.
                _buttonsCount = 25
                _layout = DeviceLayouts.DYNAMIC
                x0 = 0
                _gui.Buttons.Add(New DeviceButtonGUI(9, New Point(x0 + stepXSmall * 0, y0 + stepYSmall * 1), btnSizeSmall, "", fnt))
                _gui.Buttons.Add(New DeviceButtonGUI(10, New Point(x0 + stepXSmall * 1, y0 + stepYSmall * 1), btnSizeSmall, "", fnt))
                _gui.Buttons.Add(New DeviceButtonGUI(11, New Point(x0 + stepXSmall * 0, y0 + stepYSmall * 2), btnSizeSmall, "", fnt))
                _gui.Buttons.Add(New DeviceButtonGUI(12, New Point(x0 + stepXSmall * 1, y0 + stepYSmall * 2), btnSizeSmall, "", fnt))
                ' Captions here are single characters drawn in a symbol font, so the visible glyph
                ' is not the letter or digit itself.
                _gui.Buttons.Add(New DeviceButtonGUI(13, New Point(x0 + stepXSmall * 0, y0 + stepYSmall * 3), btnSizeSmall, "7", fntSymbols))
                _gui.Buttons.Add(New DeviceButtonGUI(14, New Point(x0 + stepXSmall * 1, y0 + stepYSmall * 3), btnSizeSmall, "4", fntSymbols))
                _gui.Buttons.Add(New DeviceButtonGUI(15, New Point(x0 + stepXSmall * 2, y0 + stepYSmall * 3), btnSizeSmall, "<", fntSymbols))
                _gui.Buttons.Add(New DeviceButtonGUI(16, New Point(x0 + stepXSmall * 3, y0 + stepYSmall * 3), btnSizeSmall, ";", fntSymbols))
                _gui.Buttons.Add(New DeviceButtonGUI(17, New Point(x0 + stepXSmall * 4, y0 + stepYSmall * 3), btnSizeSmall, "8", fntSymbols))
                ' A cross of four buttons: top at (175,14), left at (140,50), right at (210,50),
                ' bottom at (175,86); (43 * 2 + 14) / 2 = 50 is a Double, converted to Integer for
                ' Point.
                _gui.Buttons.Add(New DeviceButtonGUI(18, New Point(x0 + stepXSmall * 5, y0 + stepYSmall * 0 + 14), btnSizeSmall, Chr(147), fntArrows))
                _gui.Buttons.Add(New DeviceButtonGUI(19, New Point(x0 + stepXSmall * 4, y0 + (stepYSmall * 2 + 14) / 2), btnSizeSmall, Chr(145), fntArrows))
                _gui.Buttons.Add(New DeviceButtonGUI(20, New Point(x0 + stepXSmall * 6, y0 + (stepYSmall * 2 + 14) / 2), btnSizeSmall, Chr(146), fntArrows))
                _gui.Buttons.Add(New DeviceButtonGUI(21, New Point(x0 + stepXSmall * 5, y0 + stepYSmall * 2), btnSizeSmall, Chr(148), fntArrows))
                _gui.Margin = New Padding(40, 80, 40, 80)
                _gui.AutoDimensions()
                SetPortsCount(4, 2, 1, 5, 2)
            ElseIf (Type = DeviceTypes.RC84) Then
                _name = "RC-84"
                _family = DeviceFamilies.RC84
                _buttonsCount = 25
                _layout = DeviceLayouts.DYNAMIC
                gapX = 30
                _gui.Buttons.Add(New DeviceButtonGUI(1, New Point(x0, y0 + stepY * 0), btnSize, "", fnt))
                _gui.Buttons.Add(New DeviceButtonGUI(3, New Point(x0, y0 + stepY * 1), btnSize, "", fnt))
                _gui.Buttons.Add(New DeviceButtonGUI(5, New Point(x0, y0 + stepY * 2), btnSize, "", fnt))
                _gui.Buttons.Add(New DeviceButtonGUI(7, New Point(x0, y0 + stepY * 3), btnSize, "", fnt))
                _gui.Buttons.Add(New DeviceButtonGUI(2, New Point(x0 + stepX + gapX, y0 + stepY * 0), btnSize, "", fnt))
                _gui.Buttons.Add(New DeviceButtonGUI(4, New Point(x0 + stepX + gapX, y0 + stepY * 1), btnSize, "", fnt))
                _gui.Buttons.Add(New DeviceButtonGUI(6, New Point(x0 + stepX + gapX, y0 + stepY * 2), btnSize, "", fnt))
                _gui.Buttons.Add(New DeviceButtonGUI(8, New Point(x0 + stepX + gapX, y0 + stepY * 3), btnSize, "", fnt))
                gapY = stepX
                y0 = 20
                ' The small-button block starts at x 100 + 50 = 150 and y 20, to the right of the
                ' two 45 px columns.
                x0 = stepX * 2 + gapY
                ' Group 0 holds the four source buttons; all the remaining small buttons use group
                ' 1.
                _gui.Buttons.Add(New DeviceButtonGUI(9, New Point(x0 + stepXSmall * 0, y0 + stepYSmall * 0), btnSizeSmall, "S1", "Source 1", fnt, 0))
                _gui.Buttons.Add(New DeviceButtonGUI(10, New Point(x0 + stepXSmall * 1, y0 + stepYSmall * 0), btnSizeSmall, "S2", "Source 2", fnt, 0))
                _gui.Buttons.Add(New DeviceButtonGUI(11, New Point(x0 + stepXSmall * 2, y0 + stepYSmall * 0), btnSizeSmall, "S3", "Source 3", fnt, 0))
                _gui.Buttons.Add(New DeviceButtonGUI(12, New Point(x0 + stepXSmall * 3, y0 + stepYSmall * 0), btnSizeSmall, "S4", "Source 4", fnt, 0))
                _gui.Buttons.Add(New DeviceButtonGUI(13, New Point(x0 + stepXSmall * 0, y0 + stepYSmall * 1), btnSizeSmall, "Power", fnt, 1))
                _gui.Buttons.Add(New DeviceButtonGUI(14, New Point(x0 + stepXSmall * 1, y0 + stepYSmall * 1), btnSizeSmall, "Enter", fnt, 1))
                _gui.Buttons.Add(New DeviceButtonGUI(15, New Point(x0 + stepXSmall * 0, y0 + stepYSmall * 2), btnSizeSmall, "Title", fnt, 1))
                _gui.Buttons.Add(New DeviceButtonGUI(16, New Point(x0 + stepXSmall * 1, y0 + stepYSmall * 2), btnSizeSmall, "Menu", fnt, 1))
                _gui.Buttons.Add(New DeviceButtonGUI(17, New Point(x0 + stepXSmall * 0, y0 + stepYSmall * 3), btnSizeSmall, "7", "Rew", fntSymbols, 1))
                _gui.Buttons.Add(New DeviceButtonGUI(18, New Point(x0 + stepXSmall * 1, y0 + stepYSmall * 3), btnSizeSmall, "4", "Play", fntSymbols, 1))
                _gui.Buttons.Add(New DeviceButtonGUI(19, New Point(x0 + stepXSmall * 2, y0 + stepYSmall * 3), btnSizeSmall, "<", "Stop", fntSymbols, 1))
                _gui.Buttons.Add(New DeviceButtonGUI(20, New Point(x0 + stepXSmall * 3, y0 + stepYSmall * 3), btnSizeSmall, ";", "Pause", fntSymbols, 1))
                _gui.Buttons.Add(New DeviceButtonGUI(21, New Point(x0 + stepXSmall * 4, y0 + stepYSmall * 3), btnSizeSmall, "8", "Fwd", fntSymbols, 1))
                _gui.Buttons.Add(New DeviceButtonGUI(22, New Point(x0 + stepXSmall * 5, y0 + stepYSmall * 0 + 14), btnSizeSmall, Chr(147), "Up", fntArrows, 1))
                _gui.Buttons.Add(New DeviceButtonGUI(23, New Point(x0 + stepXSmall * 4, y0 + (stepYSmall * 2 + 14) / 2), btnSizeSmall, Chr(145), "Left", fntArrows, 1))
                _gui.Buttons.Add(New DeviceButtonGUI(24, New Point(x0 + stepXSmall * 6, y0 + (stepYSmall * 2 + 14) / 2), btnSizeSmall, Chr(146), "Right", fntArrows, 1))
                _gui.Buttons.Add(New DeviceButtonGUI(25, New Point(x0 + stepXSmall * 5, y0 + stepYSmall * 2), btnSizeSmall, Chr(148), "Down", fntArrows, 1))
                x0 = 470
                _gui.Margin = New Padding(40, 70, 40, 70)
                _gui.AutoDimensions()
                SetPortsCount(4, 2, 1, 5, 2)
            ElseIf (Type = DeviceTypes.RC84E) Then
                _name = "RC-84E"
                _family = DeviceFamilies.RC84
                _buttonsCount = 25
                _layout = DeviceLayouts.DYNAMIC
                gapY = 30
                ' The large buttons form two rows, at y 14 and y 14 + 50 + 30 = 94, with even
                ' numbers on top.
                y0 = 14
                _gui.Buttons.Add(New DeviceButtonGUI(2, New Point(x0 + stepX * 0, y0), btnSize, "", fnt))
                _gui.Buttons.Add(New DeviceButtonGUI(4, New Point(x0 + stepX * 1, y0), btnSize, "", fnt))
                _gui.Buttons.Add(New DeviceButtonGUI(6, New Point(x0 + stepX * 2, y0), btnSize, "", fnt))
                _gui.Buttons.Add(New DeviceButtonGUI(8, New Point(x0 + stepX * 3, y0), btnSize, "", fnt))
                _gui.Buttons.Add(New DeviceButtonGUI(1, New Point(x0 + stepX * 0, y0 + stepY + gapY), btnSize, "", fnt))
                _gui.Buttons.Add(New DeviceButtonGUI(3, New Point(x0 + stepX * 1, y0 + stepY + gapY), btnSize, "", fnt))
                _gui.Buttons.Add(New DeviceButtonGUI(5, New Point(x0 + stepX * 2, y0 + stepY + gapY), btnSize, "", fnt))
                _gui.Buttons.Add(New DeviceButtonGUI(7, New Point(x0 + stepX * 3, y0 + stepY + gapY), btnSize, "", fnt))
                ' The small block starts at x 200 + 20 = 220 and y 0, using the same arrangement
                ' and captions as RC84.
                x0 = x0 + stepX * 4 + 20
                y0 = 0
                _gui.Buttons.Add(New DeviceButtonGUI(9, New Point(x0 + stepXSmall * 0, y0 + stepYSmall * 0), btnSizeSmall, "S1", "Source 1", fnt, 0))
                _gui.Buttons.Add(New DeviceButtonGUI(10, New Point(x0 + stepXSmall * 1, y0 + stepYSmall * 0), btnSizeSmall, "S2", "Source 2", fnt, 0))
                _gui.Buttons.Add(New DeviceButtonGUI(11, New Point(x0 + stepXSmall * 2, y0 + stepYSmall * 0), btnSizeSmall, "S3", "Source 3", fnt, 0))
                _gui.Buttons.Add(New DeviceButtonGUI(12, New Point(x0 + stepXSmall * 3, y0 + stepYSmall * 0), btnSizeSmall, "S4", "Source 4", fnt, 0))
                _gui.Buttons.Add(New DeviceButtonGUI(13, New Point(x0 + stepXSmall * 0, y0 + stepYSmall * 1), btnSizeSmall, "Power", fnt, 1))
                _gui.Buttons.Add(New DeviceButtonGUI(14, New Point(x0 + stepXSmall * 1, y0 + stepYSmall * 1), btnSizeSmall, "Enter", fnt, 1))
                _gui.Buttons.Add(New DeviceButtonGUI(15, New Point(x0 + stepXSmall * 0, y0 + stepYSmall * 2), btnSizeSmall, "Title", fnt, 1))
                _gui.Buttons.Add(New DeviceButtonGUI(16, New Point(x0 + stepXSmall * 1, y0 + stepYSmall * 2), btnSizeSmall, "Menu", fnt, 1))
                _gui.Buttons.Add(New DeviceButtonGUI(17, New Point(x0 + stepXSmall * 0, y0 + stepYSmall * 3), btnSizeSmall, "7", "Rew", fntSymbols, 1))
                _gui.Buttons.Add(New DeviceButtonGUI(18, New Point(x0 + stepXSmall * 1, y0 + stepYSmall * 3), btnSizeSmall, "4", "Play", fntSymbols, 1))
                _gui.Buttons.Add(New DeviceButtonGUI(19, New Point(x0 + stepXSmall * 2, y0 + stepYSmall * 3), btnSizeSmall, "<", "Stop", fntSymbols, 1))
                _gui.Buttons.Add(New DeviceButtonGUI(20, New Point(x0 + stepXSmall * 3, y0 + stepYSmall * 3), btnSizeSmall, ";", "Pause", fntSymbols, 1))
                _gui.Buttons.Add(New DeviceButtonGUI(21, New Point(x0 + stepXSmall * 4, y0 + stepYSmall * 3), btnSizeSmall, "8", "Fwd", fntSymbols, 1))
                _gui.Buttons.Add(New DeviceButtonGUI(22, New Point(x0 + stepXSmall * 5, y0 + stepYSmall * 0 + 14), btnSizeSmall, Chr(147), "Up", fntArrows, 1))
                _gui.Buttons.Add(New DeviceButtonGUI(23, New Point(x0 + stepXSmall * 4, y0 + (stepYSmall * 2 + 14) / 2), btnSizeSmall, Chr(145), "Left", fntArrows, 1))
                _gui.Buttons.Add(New DeviceButtonGUI(24, New Point(x0 + stepXSmall * 6, y0 + (stepYSmall * 2 + 14) / 2), btnSizeSmall, Chr(146), "Right", fntArrows, 1))
                _gui.Buttons.Add(New DeviceButtonGUI(25, New Point(x0 + stepXSmall * 5, y0 + stepYSmall * 2), btnSizeSmall, Chr(148), "Down", fntArrows, 1))
                x0 = 470
                _gui.Margin = New Padding(40, 80, 40, 80)
                _gui.AutoDimensions()
                SetPortsCount(4, 2, 1, 5, 2)
            ElseIf (Type = DeviceTypes.RC7B) Then
                _name = "RC-7B"
                _family = DeviceFamilies.RC7
                _buttonsCount = 7
                _layout = DeviceLayouts.DYNAMIC
                ' Buttons 1 and 2 take the top corners, 3 and 4 a centre column at x 40, and 5-7 a
                ' row of small buttons at y 160.
                _gui.Buttons.Add(New DeviceButtonGUI(1, New Point(0, 0), btnSize, "", fnt))
                _gui.Buttons.Add(New DeviceButtonGUI(2, New Point(80, 0), btnSize, "", fnt))
                _gui.Buttons.Add(New DeviceButtonGUI(3, New Point(40, 50), btnSize, "", fnt))
                _gui.Buttons.Add(New DeviceButtonGUI(4, New Point(40, 100), btnSize, "", fnt))
                _gui.Buttons.Add(New DeviceButtonGUI(5, New Point(0, 160), btnSizeSmall, "", fnt))
                _gui.Buttons.Add(New DeviceButtonGUI(6, New Point(50, 160), btnSizeSmall, "", fnt))
                _gui.Buttons.Add(New DeviceButtonGUI(7, New Point(100, 160), btnSizeSmall, "", fnt))
                _gui.Margin = New Padding(50, 70, 50, 70)
                _gui.AutoDimensions()
                ' No Ethernet and no relay ports; RC7RL and RC7LC differ only by having 4 relays.
                SetPortsCount(2, 2, 1, 0, 0)
            ElseIf (Type = DeviceTypes.RC7RL) Then
                _name = "RC-7RL"
                _family = DeviceFamilies.RC7
                _buttonsCount = 7
                _layout = DeviceLayouts.DYNAMIC
                _gui.Buttons.Add(New DeviceButtonGUI(1, New Point(0, 0), btnSize, "", fnt))
                _gui.Buttons.Add(New DeviceButtonGUI(2, New Point(80, 0), btnSize, "", fnt))
                _gui.Buttons.Add(New DeviceButtonGUI(3, New Point(40, 50), btnSize, "", fnt))
                _gui.Buttons.Add(New DeviceButtonGUI(4, New Point(40, 100), btnSize, "", fnt))
                _gui.Buttons.Add(New DeviceButtonGUI(5, New Point(0, 160), btnSizeSmall, "", fnt))
                _gui.Buttons.Add(New DeviceButtonGUI(6, New Point(50, 160), btnSizeSmall, "", fnt))
                _gui.Buttons.Add(New DeviceButtonGUI(7, New Point(100, 160), btnSizeSmall, "", fnt))
                _gui.Margin = New Padding(50, 70, 50, 70)
                _gui.AutoDimensions()
                SetPortsCount(2, 2, 1, 0, 4)
            ElseIf (Type = DeviceTypes.RC7LC) Then
                _name = "RC-7LC"
                _family = DeviceFamilies.RC7
                _buttonsCount = 7
                _layout = DeviceLayouts.DYNAMIC
                _gui.Buttons.Add(New DeviceButtonGUI(1, New Point(0, 0), btnSize, "", fnt))
                _gui.Buttons.Add(New DeviceButtonGUI(2, New Point(80, 0), btnSize, "", fnt))
                ' Buttons 3 and 4 are not placed, but ButtonsCount stays 7.
                _gui.Buttons.Add(New DeviceButtonGUI(5, New Point(0, 160), btnSizeSmall, "", fnt))
                _gui.Buttons.Add(New DeviceButtonGUI(6, New Point(50, 160), btnSizeSmall, "", fnt))
                _gui.Buttons.Add(New DeviceButtonGUI(7, New Point(100, 160), btnSizeSmall, "", fnt))
                _gui.Margin = New Padding(50, 70, 50, 70)
                _gui.AutoDimensions()
                SetPortsCount(2, 2, 1, 0, 4)
            ElseIf (Type = DeviceTypes.TEST) Then
                _name = "TEST"
                _family = DeviceFamilies.RC7
                _buttonsCount = 7
                _layout = DeviceLayouts.DYNAMIC
                ' A two-column grid at x 0 and 80 with rows every 50 px, numbered 1-4 on the left
                ' and 5-8 on the right.
                _gui.Buttons.Add(New DeviceButtonGUI(1, New Point(0, 0), btnSize, "", fnt))
                _gui.Buttons.Add(New DeviceButtonGUI(5, New Point(80, 0), btnSize, "", fnt))
                _gui.Buttons.Add(New DeviceButtonGUI(2, New Point(0, 50), btnSize, "", fnt))
                _gui.Buttons.Add(New DeviceButtonGUI(6, New Point(80, 50), btnSize, "", fnt))
                _gui.Buttons.Add(New DeviceButtonGUI(3, New Point(0, 100), btnSize, "", fnt))
                _gui.Buttons.Add(New DeviceButtonGUI(7, New Point(80, 100), btnSize, "", fnt))
                _gui.Buttons.Add(New DeviceButtonGUI(4, New Point(0, 150), btnSize, "", fnt))
                _gui.Buttons.Add(New DeviceButtonGUI(8, New Point(80, 150), btnSize, "", fnt))
                _gui.Margin = New Padding(40, 70, 40, 70)
                _gui.AutoDimensions()
            Else
                ' The field is written directly, not through the Type setter, so ApplyType is not
                ' re-entered. Reading Type afterwards returns UNKNOWN, even when a defined member
                ' such as RC8 was assigned.
                _type = DeviceTypes.UNKNOWN
                _name = "*UNKNOWN DEVICE*"
                _family = DeviceFamilies.RC8
                _buttonsCount = 8
                _layout = DeviceLayouts.UNKNOWN
            End If

            ' Runs for every branch, including the unknown one, so the index table always matches
            ' the final ButtonsCount.
            ApplyLayout()
        End Sub

        Public Overrides Function ToString() As String
            Return Name
        End Function

    End Class

#End Region

#Region " Device Type "

    ''' <summary>
    ''' Member names matter as well as values, because GetTypeByDeviceFactorySettings builds a name
    ''' string and parses it into this enum.
    ''' </summary>
    Public Enum DeviceTypes
        UNKNOWN = 0
        TEST = 1

        RC6 = 2
        RC6E = 3
        RC6P = 4
        RC6IR = 5
        RC6IRE = 6
        RC6IRP = 7

        RC8 = 8
        RC8E = 9
        RC8P = 10
        RC8IR = 11
        RC8IRE = 12
        RC8IRP = 13

        VP23RC = 14

        RC600 = 15
        RC600IR = 16
        RC800 = 17
        RC800IR = 18

        RC22 = 19
        RC24 = 20
        RC6x = 21
        RC62 = 22
        RC63D = 23
        RC6263 = 24
        RC64 = 25
        RC82 = 26
        RC84 = 27
        RC84E = 28
        RC7B = 29
        RC7RL = 30
        RC7LC = 31
        SV551 = 32
    End Enum

    Public Enum DeviceFamilies
        RC8 = 0
        VP23RC = 1
        RC800 = 2
        RC84 = 3
        RC7 = 4
    End Enum

    ''' <summary>
    ''' ApplyType only ever assigns DYNAMIC or UNKNOWN.
    ''' </summary>
    Public Enum DeviceLayouts
        VERTICAL_6 = 0
        VERTICAL_6_REVERSE = 1
        VERTICAL_8 = 2
        VERTICAL_8_REVERSE = 3
        HORIZONTAL_6_REVERSE = 4
        HORIZONTAL_8_REVERSE = 5
        HORIZONTAL_24 = 6
        VERTICAL_8_SP_17 = 7
        VERTICAL_SP_17 = 8
        VERTICAL_7 = 9
        VERTICAL_6_SIMPLE = 10
        VERTICAL_10 = 11
        VERTICAL_16 = 12
        HORIZONTAL_16 = 13
        DYNAMIC = 14
        UNKNOWN = 15
    End Enum

    ''' <summary>
    ''' Builds a DeviceTypes member name from bit fields of type, chosen by motherboard, and parses
    ''' it. Any name that is not a member ends up as UNKNOWN.
    ''' </summary>
    Public Function GetTypeByDeviceFactorySettings(ByVal motherboard As Byte, ByVal type As Byte) As DeviceTypes
        Dim n As String
        If (motherboard = 1) Then
            n = "RC"
            ' Motherboard 1: bit 1 selects 6 or 8, bit 3 adds E, bit 4 adds P. Examples: 2 →
            ' RC8IR, 10 → RC8IRE, 16 → RC6IRP, 24 → "RC6IREP", which is not a member and so gives
            ' UNKNOWN.
            If ((((type \ 2) Mod 2) = 0)) Then n &= "6" Else n &= "8"
            n &= "IR"
            If (((type \ 8) Mod 2) = 1) Then n &= "E"
            If (((type \ 16) Mod 2) = 1) Then n &= "P"
        ElseIf (motherboard = 2) Then
            ' Motherboard 2 ignores the type byte entirely.
            n = "VP23RC"
        ElseIf (motherboard = 3) Then
            ' Motherboard 3: bit 1 picks 600 or 800 and bit 2 adds IR, so 6 → RC800IR and 0 →
            ' RC600.
            n = "RC"
            If ((((type \ 2) Mod 2) = 0)) Then n &= "600" Else n &= "800"
            If ((((type \ 4) Mod 2) = 1)) Then n &= "IR"

        ElseIf (motherboard = 4) Then
            ' Motherboard 4: bit 1 clear gives "2"; otherwise bit 2 picks 6 or 8. Bit 3 then
            ' appends 2 or 4 and bit 4 appends E. Examples: 0 → RC22, 2 → RC62, 14 → RC84, 30 →
            ' RC84E, 16 → "RC22E", which gives UNKNOWN.
            n = "RC"


            'Model XX
            If ((((type \ 2) Mod 2) = 0)) Then
                n &= "2"
            Else
                If ((((type \ 4) Mod 2) = 0)) Then
                    n &= "6"
                Else
                    n &= "8"
                End If
            End If

            'IR,RS
            If ((((type \ 8) Mod 2) = 0)) Then n &= "2" Else n &= "4"

            'E
            If ((((type \ 16) Mod 2) = 1)) Then n &= "E"


        Else
            If (motherboard = 5) Then
                n = "RC7"


                ' Motherboard 5 reads the low two bits: 1 → B, 2 → RL, 3 → LC. A value of 0 leaves
                ' "RC7" and bit 3 appends E; neither "RC7" nor names ending in E are members, so
                ' they give UNKNOWN.
                If (((type \ 1) Mod 4) = 1) Then n &= "B"
                If (((type \ 1) Mod 4) = 2) Then n &= "RL"
                If (((type \ 1) Mod 4) = 3) Then n &= "LC"


                'E
                If ((((type \ 8) Mod 2) = 1)) Then n &= "E"

            Else
                ' For any other motherboard, only type 123 produces a name, RC6x; everything else
                ' gets an empty name.
                If (type = 123) Then 'Trick
                    n = "RC"
                    n &= "6x"
                Else
                    n = String.Empty
                End If
            End If
        End If

        ' Enum.Parse raises ArgumentException for empty or non-member names, and that exception is
        ' the route by which unknown combinations become UNKNOWN. The boxed result is converted to
        ' DeviceTypes on return.
        Try
            Return [Enum].Parse(GetType(DeviceTypes), n)
        Catch ex As ArgumentException
            Return DeviceTypes.UNKNOWN
        End Try
    End Function

#End Region

#Region " Command "

    ''' <summary>
    ''' Explicit small values, suitable for the single byte at PROTOCOL_INDEX_COMMAND_BRANCH_ACTION.
    ''' </summary>
    Public Enum BranchAction
        None = 0
        Blink_Led = 1
        Stop_Macro = 2
    End Enum

    ''' <summary>
    ''' Explicit small values, suitable for the single byte at PROTOCOL_INDEX_COMMAND_BRANCH_CASE.
    ''' </summary>
    Public Enum BranchCases
        None = 0
        No_Response = 1
        Response_Mismatch = 2
    End Enum

    Public Enum BytesDisplayFormats
        BYTES_DISPLAY_HEX = 0
        BYTES_DISPLAY_DECIMAL = 1
        BYTES_DISPLAY_STRING = 2
    End Enum

    ''' <summary>
    ''' Values are fixed explicitly, so they can be stored or compared numerically.
    ''' </summary>
    Public Enum CommandTypes
        UNDEFINED = 0
        SERIAL = 1
        IR = 2
        RELAY = 3
        USER = 4
    End Enum

#End Region

#Region " Bytes "

    ''' <summary>
    ''' Renders bytes as a mix of quoted text runs and 0xNN tokens separated by commas. Example:
    ''' {72,105,13,10} gives "Hi",0x0D,0x0A. Nothing returns Nothing and an empty array returns "".
    ''' </summary>
    Public Function BytesVectorToMix(ByVal bytesVector() As Byte) As String
        Dim inString As Boolean
        Dim part As String
        Dim s As String = ""
        part = ""
        inString = False

        If (bytesVector Is Nothing) Then
            Return Nothing
        Else
            For i As Integer = 0 To bytesVector.Length - 1
                part = ""
                ' Printable ASCII from 32 to 126 goes into a text run, except 34 (the double
                ' quote), which is emitted as 0x22 so the quotes stay unambiguous.
                If ((bytesVector(i) >= 32) And (bytesVector(i) <= 126) And Not (bytesVector(i) = 34)) Then
                    part = Chr(bytesVector(i))
                    ' The opening quote is added only on the first character of a run.
                    If (Not inString) Then part = """" & part
                    inString = True
                Else
                    part = bytesVector(i).ToString("X")
                    If (part.Length = 1) Then part = "0" & part
                    part = "0x" & part
                    ' Leaving a run closes the quote and adds the comma, and every hex token ends
                    ' with a comma, so the next token never needs a separator of its own. Example:
                    ' {1,65} gives 0x01,"A".
                    If (inString) Then part = """," & part
                    part &= ","
                    inString = False
                End If
                s &= part
            Next
            ' Closes a run that lasts to the end of the input.
            If (inString) Then s &= """"
            If (s.Length > 0) Then
                ' Strips the comma left after a trailing hex token; the length check guards
                ' against an empty input.
                If (s(s.Length - 1) = ",") Then s = s.Remove(s.Length - 1)
            End If
            Return s
        End If
    End Function

    ''' <summary>
    ''' Two-digit uppercase hex tokens joined by commas. Example: {1,255} gives "0x01,0xFF"; an
    ''' empty array gives "".
    ''' </summary>
    Public Function BytesVectorToHex(ByVal bytesVector() As Byte) As String
        Dim part As String
        Dim s As String = ""

        If (bytesVector Is Nothing) Then
            Return Nothing
        Else
            For i As Integer = 0 To bytesVector.Length - 1
                part = bytesVector(i).ToString("X")
                If (part.Length = 1) Then part = "0" & part
                s = s & "0x" & part & " "
            Next
            ' Tokens are built space-separated; trimming removes the final space and the remaining
            ' spaces become commas.
            s = s.Trim().Replace(" ", ",")
            Return s
        End If
    End Function

    ''' <summary>
    ''' Same joining as BytesVectorToHex but in plain decimal, for example {1,255} gives "1,255".
    ''' </summary>
    Public Function BytesVectorToDecimal(ByVal bytesVector() As Byte) As String
        Dim part As String
        Dim s As String = ""

        If (bytesVector Is Nothing) Then
            Return Nothing
        Else
            For i As Integer = 0 To bytesVector.Length - 1
                part = bytesVector(i).ToString()
                s = s & part & " "
            Next
            s = s.Trim().Replace(" ", ",")
            Return s
        End If
    End Function

    ''' <summary>
    ''' Two Nothing vectors count as equal, while Nothing against an empty array does not. Otherwise
    ''' the vectors must match in length and in every byte. ByRef is used, but neither array is
    ''' modified.
    ''' </summary>
    Public Function CompareByteVectors(ByRef vector1() As Byte, ByRef vector2() As Byte) As Boolean
        If ((vector1 Is Nothing) Or (vector2 Is Nothing)) Then
            If ((vector1 Is Nothing) And (vector2 Is Nothing)) Then
                Return True
            Else
                Return False
            End If
        Else
            If Not (vector1.Length = vector2.Length) Then
                Return False
            Else
                For i As Integer = 0 To vector1.Length - 1
                    If Not (vector1(i) = vector2(i)) Then Return False
                Next
                Return True
            End If
        End If
    End Function

#End Region

#Region " Port "

    ''' <summary>
    ''' Each value equals the high hex digit of its group in the Ports enum (SERIAL 1 → &amp;H1x, up
    ''' to IR 4 → &amp;H4x); portGroups uses the same relationship.
    ''' </summary>
    Public Enum PortTypes
        GENERIC = 0
        SERIAL = 1
        RELAY = 2
        ETH = 3
        IR = 4
    End Enum

    ''' <summary>
    ''' The high hex digit identifies the port group and the low digit the port within it, for
    ''' example &amp;H22 is the third relay.
    ''' </summary>
    Public Enum Ports
        None = &H0
        'SERIAL
        RS232_1 = &H10
        RS232_2 = &H11
        RS485 = &H12
        'RELAY
        RELAY_1 = &H20
        RELAY_2 = &H21
        RELAY_3 = &H22
        RELAY_4 = &H23
        'ETHERNET
        ETH_1 = &H30
        ETH_2 = &H31
        ETH_3 = &H32
        ETH_4 = &H33
        ETH_5 = &H34
        'IR
        IR_1 = &H40
        IR_2 = &H41
        IR_3 = &H42
        IR_4 = &H43
        'INNER
        INNER_1 = &H50
        SWITCHER = &H51
        POWER_AMP = &H52
        KEYPAD_LCD_1 = &H53
        KEYPAD_LCD_2 = &H54
        'COLOR
        BUTTON_COLOR = &H55
    End Enum

    ''' <summary>
    ''' An address held as text plus a numeric port; the default constructor gives an empty string
    ''' and port 0.
    ''' </summary>
    Public Class EthernetPort

        Public ip As String
        Public port As Integer

        Public Sub New()
            ip = ""
            port = 0
        End Sub

        Public Sub New(ByVal ip As String, ByVal port As Integer)
            Me.ip = ip
            Me.port = port
        End Sub

        ''' <summary>
        ''' Copies both fields, so copyFrom must not be Nothing.
        ''' </summary>
        Public Sub New(ByVal copyFrom As EthernetPort)
            ip = copyFrom.ip
            port = copyFrom.port
        End Sub

        Public Function GetRangeX(ByVal index As Integer) As Integer
            If ((index < 0) Or (index > 3)) Then Return 0
            If (String.IsNullOrEmpty(ip)) Then Return 0

            ' The limit of 4 keeps any further dots inside the last part instead of creating a
            ' fifth element.
            Dim parts() As String = ip.Split(New Char() {"."c}, 4)
            If ((parts Is Nothing) OrElse (parts.Length < 4)) Then Return 0

            ' CInt converts the text and throws InvalidCastException when a part is not numeric.
            Return CInt(parts(index))
        End Function

        Public Function GetRangeA() As Integer
            Return GetRangeX(0)
        End Function

        Public Function GetRangeB() As Integer
            Return GetRangeX(1)
        End Function

        Public Function GetRangeC() As Integer
            Return GetRangeX(2)
        End Function

        Public Function GetRangeD() As Integer
            Return GetRangeX(3)
        End Function

        Public Function IsEmpty() As Boolean
            If ((String.IsNullOrEmpty(ip) Or (ip = "0.0.0.0")) And (port = 0)) Then
                Return True
            Else
                Return False
            End If
        End Function

        Public Overrides Function ToString() As String
            Return ip & ":" & port & ""
        End Function

    End Class

#End Region

#Region " Serial Parameters "

    ''' <summary>
    ''' Each member's value is its baud rate, so a member converts directly to the numeric rate.
    ''' </summary>
    Public Enum SerialBaudRates
        Baud_1200 = 1200
        Baud_2400 = 2400
        Baud_4800 = 4800
        Baud_9600 = 9600
        Baud_19200 = 19200
        Baud_38400 = 38400
        Baud_57600 = 57600
        Baud_115200 = 115200
    End Enum

    Public Enum SerialDataBits
        DataBits_7 = 7
        DataBits_8 = 8
        DataBits_9 = 9
    End Enum

    Public Enum SerialParities
        None
        Odd
        Even
    End Enum

    Public Enum SerialStopBits
        StopBits_1 = 1
        StopBits_2 = 2
    End Enum

    ''' <summary>
    ''' Defaults to 9600 baud, 8 data bits, no parity and 1 stop bit. BaudRate is a plain Integer
    ''' rather than a SerialBaudRates value.
    ''' </summary>
    Public Class SerialParams
        Public BaudRate As Integer = 9600
        Public DataBits As Byte = 8
        Public Parity As SerialParities = SerialParities.None
        Public StopBits As Byte = 1
        Sub New()

        End Sub
        Sub New(ByVal copyFrom As SerialParams)
            BaudRate = copyFrom.BaudRate
            DataBits = copyFrom.DataBits
            Parity = copyFrom.Parity
            StopBits = copyFrom.StopBits
        End Sub
        ''' <summary>
        ''' Rejects exactly two settings, 7 data bits and 2 stop bits; everything else reports True.
        ''' </summary>
        Public Function IsSuppported() As Boolean
            If (DataBits = 7) Then Return False
            If (StopBits = 2) Then Return False

            Return True
        End Function
        ''' <summary>
        ''' Produces the compact form "9600,8,N,1". A Parity value outside the enum is shown as "?".
        ''' </summary>
        Public Overrides Function ToString() As String
            Dim s As String = String.Empty
            If (Parity = SerialParities.None) Then
                s = "N"
            ElseIf (Parity = SerialParities.Odd) Then
                s = "O"
            ElseIf (Parity = SerialParities.Even) Then
                s = "E"
            Else
                s = "?"
            End If
            Return BaudRate & "," & DataBits & "," & s & "," & StopBits
        End Function
    End Class

    ''' <summary>
    ''' Shares its name with System.IO.Ports.SerialPort, which is imported at the top; inside the
    ''' module the unqualified name binds to this structure. Copying the structure copies the
    ''' Parameters reference, not the SerialParams object.
    ''' </summary>
    Public Structure SerialPort
        Public Name As String
        Public Parameters As SerialParams
    End Structure


    ''' <summary>
    ''' An indexed list of Value entries with a separate raw byte array. Init must run before any
    ''' setter, because the setters index _values directly.
    ''' </summary>
    Public Class Param
        ''' <summary>
        ''' XmlElement on an array makes XmlSerializer write each item as a repeated "values"
        ''' element, with no wrapping element.
        ''' </summary>
        <XmlElement("values")> _
         Public _values As Value()


        Public _paramByte As Byte()

        Public Property ParamByte As Byte()
            Get
                Return _paramByte
            End Get
            Set(value As Byte())
                _paramByte = value
            End Set
        End Property

        ''' <summary>
        ''' Creates Valueslength + 1 entries, because a VB array size is its upper bound. Example:
        ''' Init(3) gives indices 0 to 3, each with empty name and value and byte 0.
        ''' </summary>
        Public Sub Init(ByVal Valueslength As Integer)

            _values = New Value(Valueslength) {}

            Dim NewValue As Value

            For i = 0 To Valueslength

                NewValue = New Value
                NewValue.Name = String.Empty
                NewValue.Value = String.Empty
                NewValue.ValueByte = Nothing
                _values(i) = NewValue

            Next


        End Sub

        ''' <summary>
        ''' Writes straight into the array. Before Init this raises NullReferenceException, and an
        ''' index past the upper bound raises IndexOutOfRangeException.
        ''' </summary>
        Public Sub SetValueName(ByVal ValueName As String, ByVal index As Integer)

            _values(index).Name = ValueName

        End Sub

        Public Sub SetValue(ByVal Value As String, ByVal index As Integer)

            _values(index).Value = Value

        End Sub

        ''' <summary>
        ''' Declared without a return type, so it returns Object: the name string, or the Boolean
        ''' False when Init has not run.
        ''' </summary>
        Public Function GetValueName(ByVal index As Integer)

            If Not _values Is Nothing Then

                Return _values(index).Name

            Else

                Return False

            End If


        End Function


        ''' <summary>
        ''' Returns the stored string. When Init has not run, the Boolean False is converted to the
        ''' string "False".
        ''' </summary>
        Public Function GetValue(ByVal index As Integer) As String

            If Not _values Is Nothing Then

                Return _values(index).Value

            Else

                Return False

            End If


        End Function


        Public Sub SetByteValue(ByVal ByteValue As Byte, ByVal index As Integer)

            _values(index).ValueByte = ByteValue

        End Sub


        ''' <summary>
        ''' Returns the byte as its decimal text, for example 7 as "7"; before Init the Boolean
        ''' False is converted and the result is "False".
        ''' </summary>
        Public Function GetByteValue(ByVal index As Integer) As String

            If Not _values Is Nothing Then

                Return _values(index).ValueByte

            Else

                Return False

            End If


        End Function

    End Class
#End Region

#Region " Value "

    ''' <summary>
    ''' A name, a text value and a single byte, each held in its own private field behind a
    ''' property.
    ''' </summary>
    Public Class Value

        Private _name As String
        Private _value As String

        Private _byte As Byte

        Public Property Value As String
            Get
                Return _value
            End Get
            Set(ByVal value As String)
                _value = value

            End Set
        End Property

        Public Property Name As String
            Get
                Return _name
            End Get
            Set(ByVal val As String)
                _name = val

            End Set
        End Property

        Public Property ValueByte As Byte
            Get
                Return _byte
            End Get
            Set(ByVal valByte As Byte)
                _byte = valByte

            End Set
        End Property

    End Class

#End Region

#Region " Digital Events "

    ''' <summary>
    ''' Values 0 and 1, matching the byte at PROTOCOL_INDEX_HEADER_SPECIAL_DIGITAL_EVENT in size.
    ''' </summary>
    Public Enum DigitalEvents
        HIGH_TO_LOW = 0
        LOW_TO_HIGH = 1
    End Enum

#End Region

#Region " Macro "

    ''' <summary>
    ''' Values are fixed explicitly from 0 to 4.
    ''' </summary>
    Public Enum MacroTypes
        BUTTON = 0
        STARTUP = 1
        INACTIVITY = 2
        DIGITAL_IN = 3
        CUSTOM = 4
    End Enum


#End Region

#Region " Search Own "

    ''' <summary>
    ''' No explicit values: AVAILABLE is 0, UPDATING_STATUS 1 and NOT_AVAILABLE 2.
    ''' </summary>
    Public Enum DeviceAvailabilities
        AVAILABLE
        UPDATING_STATUS
        NOT_AVAILABLE
    End Enum

#End Region

#Region " Connection To Device "

    ''' <summary>
    ''' Describes one connection through a CommunicationMethods value, an IP and port, a serial port
    ''' number and a timestamp.
    ''' </summary>
    Public Class Connections

        Private _mac As String
        Private _msk As String

        Public Property ProtocolType As CommunicationMethods
        Public Property IP As String
        Public Property Port As Integer
        Public Property SerialPort As Integer
        Public Property ConnectionTime As DateTime

        ''' <summary>
        ''' Copies the five public properties into a new instance, so the copy can be changed
        ''' without affecting the original; the private fields are not copied.
        ''' </summary>
        Public Function CopyMe() As Connections

            Dim ConToCopy As New Connections
            ConToCopy.IP = IP
            ConToCopy.Port = Port
            ConToCopy.SerialPort = SerialPort
            ConToCopy.ConnectionTime = ConnectionTime
            ConToCopy.ProtocolType = ProtocolType

            Return ConToCopy

        End Function

    End Class

#End Region

#Region " List Drivers "

    ''' <summary>
    ''' A flat record of public fields describing a found device. motherboard and type are Bytes,
    ''' the same types as the parameters of GetTypeByDeviceFactorySettings.
    ''' </summary>
    Public Class DeviceDetail


        Public ip As String
        Public udp_port As String
        Public tcp_port As String
        Public name As String
        Public mac As String
        Public gateway As String
        Public netMask As String
        Public motherboard As Byte
        Public dhcpEnabeld As Boolean
        Public type As Byte
        Public firmwareVersion As String
        Public knetID As Integer
        Public model As String
        Public serialNum As String
        Public buildDate As String

        Public Overrides Function ToString() As String
            Return "[" & ip & "] " & name
        End Function

        ''' <summary>
        ''' Copies each of the fifteen fields by assignment; a field added to the class must also be
        ''' added here, or copies will lose it.
        ''' </summary>
        Public Function CopyMe() As DeviceDetail
            Dim hostToCopy As New DeviceDetail
            hostToCopy.ip = ip
            hostToCopy.udp_port = udp_port
            hostToCopy.tcp_port = tcp_port
            hostToCopy.name = name
            hostToCopy.mac = mac
            hostToCopy.gateway = gateway
            hostToCopy.netMask = netMask
            hostToCopy.motherboard = motherboard
            hostToCopy.type = type
            hostToCopy.firmwareVersion = firmwareVersion
            hostToCopy.dhcpEnabeld = dhcpEnabeld
            hostToCopy.knetID = knetID
            hostToCopy.model = model
            hostToCopy.serialNum = serialNum
            hostToCopy.buildDate = buildDate
            Return hostToCopy
        End Function


    End Class

    ''' <summary>
    ''' Splits the value into a high part and a low byte: 515 (&amp;H203) gives "2.3" and 266 gives
    ''' "1.10".
    ''' </summary>
    Public Function GetFirmwareVersionString(ByVal firmwareVersion As Long) As String
        Return (firmwareVersion \ 256) & "." & (firmwareVersion Mod 256)
    End Function


#End Region

#Region " List Ports "

    ''' <summary>
    ''' Returns the Ports member names grouped in a fixed order: None, IR, RS, RELAY, ETH, INNER,
    ''' then every remaining name in its original order.
    ''' </summary>
    Public Function GetPortNamesSorted() As Array

        ' Enum.GetNames returns names ordered by underlying value, so each group comes out in code
        ' order (RELAY_1 to RELAY_4, for example).
        Dim portNames As String() = [Enum].GetNames(GetType(Ports))
        Dim portNamesList As List(Of String) = New List(Of String)(portNames)
        ' A bound of -1 makes a zero-length array, which each ReDim Preserve grows by one slot.
        Dim portNamesSorted(-1) As String

        Dim i As Integer

        For i = 0 To portNamesList.Count - 1
            If portNamesList(i).StartsWith("None") Then
                ReDim Preserve portNamesSorted(portNamesSorted.Length)
                portNamesSorted(portNamesSorted.Length - 1) = portNamesList(i)
                ' Blanking a taken name keeps later prefix passes and the final catch-all loop
                ' from adding it a second time.
                portNamesList(i) = String.Empty
            End If
        Next

        For k As Integer = 0 To portNamesList.Count - 1
            If portNamesList(k).StartsWith("IR") Then
                ReDim Preserve portNamesSorted(portNamesSorted.Length)
                portNamesSorted(portNamesSorted.Length - 1) = portNamesList(k)
                portNamesList(k) = String.Empty
            End If
        Next

        For m As Integer = 0 To portNamesList.Count - 1
            If portNamesList(m).StartsWith("RS") Then
                ReDim Preserve portNamesSorted(portNamesSorted.Length)
                portNamesSorted(portNamesSorted.Length - 1) = portNamesList(m)
                portNamesList(m) = String.Empty
            End If
        Next

        For o As Integer = 0 To portNamesList.Count - 1
            If portNamesList(o).StartsWith("RELAY") Then
                ReDim Preserve portNamesSorted(portNamesSorted.Length)
                portNamesSorted(portNamesSorted.Length - 1) = portNamesList(o)
                portNamesList(o) = String.Empty
            End If
        Next

        For q As Integer = 0 To portNamesList.Count - 1
            If portNamesList(q).StartsWith("ETH") Then
                ReDim Preserve portNamesSorted(portNamesSorted.Length)
                portNamesSorted(portNamesSorted.Length - 1) = portNamesList(q)
                portNamesList(q) = String.Empty
            End If
        Next
        For q As Integer = 0 To portNamesList.Count - 1
            If portNamesList(q).StartsWith("INNER") Then
                ReDim Preserve portNamesSorted(portNamesSorted.Length)
                portNamesSorted(portNamesSorted.Length - 1) = portNamesList(q)
                portNamesList(q) = String.Empty
            End If
        Next

        ' Picks up every name that no prefix matched, currently SWITCHER, POWER_AMP, KEYPAD_LCD_1,
        ' KEYPAD_LCD_2 and BUTTON_COLOR. A new member that starts with an earlier prefix would
        ' join that group instead.
        For s As Integer = 0 To portNamesList.Count - 1
            If Not String.IsNullOrEmpty(portNamesList(s)) Then
                ReDim Preserve portNamesSorted(portNamesSorted.Length)
                portNamesSorted(portNamesSorted.Length - 1) = portNamesList(s)
                portNamesList(s) = String.Empty
            End If
        Next

        ' Returned as an Array, although the object is a String array.
        Return portNamesSorted
    End Function


#End Region

#Region " List Drivers "

    ''' <summary>
    ''' Holds driver metadata. SerParams is a reference, so copies of this structure share one
    ''' SerialParams object.
    ''' </summary>
    Public Structure DriverFile
        Public Vendor As String
        Public Device As String
        Public Revision As String
        Public RevisionDate As DateTime
        Public SerParams As SerialParams
    End Structure

    ''' <summary>
    ''' Help class for driver tree view
    ''' </summary>
    ''' <remarks></remarks>
    Public Class DriverTreeNode
        ''' <summary>
        ''' Three path levels split from a backslash-separated string; each one is empty when
        ''' absent.
        ''' </summary>
        Public strVendor As String
        Public strDevice As String
        Public strRevision As String
        Public Sub New()
            Me.New("")
        End Sub
        ''' <summary>
        ''' Parts beyond the third are ignored. Example: "VendorA\DeviceB\2" fills all three, while
        ''' "VendorA" fills only the vendor.
        ''' </summary>
        Public Sub New(ByVal str As String)
            Dim vals() As String = Split(str, "\")
            strVendor = String.Empty
            strDevice = String.Empty
            strRevision = String.Empty
            If (vals.Length >= 1) Then strVendor = vals(0)
            If (vals.Length >= 2) Then strDevice = vals(1)
            If (vals.Length >= 3) Then strRevision = vals(2)
        End Sub
        ''' <summary>
        ''' Rebuilds the path with " \ " separators and stops at the first empty level, so an empty
        ''' device hides any revision and an empty vendor gives "".
        ''' </summary>
        Public Overrides Function ToString() As String
            Dim s As String = String.Empty
            If (Not String.IsNullOrEmpty(strVendor)) Then
                s &= strVendor
                If (Not String.IsNullOrEmpty(strDevice)) Then
                    s &= " \ " & strDevice
                    If (Not String.IsNullOrEmpty(strRevision)) Then
                        s &= " \ " & strRevision
                    End If
                End If
            End If
            Return s
        End Function
    End Class

#End Region


End Module
