' Stand-in for the NativeWifi client over Windows' WLAN service (a device that cannot be had
' here). The one interface it offers reads its networks from the text file named by the
' environment variable NATIVEWIFI_SCAN_FILE, one BSS a line:
' SSID | BSSID | RSSI dBm | centre MHz | PHY | rates Mbps | auth | cipher | IEs as hex

Public Class WlanClient

    Private ReadOnly m_Interfaces As WlanInterface()

    Public Sub New()
        Dim path As String = Environment.GetEnvironmentVariable("NATIVEWIFI_SCAN_FILE")
        ' No variable or no file: no adapter.
        If path = "" OrElse Not File.Exists(path) Then
            m_Interfaces = {}
        Else
            m_Interfaces = {New WlanInterface(path)}
        End If
    End Sub

    Public ReadOnly Property Interfaces As WlanInterface()
        Get
            Return m_Interfaces
        End Get
    End Property

    Public Class WlanInterface

        Private ReadOnly m_Path As String
        Private m_BssList As Wlan.WlanBssEntryN() = {}
        Private m_Networks As Wlan.WlanAvailableNetwork() = {}

        Friend Sub New(ByVal path As String)
            m_Path = path
            ' A new client has scanned once.
            Scan()
        End Sub

        ''' <summary>
        ''' Reads the scan file. A line taken out of it is a network gone out of range.
        ''' </summary>
        Public Sub Scan()
            Dim bssList As New List(Of Wlan.WlanBssEntryN)
            Dim networks As New List(Of Wlan.WlanAvailableNetwork)
            Dim lines As String() = {}
            If File.Exists(m_Path) Then lines = File.ReadAllLines(m_Path)

            For Each line As String In lines
                If line.Trim = "" OrElse line.TrimStart.StartsWith("#") Then Continue For
                Dim f As String() = line.Split("|"c).Select(Function(s) s.Trim).ToArray
                ReDim Preserve f(8)

                Dim entry As New Wlan.WlanBssEntryN
                entry.BaseEntry.dot11Ssid = ToSsid(f(0))
                entry.BaseEntry.dot11Bssid = f(1).Split("-"c, ":"c).Select(Function(b) Convert.ToByte(b, 16)).ToArray
                entry.BaseEntry.dot11BssType = Wlan.Dot11BssType.Infrastructure
                entry.BaseEntry.dot11BssPhyType = [Enum].Parse(GetType(Wlan.Dot11PhyType), f(4), True)
                entry.BaseEntry.rssi = CInt(f(2))
                entry.BaseEntry.linkQuality = Math.Max(0, Math.Min(100, 2 * (entry.BaseEntry.rssi + 100)))
                entry.BaseEntry.chCenterFrequency = CUInt(f(3)) * 1000UI
                entry.BaseEntry.wlanRateSet.Rates = f(5).Split(","c).Where(Function(r) r.Trim <> "").
                    Select(Function(r) CUShort(Double.Parse(r, Globalization.CultureInfo.InvariantCulture) * 2)).ToArray
                entry.IEs = (f(8) & "").Split(New Char() {" "c, "-"c}, StringSplitOptions.RemoveEmptyEntries).
                    Select(Function(b) Convert.ToByte(b, 16)).ToArray
                bssList.Add(entry)

                ' One available network per SSID.
                If Not networks.Any(Function(n) n.dot11Ssid.SSID.SequenceEqual(entry.BaseEntry.dot11Ssid.SSID)) Then
                    Dim network As New Wlan.WlanAvailableNetwork
                    network.dot11Ssid = entry.BaseEntry.dot11Ssid
                    network.dot11DefaultAuthAlgorithm = [Enum].Parse(GetType(Wlan.Dot11AuthAlgorithm), f(6), True)
                    network.dot11DefaultCipherAlgorithm = [Enum].Parse(GetType(Wlan.Dot11CipherAlgorithm), f(7), True)
                    networks.Add(network)
                End If
            Next
            m_BssList = bssList.ToArray
            m_Networks = networks.ToArray
        End Sub

        Public Function GetNetworkBssList() As Wlan.WlanBssEntryN()
            Return m_BssList
        End Function

        Public Function GetAvailableNetworkList(ByVal flags As Wlan.WlanGetAvailableNetworkFlags) As Wlan.WlanAvailableNetwork()
            Return m_Networks
        End Function

        Private Shared Function ToSsid(ByVal name As String) As Wlan.Dot11Ssid
            Dim ssid As New Wlan.Dot11Ssid
            ssid.SSID = Text.Encoding.UTF8.GetBytes(name)
            ssid.SSIDLength = CUInt(ssid.SSID.Length)
            Return ssid
        End Function

    End Class

End Class
