Module Module_Utils

#Region "============================================================= Declarations"

    ''' <summary>
    ''' False while the form applies its settings, so the control handlers do not react or re-save.
    ''' </summary>
    Friend EventsAreEnabled As Boolean

#End Region

#Region "============================================================= Application and forms"

    Friend Function AppTitleAndVersion(ByVal WithBuildAndRevision As Boolean) As String
        Dim v As Version = My.Application.Info.Version
        Dim s As String = My.Application.Info.Title & " - V" & v.Major.ToString & "." & v.Minor.ToString
        If WithBuildAndRevision Then s &= "." & v.Build.ToString & "." & v.Revision.ToString
        Return s
    End Function

    ''' <summary>
    ''' Moves a form that leaves the screen's working area back onto it.
    ''' </summary>
    Friend Sub LimitFormPosition(ByVal f As Form)
        Dim wa As Rectangle = Screen.GetWorkingArea(f)
        If f.Right > wa.Right Then f.Left = wa.Right - f.Width
        If f.Bottom > wa.Bottom Then f.Top = wa.Bottom - f.Height
        If f.Left < wa.Left Then f.Left = wa.Left
        If f.Top < wa.Top Then f.Top = wa.Top
    End Sub

    ''' <summary>
    ''' Opens the file with its program and waits for that program to exit.
    ''' </summary>
    Friend Sub ProcessStartAndWait(ByVal FileName As String)
        Dim p As Process = Process.Start(FileName)
        If p IsNot Nothing Then p.WaitForExit()
    End Sub

#End Region

#Region "============================================================= Strings and numbers"

    ''' <summary>
    ''' Two strings that both start with a number compare by that number, then as text. Others
    ''' compare as text.
    ''' </summary>
    Friend Function CompareStrings_AlsoNumerics(ByVal s1 As String, ByVal s2 As String) As Integer
        If s1 Is Nothing Then s1 = ""
        If s2 Is Nothing Then s2 = ""
        If StartsWithNumber(s1) AndAlso StartsWithNumber(s2) Then
            Dim result As Integer = Val(s1).CompareTo(Val(s2))
            If result <> 0 Then Return result
        End If
        Return String.Compare(s1, s2)
    End Function

    Private Function StartsWithNumber(ByVal s As String) As Boolean
        s = s.TrimStart
        Return s Like "#*" OrElse s Like "[-.]#*"
    End Function

#End Region

#Region "============================================================= WiFi values"

    ''' <summary>
    ''' The highest rate in Mbps, from rates in 500 kbit/s units whose top bit marks a basic rate.
    ''' Returns -1 when there is none.
    ''' </summary>
    Friend Function FindMaxRate(ByVal rates As UShort()) As Single
        Dim max As Single = -1
        If rates Is Nothing Then Return max
        For Each r As UShort In rates
            Dim mbps As Single = (r And &H7FFF) / 2.0F
            If mbps > max Then max = mbps
        Next
        Return max
    End Function

    ''' <summary>
    ''' 2412 - 2472 MHz give channels 1 - 13, 2484 gives 14, 5 GHz gives (MHz - 5000) / 5.
    ''' Returns 0 for other frequencies.
    ''' </summary>
    Friend Function CenterFrequencyToChannel(ByVal kHz As UInteger) As Integer
        Dim MHz As Integer = CInt(kHz \ 1000)
        If MHz >= 2412 AndAlso MHz <= 2472 Then Return (MHz - 2407) \ 5
        If MHz = 2484 Then Return 14
        If MHz > 5000 AndAlso MHz < 6000 Then Return (MHz - 5000) \ 5
        Return 0
    End Function

    Friend Function PHY_ToString(ByVal phy As NativeWifi.Wlan.Dot11PhyType) As String
        Select Case phy
            Case NativeWifi.Wlan.Dot11PhyType.HRDSSS : Return "802.11b"
            Case NativeWifi.Wlan.Dot11PhyType.ERP : Return "802.11g"
            Case NativeWifi.Wlan.Dot11PhyType.OFDM : Return "802.11a"
            Case NativeWifi.Wlan.Dot11PhyType.HT : Return "802.11n"
            Case NativeWifi.Wlan.Dot11PhyType.VHT : Return "802.11ac"
            Case Else : Return phy.ToString
        End Select
    End Function

    ''' <summary>
    ''' "XX-XX-XX-XX-XX-XX", as GetRandomMac writes them.
    ''' </summary>
    Friend Function ByteArrayToMacAddress(ByVal bytes As Byte()) As String
        Return BitConverter.ToString(bytes)
    End Function

    ''' <summary>
    ''' The vendor of the MAC's first three bytes, from IEEE's "XX-XX-XX   (hex)  Vendor" lines.
    ''' Returns "" when unknown.
    ''' </summary>
    Friend Function GetVendorFromFileOui(ByVal mac As String) As String
        Dim FilePath As String = Application.StartupPath & "\VendorsFiles\oui.txt"
        If mac Is Nothing OrElse mac.Length < 8 OrElse Not IO.File.Exists(FilePath) Then Return ""
        Dim prefix As String = mac.Substring(0, 8).ToUpper
        For Each line As String In IO.File.ReadLines(FilePath)
            If line.StartsWith(prefix) AndAlso line.Contains("(hex)") Then
                Return line.Substring(line.IndexOf("(hex)") + 5).Trim
            End If
        Next
        Return ""
    End Function

    Friend Function GetStringForSSID(ByVal ssid As NativeWifi.Wlan.Dot11Ssid) As String
        If ssid.SSID Is Nothing Then Return ""
        Return Text.Encoding.UTF8.GetString(ssid.SSID, 0, CInt(ssid.SSIDLength))
    End Function

#End Region

End Module
