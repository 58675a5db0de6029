' IeParser: reads 802.11 information elements (HT, VHT and WPS vendor data) from a BSS entry.

Friend Class IeParser

#Region "============================================================= Element Ids"

    ''' <summary>
    ''' Ids of the elements read below; Elements compares them with each element's first byte.
    ''' </summary>
    Private Const ID_HT_CAPABILITIES As Byte = 45
    Private Const ID_HT_OPERATION As Byte = 61
    Private Const ID_VHT_CAPABILITIES As Byte = 191
    Private Const ID_VHT_OPERATION As Byte = 192
    Private Const ID_VENDOR_SPECIFIC As Byte = 221

#End Region

#Region "============================================================= Result Classes"

    ' 802.11 n settings
    Friend Class TypeNSettings
        ''' <summary>
        ''' Copied from the first byte of the HT Operation data by ReadHTOperation.
        ''' </summary>
        Public PrimaryChannel As UInteger
        Public Is40Mhz As Boolean
        Public SecondaryChannelLower As Boolean
        ' Rates of the supported MCS, 20 MHz long GI, in 500 kbit/s units
        Public Rates As UShort() = {}
    End Class

    ' 802.11 ac settings
    Friend Class TypeACSettings
        Public PrimaryChannel As UInteger
        Public SecondaryChannelLower As Boolean
        ''' <summary>
        ''' Stays Nothing when the VHT Capabilities element is missing or shorter than 12 bytes;
        ''' Operations likewise stays Nothing without a VHT Operation element of at least one byte.
        ''' </summary>
        Public Capabilities As VHTCapabilities
        Public Operations As VHTOperations

        Friend Class VHTCapabilities
            Public Supports160Mhz As Boolean
            Public Supports80Plus80Mhz As Boolean
            ' Highest long GI data rates, Mbps
            Public MaxReceiveRate As UShort
            Public MaxTransmitRate As UShort
        End Class

        Friend Class VHTOperations
            Public ChannelWidth As VHTChannelWidth

            Friend Enum VHTChannelWidth
                TwentyOrForty = 0
                Eighty = 1
                OneSixty = 2
                EightyPlusEighty = 3
            End Enum
        End Class
    End Class

    ' Router data from WPS
    Friend Class VendorInfo
        Public Brand As String = ""
        Public Model As String = ""
        Public Name As String = ""
    End Class

#End Region

#Region "============================================================= Public Parsers"

    ' HT settings, Nothing without a usable HT Operation element
    Friend Shared Function Parse(ByVal IEs As Byte()) As TypeNSettings
        ' At least 2 bytes are needed because ReadHTOperation and the width test read op(0) and
        ' op(1); a missing or shorter element makes the whole result Nothing, even when HT
        ' Capabilities is present.
        Dim op As Byte() = FindElement(IEs, ID_HT_OPERATION, 2)
        If op Is Nothing Then Return Nothing

        Dim n As New TypeNSettings
        ReadHTOperation(op, n.PrimaryChannel, n.SecondaryChannelLower)
        ' The low two bits of the second byte give the secondary channel offset and bit 2 the
        ' width flag. Example: &H07 gives offset 3 with the flag set, so Is40Mhz and
        ' SecondaryChannelLower are both True; &H05 gives 40 MHz with the secondary above; &H03
        ' has no flag, so Is40Mhz stays False while lower is still True.
        Dim offset As Integer = op(1) And &H3
        n.Is40Mhz = (op(1) And &H4) <> 0 AndAlso (offset = 1 OrElse offset = 3)

        ' Rx MCS bitmask starts after capability info (2) and A-MPDU parameters (1)
        Dim cap As Byte() = FindElement(IEs, ID_HT_CAPABILITIES, 7)
        If cap IsNot Nothing Then
            ' Indexed by mcs Mod 8 and multiplied by the group number mcs \ 8 + 1.
            Dim perStream As UShort() = {13, 26, 39, 52, 78, 104, 117, 130}
            Dim rates As New List(Of UShort)
            For mcs As Integer = 0 To 31
                ' MCS 0-31 map to the bits of bytes 3 to 6, eight per byte, and the minimum length
                ' of 7 keeps byte 6 inside the array. Example: MCS 9 is bit 1 of cap(4), so it
                ' adds perStream(1) * 2 = 52.
                If (cap(3 + mcs \ 8) And (1 << (mcs Mod 8))) <> 0 Then
                    rates.Add(CUShort(perStream(mcs Mod 8) * (mcs \ 8 + 1)))
                End If
            Next
            ' Without a usable HT Capabilities element Rates keeps its empty default array.
            n.Rates = rates.ToArray()
        End If
        Return n
    End Function

    ' VHT settings, Nothing without VHT elements
    Friend Shared Function ParseAC(ByVal IEs As Byte()) As TypeACSettings
        ' Either VHT element alone is enough to return an object, so Capabilities or Operations
        ' can still be Nothing in the result.
        If Not HasElement(IEs, ID_VHT_CAPABILITIES) AndAlso Not HasElement(IEs, ID_VHT_OPERATION) Then Return Nothing

        Dim ac As New TypeACSettings
        ' Channel and secondary side come from the HT Operation element, as in Parse; without it
        ' they stay 0 and False.
        Dim op As Byte() = FindElement(IEs, ID_HT_OPERATION, 2)
        If op IsNot Nothing Then ReadHTOperation(op, ac.PrimaryChannel, ac.SecondaryChannelLower)

        Dim cap As Byte() = FindElement(IEs, ID_VHT_CAPABILITIES, 12)
        If cap IsNot Nothing Then
            ac.Capabilities = New TypeACSettings.VHTCapabilities
            ' Bits 2-3 of the first byte: 1 sets only Supports160Mhz, 2 sets both flags, 0 and 3
            ' set neither.
            Dim widthSet As Integer = (cap(0) >> 2) And &H3
            ac.Capabilities.Supports160Mhz = (widthSet = 1 OrElse widthSet = 2)
            ac.Capabilities.Supports80Plus80Mhz = (widthSet = 2)
            ' Bytes 6-7 and 10-11 are read low byte first and keep their low 13 bits. Example:
            ' &H3C, &H03 give &H033C = 828.
            ac.Capabilities.MaxReceiveRate = CUShort(ReadUInt16LE(cap, 6) And &H1FFF)
            ac.Capabilities.MaxTransmitRate = CUShort(ReadUInt16LE(cap, 10) And &H1FFF)
        End If

        Dim vop As Byte() = FindElement(IEs, ID_VHT_OPERATION, 1)
        If vop IsNot Nothing Then
            ac.Operations = New TypeACSettings.VHTOperations
            ' The first byte is cast straight to VHTChannelWidth.
            ac.Operations.ChannelWidth = CType(vop(0), TypeACSettings.VHTOperations.VHTChannelWidth)
        End If
        Return ac
    End Function

    ' Brand, model and name from the WPS element, "" when absent
    Friend Shared Function ParseVendorInfo(ByVal IEs As Byte()) As VendorInfo
        Dim info As New VendorInfo
        ' Elements come in order, so a later WPS element overwrites values set by an earlier one.
        For Each data As Byte() In Elements(IEs, ID_VENDOR_SPECIFIC)
            ' WPS: OUI 00-50-F2, type 4
            If data.Length < 4 OrElse data(0) <> &H0 OrElse data(1) <> &H50 OrElse data(2) <> &HF2 OrElse data(3) <> 4 Then Continue For
            Dim pos As Integer = 4
            ' Each attribute has a two-byte type and a two-byte length, high byte first. A full
            ' header is needed to go on; an attribute whose data runs past the element ends that
            ' element's scan and keeps the values already read.
            While pos + 4 <= data.Length
                Dim attrType As Integer = (CInt(data(pos)) << 8) Or data(pos + 1)
                Dim attrLen As Integer = (CInt(data(pos + 2)) << 8) Or data(pos + 3)
                pos += 4
                If pos + attrLen > data.Length Then Exit While
                ' Every attribute is decoded, but only the three types below are kept; trailing
                ' NUL characters are cut off.
                Dim text As String = System.Text.Encoding.UTF8.GetString(data, pos, attrLen).TrimEnd(ChrW(0))
                Select Case attrType
                    Case &H1021 : info.Brand = text
                    Case &H1023 : info.Model = text
                    Case &H1011 : info.Name = text
                End Select
                pos += attrLen
            End While
        Next
        Return info
    End Function

