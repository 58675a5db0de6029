' Stand-in for the NativeWifi wrapper over Windows' WLAN service (a device that cannot be had
' here): only the types and members that PrinoLor's Module_Networks uses.

Public Class Wlan

#Region " Enums"

    Public Enum Dot11BssType
        Infrastructure = 1
        Independent = 2
        Any = 3
    End Enum

    Public Enum Dot11PhyType As UInteger
        Unknown = 0
        FHSS = 1
        DSSS = 2
        IrBaseband = 3
        OFDM = 4
        HRDSSS = 5
        ERP = 6
        HT = 7
        VHT = 8
    End Enum

    Public Enum Dot11AuthAlgorithm As UInteger
        IEEE80211_Open = 1
        IEEE80211_SharedKey = 2
        WPA = 3
        WPA_PSK = 4
        WPA_None = 5
        RSNA = 6
        RSNA_PSK = 7
    End Enum

    Public Enum Dot11CipherAlgorithm As UInteger
        None = 0
        WEP40 = 1
        TKIP = 2
        CCMP = 4
        WEP104 = 5
        WEP = &H101
    End Enum

    Public Enum WlanGetAvailableNetworkFlags
        IncludeAllAdhocProfiles = 1
        IncludeAllManualHiddenProfiles = 2
    End Enum

#End Region

#Region " Structures"

    Public Structure Dot11Ssid
        Public SSIDLength As UInteger
        Public SSID As Byte()
    End Structure

    Public Structure WlanRateSet
        ''' <summary>
        ''' In 500 kbit/s units; the top bit marks a basic rate.
        ''' </summary>
        Public Rates As UShort()
    End Structure

    Public Structure WlanBssEntry
        Public dot11Ssid As Dot11Ssid
        Public dot11Bssid As Byte()
        Public dot11BssType As Dot11BssType
        Public dot11BssPhyType As Dot11PhyType
        Public rssi As Integer
        Public linkQuality As UInteger
        ''' <summary>
        ''' In kHz.
        ''' </summary>
        Public chCenterFrequency As UInteger
        Public wlanRateSet As WlanRateSet
    End Structure

    Public Structure WlanBssEntryN
        Public BaseEntry As WlanBssEntry
        Public IEs As Byte()
    End Structure

    Public Structure WlanAvailableNetwork
        Public dot11Ssid As Dot11Ssid
        Public dot11DefaultAuthAlgorithm As Dot11AuthAlgorithm
        Public dot11DefaultCipherAlgorithm As Dot11CipherAlgorithm
    End Structure

#End Region

End Class
