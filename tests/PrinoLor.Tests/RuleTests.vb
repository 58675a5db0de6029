''' <summary>
''' The rules the form's features rest on: information elements, channels, rates and the sort comparison.
''' </summary>
Public Class RuleTests

    Private Function Bytes(ByVal hex As String) As Byte()
        Return hex.Split({" "c}, StringSplitOptions.RemoveEmptyEntries).Select(Function(b) Convert.ToByte(b, 16)).ToArray
    End Function

    <Fact>
    Public Sub IeParser_HtOperationGivesChannelAndWidth()
        ' Primary 6, secondary below, 40 MHz allowed; MCS 0-7 supported
        Dim n As IeParser.TypeNSettings = IeParser.Parse(Bytes("2D 07 EF 01 17 FF 00 00 00 3D 02 06 07"))
        Assert.Equal(6UI, n.PrimaryChannel)
        Assert.True(n.Is40Mhz)
        Assert.True(n.SecondaryChannelLower)
        Assert.Equal(CUShort(130), n.Rates.Max)

        ' With only the HT operation element, width and secondary side are still read, but there
        ' are no rates.
        n = IeParser.Parse(Bytes("3D 02 24 05"))
        Assert.True(n.Is40Mhz)
        Assert.False(n.SecondaryChannelLower)
        Assert.Empty(n.Rates)

        ' Width bit without a secondary channel offset
        Assert.False(IeParser.Parse(Bytes("3D 02 0B 04")).Is40Mhz)
    End Sub

    <Fact>
    Public Sub IeParser_VhtWidthsAndCapabilities()
        ' The width digit fills the first byte of the C0 element's three-byte body and must come
        ' back as the same enum value. The 3D element sets primary channel 36.
        For width As Integer = 0 To 3
            Dim ac As IeParser.TypeACSettings = IeParser.ParseAC(Bytes("3D 02 24 07 C0 03 0" & width & " 2A 00"))
            Assert.Equal(CType(width, IeParser.TypeACSettings.VHTOperations.VHTChannelWidth), ac.Operations.ChannelWidth)
            Assert.Equal(36UI, ac.PrimaryChannel)
            Assert.True(ac.SecondaryChannelLower)
        Next

        ' The receive field reads 63 23, little-endian 0x2363, and is expected as 0x363, so only
        ' its low 13 bits count. The transmit field, 63 03, is already 0x363.
        Dim caps As IeParser.TypeACSettings.VHTCapabilities =
            IeParser.ParseAC(Bytes("BF 0C 04 00 00 00 FA FF 63 23 FA FF 63 03")).Capabilities
        Assert.True(caps.Supports160Mhz)
        Assert.False(caps.Supports80Plus80Mhz)
        Assert.Equal(CUShort(&H363), caps.MaxReceiveRate)
        Assert.Equal(CUShort(&H363), caps.MaxTransmitRate)
        ' A first capability byte of 08 alone gives 80+80 MHz support.
        Assert.True(IeParser.ParseAC(Bytes("BF 0C 08 00 00 00 00 00 00 00 00 00 00 00")).Capabilities.Supports80Plus80Mhz)
    End Sub

    <Fact>
    Public Sub IeParser_WpsNamesAndOtherVendorElements()
        ' Manufacturer "TP", Model Name "C7" with a trailing NUL, Device Name cut short
        Dim info As IeParser.VendorInfo = IeParser.ParseVendorInfo(Bytes("DD 04 00 50 F2 02 DD 16 00 50 F2 04 10 21 00 02 54 50 10 23 00 03 43 37 00 10 11 00 09 41"))
        ' The first vendor element has type 02 after the same OUI and is passed over, so all three
        ' names come from the second element.
        Assert.Equal("TP", info.Brand)
        Assert.Equal("C7", info.Model)
        Assert.Equal("", info.Name)
    End Sub

    <Fact>
    Public Sub IeParser_MissingShortOrTruncatedElementsGiveNothing()
        ' Each case gives Nothing: no bytes at all, an HT operation element shorter than its fixed
        ' fields, and an element whose declared length runs past the end.
        Assert.Null(IeParser.Parse(Nothing))
        Assert.Null(IeParser.Parse(Bytes("3D 01 06")))
        Assert.Null(IeParser.Parse(Bytes("DD 01 00 3D 05 06 07")))
        ' With no VHT element, ParseAC gives Nothing even when an HT operation element is present.
        Assert.Null(IeParser.ParseAC(Bytes("3D 02 24 05")))

        ' A capabilities element only four bytes long gives no Capabilities, yet the operation
        ' element after it is still read, and width 1 is Eighty.
        Dim ac As IeParser.TypeACSettings = IeParser.ParseAC(Bytes("BF 04 00 00 00 00 C0 01 01"))
        Assert.Null(ac.Capabilities)
        Assert.Equal(IeParser.TypeACSettings.VHTOperations.VHTChannelWidth.Eighty, ac.Operations.ChannelWidth)
        ' A complete capabilities element with no operation element leaves Operations as Nothing.
        Assert.Null(IeParser.ParseAC(Bytes("BF 0C 00 00 00 00 00 00 00 00 00 00 00 00")).Operations)

        ' A WPS header with no attributes gives three empty strings rather than Nothing.
        Dim info As IeParser.VendorInfo = IeParser.ParseVendorInfo(Bytes("DD 03 00 50 F2"))
        Assert.Equal({"", "", ""}, {info.Brand, info.Model, info.Name})
    End Sub

    <Fact>
    Public Sub CenterFrequencyToChannel_BothBandsAndUnknown()
        ' Input is in kHz. 2484000 is channel 14 off the 5 MHz step, and 2477000 is no channel
        ' centre, so it gives 0.
        Assert.Equal(1, CenterFrequencyToChannel(2412000))
        Assert.Equal(13, CenterFrequencyToChannel(2472000))
        Assert.Equal(14, CenterFrequencyToChannel(2484000))
        Assert.Equal(36, CenterFrequencyToChannel(5180000))
        Assert.Equal(165, CenterFrequencyToChannel(5825000))
        Assert.Equal(0, CenterFrequencyToChannel(2477000))
    End Sub

    <Fact>
    Public Sub FindMaxRate_IgnoresBasicRateBitAndGivesMinusOneForNone()
        ' 1, 2 and 11 Mbps basic (top bit), 6 and 54 Mbps
        Assert.Equal(54.0F, FindMaxRate({&H8002US, &H8004US, &H8016US, 12US, 108US}))
        ' The top bit is stripped first: &H8016 leaves 22 units of 500 kbit/s, which is 11 Mbps.
        Assert.Equal(11.0F, FindMaxRate({&H8002US, &H8016US}))
        ' Both an empty rate list and Nothing give -1.
        Assert.Equal(-1.0F, FindMaxRate({}))
        Assert.Equal(-1.0F, FindMaxRate(Nothing))
    End Sub

    <Fact>
    Public Sub CompareStrings_AlsoNumerics_NumbersTextAndMixed()
        ' The numbers are compared as numbers, so 9 comes before 10 even though "9" sorts after
        ' "10" as text.
        Assert.True(CompareStrings_AlsoNumerics("9 dB", "10 dB") < 0)
        Assert.True(CompareStrings_AlsoNumerics("-80", "-50") < 0)
        ' Equal numbers fall back to text
        Assert.True(CompareStrings_AlsoNumerics("6 + 2", "6") > 0)
        Assert.True(CompareStrings_AlsoNumerics("Beta", "Alpha") > 0)
        ' A number against text compares as text, where Val would read the text as 0
        Assert.True(CompareStrings_AlsoNumerics("9", "A10") < 0)
        ' Nothing and an empty string compare as equal.
        Assert.Equal(0, CompareStrings_AlsoNumerics(Nothing, ""))
    End Sub

End Class