#End Region

#Region "============================================================= Helpers"

    ' Data of every complete element with the given id
    Private Shared Iterator Function Elements(ByVal IEs As Byte(), ByVal id As Byte) As IEnumerable(Of Byte())
        ' Iteration is lazy, and each new loop over the result walks the bytes again from the
        ' start; Nothing gives no elements.
        If IEs Is Nothing Then Return
        Dim pos As Integer = 0
        While pos + 2 <= IEs.Length
            ' Each element is an id byte, a length byte (0-255) and that many data bytes. A
            ' truncated element ends the scan, so no element after it is returned.
            Dim len As Integer = IEs(pos + 1)
            ' Truncated element: stop here
            If pos + 2 + len > IEs.Length Then Return
            If IEs(pos) = id Then
                ' Each match is a fresh copy; a zero length gives an empty array, not Nothing.
                Dim data(len - 1) As Byte
                Array.Copy(IEs, pos + 2, data, 0, len)
                Yield data
            End If
            pos += 2 + len
        End While
    End Function

    ' Data of the first element with the given id, Nothing when missing or shorter than minLength
    Private Shared Function FindElement(ByVal IEs As Byte(), ByVal id As Byte, ByVal minLength As Integer) As Byte()
        ' Only the first element with the id is checked: if it is too short the result is Nothing
        ' even when a later one is long enough.
        Dim data As Byte() = Elements(IEs, id).FirstOrDefault()
        If data Is Nothing OrElse data.Length < minLength Then Return Nothing
        Return data
    End Function

    Private Shared Function HasElement(ByVal IEs As Byte(), ByVal id As Byte) As Boolean
        Return Elements(IEs, id).Any()
    End Function

    ' Primary channel and secondary channel side from HT Operation data
    Private Shared Sub ReadHTOperation(ByVal op As Byte(), ByRef primary As UInteger, ByRef lower As Boolean)
        primary = op(0)
        ' Only offset 3 in the low two bits of the second byte gives True; 0, 1 and 2 give False.
        lower = (op(1) And &H3) = 3
    End Sub

    Private Shared Function ReadUInt16LE(ByVal data As Byte(), ByVal pos As Integer) As Integer
        ' Low byte first; pos + 1 must lie inside data, which ParseAC ensures through
        ' FindElement's minimum length of 12.
        Return data(pos) Or (CInt(data(pos + 1)) << 8)
    End Function

#End Region

End Class
