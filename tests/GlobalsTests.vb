''' <summary>
''' Checks the shared helpers by example: device types from two factory bytes, device properties and
''' button index maps, byte-array text and comparison, colour shifts clamped to 0–255, address and
''' port parsing, serial parameters and port groups, and driver and parameter text. Each test feeds
''' fixed inputs and compares them with literal expected values, so the worked numbers below come
''' from the assertions themselves. Only the last test draws: it renders through Drawn and compares
''' bitmaps pixel by pixel with SamePixels.
''' </summary>
Public Class GlobalsTests

    <Fact>
    Public Sub FactorySettingsNameTheDeviceType()
        ' Keys are the two factory bytes. A second byte not listed for its first byte gives
        ' UNKNOWN, as for 24 under 1, 16 under 4, and 0 and 9 under 5.
        Dim cases As New Dictionary(Of Integer(), DeviceTypes) From {
            {{1, 0}, DeviceTypes.RC6IR}, {{1, 2}, DeviceTypes.RC8IR}, {{1, 10}, DeviceTypes.RC8IRE}, {{1, 16}, DeviceTypes.RC6IRP},
            {{1, 24}, DeviceTypes.UNKNOWN},
            {{2, 0}, DeviceTypes.VP23RC},
            {{3, 0}, DeviceTypes.RC600}, {{3, 2}, DeviceTypes.RC800}, {{3, 4}, DeviceTypes.RC600IR}, {{3, 6}, DeviceTypes.RC800IR},
            {{4, 0}, DeviceTypes.RC22}, {{4, 2}, DeviceTypes.RC62}, {{4, 8}, DeviceTypes.RC24}, {{4, 30}, DeviceTypes.RC84E},
            {{4, 16}, DeviceTypes.UNKNOWN},
            {{5, 1}, DeviceTypes.RC7B}, {{5, 2}, DeviceTypes.RC7RL}, {{5, 3}, DeviceTypes.RC7LC},
            {{5, 0}, DeviceTypes.UNKNOWN}, {{5, 9}, DeviceTypes.UNKNOWN},
            {{7, 123}, DeviceTypes.RC6x}, {{7, 5}, DeviceTypes.UNKNOWN}}
        For Each c As KeyValuePair(Of Integer(), DeviceTypes) In cases
            Assert.Equal(c.Value, GetTypeByDeviceFactorySettings(CByte(c.Key(0)), CByte(c.Key(1))))
        Next
    End Sub

    ' Name, family, buttons, ports IR / RS232 / RS485 / Ethernet / relay, layout area and size.
    <Fact>
    Public Sub DevicePropertiesDescribeEachModel()
        ' The last two fields use the framework's Rectangle and Size text, hence the two different
        ' brace styles.
        Dim models As New Dictionary(Of DeviceTypes, String) From {
            {DeviceTypes.RC84, "RC-84 RC84 25 4 2 1 5 2 {X=0,Y=0,Width=385,Height=195} {Width=465, Height=335}"},
            {DeviceTypes.RC8IR, "RC-8IR RC8 8 3 2 1 5 2 {X=0,Y=0,Width=125,Height=195} {Width=225, Height=335}"},
            {DeviceTypes.VP23RC, "VP-23RC VP23RC 24 3 2 1 5 4 {X=0,Y=0,Width=655,Height=125} {Width=815, Height=225}"},
            {DeviceTypes.RC7B, "RC-7B RC7 7 2 2 1 0 0 {X=0,Y=0,Width=125,Height=185} {Width=225, Height=325}"}}
        For Each m As KeyValuePair(Of DeviceTypes, String) In models
            Dim d As New DeviceProperties(m.Key)
            Assert.Equal(m.Value, String.Join(" ", d.Name, d.Family, d.ButtonsCount, d.PortsCountIR, d.PortsCountRS232,
                                               d.PortsCountRS485, d.PortsCountEthernet, d.PortsCountRelay, d.GUI.ControlsArea, d.GUI.Dimensions))
        Next

        Dim rc84 As New DeviceProperties(DeviceTypes.RC84)
        Assert.Equal(25, rc84.GUI.Buttons.Count)
        ' Visual and logical indexes are not a plain identity: visual 30 maps to 0 while 41 maps
        ' to itself, and logical 26 maps to visual 0.
        Assert.Equal(25, CInt(rc84.GetIndexLogicalByVisual(25)))
        Assert.Equal(0, CInt(rc84.GetIndexLogicalByVisual(30)))
        Assert.Equal(41, CInt(rc84.GetIndexLogicalByVisual(41)))
        Assert.Equal(25, CInt(rc84.GetIndexVisualByLogical(25)))
        Assert.Equal(0, CInt(rc84.GetIndexVisualByLogical(26)))
        Assert.Equal(0, CInt(rc84.GetIndexVisualByLogical(0)))

        ' RC64 comes out as unknown in name, type and layout, yet it still counts 8 buttons and
        ' has no GUI buttons.
        Dim unknown As New DeviceProperties(DeviceTypes.RC64)
        Assert.Equal("*UNKNOWN DEVICE*", unknown.Name)
        Assert.Equal(DeviceTypes.UNKNOWN, unknown.Type)
        Assert.Equal(DeviceLayouts.UNKNOWN, unknown.Layout)
        Assert.Equal(8, unknown.ButtonsCount)
        Assert.Empty(unknown.GUI.Buttons)
    End Sub

    <Fact>
    Public Sub BytesAreShownAndCompared()
        ' Printable runs are quoted and other bytes are written as hex; the quote byte 34 is
        ' written as hex, so 65, 34, 66 gives three parts.
        Assert.Equal("0x02,""AB"",0x0D", BytesVectorToMix({2, 65, 66, 13}))
        Assert.Equal("""A"",0x22,""B""", BytesVectorToMix({65, 34, 66}))
        Assert.Equal("", BytesVectorToMix({}))
        Assert.Null(BytesVectorToMix(Nothing))
        Assert.Equal("0x01,0xFF", BytesVectorToHex({1, 255}))
        Assert.Null(BytesVectorToHex(Nothing))
        Assert.Equal("1,255", BytesVectorToDecimal({1, 255}))
        Assert.Null(BytesVectorToDecimal(Nothing))

        ' Nothing equals only Nothing; an empty array is not Nothing.
        Assert.True(CompareByteVectors(Nothing, Nothing))
        Assert.False(CompareByteVectors(Nothing, New Byte() {}))
        Assert.False(CompareByteVectors(New Byte() {1, 2}, New Byte() {1}))
        Assert.False(CompareByteVectors(New Byte() {1, 2}, New Byte() {1, 3}))
        Assert.True(CompareByteVectors(New Byte() {1, 2}, New Byte() {1, 2}))
    End Sub

    <Fact>
    Public Sub ColoursAreShiftedAndClamped()
        Dim c As Color = Color.FromArgb(200, 100, 50)
        ' PCT multiplies each channel and clamps the result: 200×1.5 is 300, clamped to 255, then
        ' 150 and 75. A factor of -1 clamps all three channels to 0.
        Assert.Equal(Color.FromArgb(255, 150, 75), GetColorRelativePCT(c, 1.5))
        Assert.Equal(Color.FromArgb(0, 0, 0), GetColorRelativePCT(c, -1))
        ' ABS adds to each channel: 250-20 is 230 and 10-20 clamps to 0; adding 10 to 250 clamps
        ' at 255.
        Assert.Equal(Color.FromArgb(230, 0, 0), GetColorRelativeABS(Color.FromArgb(250, 10, 0), -20))
        Assert.Equal(Color.FromArgb(255, 20, 10), GetColorRelativeABS(Color.FromArgb(250, 10, 0), 10))

        c = Color.FromArgb(200, 100, 0)
        ' Saturation moves each channel away from the mean, here (200+100+0)/3 = 100, by the
        ' factor: 100+100×0.5 = 150 and 100-100×0.5 = 50. Factor 0 gives grey 100, and factor 3
        ' clamps to 255 and 0.
        Assert.Equal(Color.FromArgb(150, 100, 50), GetColorRelativeSaturation(c, 0.5))
        Assert.Equal(Color.FromArgb(100, 100, 100), GetColorRelativeSaturation(c, 0))
        Assert.Equal(Color.FromArgb(255, 100, 0), GetColorRelativeSaturation(c, 3))
        ' SaturationMax keeps the top channel at 200 and raises the others to 133 and 67; black
        ' stays black.
        Assert.Equal(Color.FromArgb(200, 133, 67), GetColorRelativeSaturationMax(c, 0.5))
        Assert.Equal(Color.FromArgb(0, 0, 0), GetColorRelativeSaturationMax(Color.FromArgb(0, 0, 0), 0.5))
    End Sub

    <Fact>
    Public Sub AddressesAndPortsFromAndToText()
        ' MAC text is hex octets split by dots. Fewer than six are padded with 00, a seventh is
        ' dropped, and non-hex text throws FormatException.
        Assert.Equal("00.1A.2B.3C.4D.5E", New MACAddress("00.1A.2B.3C.4D.5E").ToString())
        Assert.Equal("01.02.00.00.00.00", New MACAddress("1.2").ToString())
        Assert.Equal("0A.0B.0C.0D.0E.0F", New MACAddress("A.B.C.D.E.F.10").ToString())
        Assert.Throws(Of FormatException)(Function() New MACAddress("GG"))
        ' IP text keeps four parts and drops a fifth; empty text gives all zeros, and a part over
        ' 255 overflows the byte with OverflowException.
        Assert.Equal("10.0.1.2", New Globals.IPAddress("10.0.1.2").ToString())
        Assert.Equal("1.2.3.4", New Globals.IPAddress("1.2.3.4.5").ToString())
        Assert.Equal("0.0.0.0", New Globals.IPAddress("").ToString())
        Assert.Throws(Of OverflowException)(Function() New Globals.IPAddress("300.1.1.1"))

        Dim eth As New EthernetPort("10.0.1.2", 5000)
        ' Index 4 is past D and gives 0, as does octet A of a three-part or default address.
        Assert.Equal({10, 0, 1, 2}, {eth.GetRangeA(), eth.GetRangeB(), eth.GetRangeC(), eth.GetRangeD()})
        Assert.Equal(0, eth.GetRangeX(4))
        Assert.Equal(0, New EthernetPort("1.2.3", 0).GetRangeA())
        Assert.Equal(0, New EthernetPort().GetRangeA())
        Assert.Equal("10.0.1.2:5000", eth.ToString())
        ' Empty needs both an all-zero address and port 0; setting either one makes it not empty.
        Assert.False(eth.IsEmpty())
        Assert.True(New EthernetPort().IsEmpty())
        Assert.True(New EthernetPort("0.0.0.0", 0).IsEmpty())
        Assert.False(New EthernetPort("0.0.0.0", 5).IsEmpty())
        Assert.False(New EthernetPort("1.2.3.4", 0).IsEmpty())
    End Sub

    <Fact>
    Public Sub SerialParametersAndPortLists()
        Dim p As New SerialParams()
        ' The default is 9600 baud, 8 data bits, no parity and 1 stop bit. Nine data bits with odd
        ' parity is still supported; nine with even parity and 2 stop bits is not, and neither is
        ' 7 data bits.
        Assert.Equal("9600,8,N,1", p.ToString())
        Assert.True(p.IsSuppported())
        p.Parity = SerialParities.Odd
        p.DataBits = 9
        Assert.Equal("9600,9,O,1", p.ToString())
        Assert.True(p.IsSuppported())
        p.Parity = SerialParities.Even
        p.StopBits = 2
        Assert.Equal("9600,9,E,2", p.ToString())
        Assert.False(p.IsSuppported())
        Assert.False(New SerialParams() With {.DataBits = 7}.IsSuppported())

        ' The expected order is not alphabetical, so GetPortNamesSorted orders by something other
        ' than the name.
        Assert.Equal(Split("None IR_1 IR_2 IR_3 IR_4 RS232_1 RS232_2 RS485 RELAY_1 RELAY_2 RELAY_3 RELAY_4 ETH_1 ETH_2 ETH_3 ETH_4 ETH_5 " &
                           "INNER_1 SWITCHER POWER_AMP KEYPAD_LCD_1 KEYPAD_LCD_2 BUTTON_COLOR"), GetPortNamesSorted())

        Dim serialGroup As PortGroup = GetPortGroup(PortTypes.SERIAL)
        ' A group gives its base value and port count; a type not in the list gives zero for both.
        Assert.Equal({16, 3}, {serialGroup.baseValue, serialGroup.portCount})
        Dim irGroup As PortGroup = GetPortGroup(PortTypes.IR)
        Assert.Equal({64, 3}, {irGroup.baseValue, irGroup.portCount})
        Dim notListed As PortGroup = GetPortGroup(PortTypes.GENERIC)
        Assert.Equal({0, 0}, {notListed.baseValue, notListed.portCount})
    End Sub

    <Fact>
    Public Sub DriversFirmwareParamsAndModesToText()
        ' Parts are joined with " \ ". An empty second part shows only the first part, and a
        ' fourth part is dropped, leaving the third as strRevision.
        Assert.Equal("V \ D \ R", New DriverTreeNode("V\D\R").ToString())
        Assert.Equal("V", New DriverTreeNode("V\\R").ToString())
        Assert.Equal("R", New DriverTreeNode("V\D\R\X").strRevision)
        Assert.Equal("", New DriverTreeNode().ToString())
        ' 258 is 1×256+2, so the high byte gives the 1 and the low byte gives the 2.
        Assert.Equal("1.2", GetFirmwareVersionString(258))

        Dim param As New Param()
        ' Before Init, GetValue(0) gives "False". Init(2) makes slots 0 to 2, an unset slot reads
        ' "", and index 3 throws.
        Assert.Equal("False", param.GetValue(0))
        param.Init(2)
        param.SetValueName("Baud", 2)
        param.SetValue("9600", 2)
        param.SetByteValue(7, 2)
        Assert.Equal({"Baud", "9600", "7"}, {param.GetValueName(2), param.GetValue(2), param.GetByteValue(2)})
        Assert.Equal("", param.GetValue(0))
        Assert.Throws(Of IndexOutOfRangeException)(Function() param.GetValue(3))

        ' There is one text per ButtonModes value in declaration order, the first of them empty;
        ' MACRO_TOGGLE_STATES carries value 3.
        Assert.Equal({"", "Activate on Release (default)", "Activate while Pressed", "Toggle 1-2-3-4", "Toggle Press-Release", "Disabled"},
                     [Enum].GetValues(GetType(ButtonModes)).Cast(Of ButtonModes)().Select(Function(m) New ButtonModeOption(m).ToString()))
        Assert.Equal(3, New ButtonModeOption(ButtonModes.MACRO_TOGGLE_STATES).Value)
    End Sub

    Private Shared Function Drawn(ByVal text As String, ByVal maxLines As Integer) As Bitmap
        ' The label and the bitmap are both 60 by 90, so SamePixels can compare any two drawings.
        Dim label As New LabelForButton With {.Text = text, .MaxLines = maxLines, .Size = New Size(60, 90)}
        Dim bmp As New Bitmap(60, 90)
        label.DrawToBitmap(bmp, New Rectangle(0, 0, 60, 90))
        Return bmp
    End Function

    ''' <summary>
    ''' Takes the size from a alone; every caller passes two 60 by 90 bitmaps.
    ''' </summary>
    Private Shared Function SamePixels(ByVal a As Bitmap, ByVal b As Bitmap) As Boolean
        For x As Integer = 0 To a.Width - 1
            For y As Integer = 0 To a.Height - 1
                If (a.GetPixel(x, y) <> b.GetPixel(x, y)) Then Return False
            Next
        Next
        Return True
    End Function

    <Fact>
    Public Sub LabelForButtonDrawsAtMostMaxLinesOfText()
        Dim threeLines As Bitmap = Drawn("A" & vbCrLf & "B" & vbCrLf & "C", 3)
        ' With MaxLines 3 the blank line is not drawn as a gap and D is not drawn at all, so the
        ' result matches the three plain lines. With 4 lines allowed, D shows and the pixels
        ' differ.
        Assert.True(SamePixels(threeLines, Drawn("A" & vbCrLf & vbCrLf & "B" & vbCrLf & "C" & vbCrLf & "D", 3)))
        Assert.False(SamePixels(threeLines, Drawn("A" & vbCrLf & "B" & vbCrLf & "C" & vbCrLf & "D", 4)))
    End Sub

End Class
