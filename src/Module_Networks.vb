' Keeps one shared array of Wi-Fi networks keyed by SSID and refreshes it on each ScanNetworks
' call. Each call first ages every entry's detection score, then walks every wireless interface.
' The BSS list supplies signal, channel, rate and router details, the available-network list
' supplies authentication and cipher, and a new scan is requested last. New SSIDs are appended
' through GetNetworkDataIndex, which re-sorts at once. Sorting never moves entries; it writes a
' display rank into SortIndex. With a debugger attached and the right keys held, the same call
' also adds or jitters simulated networks.
#Region "Imports"

Imports System.Collections.Generic
Imports System.Linq
Imports NativeWifi.Wlan
Imports NativeWifi

#End Region

Module Module_Networks

#Region "============================================================= Private Declarations"

    ''' <summary>
    ''' Single client reused by every ScanNetworks call; its Interfaces list drives the per-adapter
    ''' loop.
    ''' </summary>
    Private wlclient As New WlanClient()
    '--------------------------------------------------- Net arrays and variables
    Friend NewData As Boolean
    ''' <summary>
    ''' Starts empty and grows by one entry per new SSID in GetNetworkDataIndex. Nothing here
    ''' removes entries, so indexes stay valid between scans.
    ''' </summary>
    Friend NetworkDataArray() As NetworkData = {}
    '--------------------------------------------------- Richiami diretti
    Friend sort_order As SortOrder = SortOrder.Ascending
    ''' <summary>
    ''' Sort state used by the parameterless SortNetworks, which also runs after each new SSID is
    ''' added; column 0 means first-detection order.
    ''' </summary>
    Friend sort_column_index As Integer = 0
    '--------------------------------------------------- Limiti di canali in Form1
    Friend FirstVisibleChannel As Integer = 1
    Friend LastVisibleChannel As Integer = 14

#End Region


    '========================================================================================================================
    '========================================================================================================================
    ' Internal Structures, classes, enums
    '========================================================================================================================
    '========================================================================================================================

#Region "============================================================= Shared Structures"

    ' Struttura da usare per tutte le informazioni dei network
    Friend Structure NetworkData

        ''' <summary>
        ''' Display rank written by the sort routines: the row position of this entry, not its array
        ''' index.
        ''' </summary>
        Dim SortIndex As Integer ' per ordinare dal più al meno rilevante
        Dim Checked As Boolean ' per aggiungere spunta nella listview

        Dim SSID As String
        Dim RSSI As Single ' intensità del segnale
        Dim Quality As Single ' qualità del link
        ''' <summary>
        ''' Moves by 10 per scan and is clamped to 0 through 100.
        ''' </summary>
        Dim DetectionCount As Integer
        ''' <summary>
        ''' Low-pass filtered copy of DetectionCount that closes 5% of the gap each scan.
        ''' </summary>
        Dim DetectionPercentual As Single

        ''' <summary>
        ''' Text holding either one channel or two joined by " + " for bonded widths.
        ''' </summary>
        Dim Channel As String
        Dim MaxRate As String
        Dim PhyType As String
        Dim Security As String
        Dim Cypher As String
        Dim BssType As String
        Dim FirstDetection As Date
        Dim LastDetection As Date
        ''' <summary>
        ''' BSSID of the first BSS seen for this SSID; an empty value marks an entry whose fixed
        ''' details are not yet filled.
        ''' </summary>
        Dim MAC_Address As String
        Dim Vendor As String
        Dim RouterBrand As String
        Dim RouterModel As String
        Dim RouterName As String

    End Structure

    ''' <summary>
    ''' Pairs an entry's array position with its column text, so the sorted order can be mapped back
    ''' to NetworkData.
    ''' </summary>
    Private Structure SortEntry
        Dim index As Integer
        Dim str As String
    End Structure
#End Region


    '========================================================================================================================
    '========================================================================================================================
    ' Public methods
    '========================================================================================================================
    '========================================================================================================================

#Region "============================================================= Scan Networks"

    ''' <summary>
    ''' Scan is requested only after both lists are read, so each call reads results gathered
    ''' earlier and the fresh scan serves later calls.
    ''' </summary>
    Friend Sub ScanNetworks()
        '---------------------------------------------------------------------------------------------------- Diminuisci percentuale detection
        If wlclient.Interfaces IsNot Nothing Then
            For i As Integer = 0 To NetworkDataArray.Length - 1

                ' The "Fake" prefix used by GetFakeNetName keeps those simulated entries out of
                ' the aging below.
                If NetworkDataArray(i).SSID.StartsWith("Fake") Then Continue For

                ' LastDetection is set later in this same call, so this measures the time since
                ' the previous call's detection. Calls must come less than a second apart for seen
                ' networks to gain.
                Dim delta As TimeSpan = Now.Subtract(NetworkDataArray(i).LastDetection)
                If delta.TotalMilliseconds < 1000 Then
                    NetworkDataArray(i).DetectionCount += 10
                Else
                    NetworkDataArray(i).DetectionCount -= 10
                End If
                ' Clamp to 0..100. The filter then moves DetectionPercentual 5% toward the count;
                ' for example, 40 toward 100 gives 43.
                If NetworkDataArray(i).DetectionCount < 0 Then NetworkDataArray(i).DetectionCount = 0
                If NetworkDataArray(i).DetectionCount > 100 Then NetworkDataArray(i).DetectionCount = 100
                '---------------------------------------------------------------- Filtra Detection con passa basso
                NetworkDataArray(i).DetectionPercentual = NetworkDataArray(i).DetectionPercentual + (NetworkDataArray(i).DetectionCount - NetworkDataArray(i).DetectionPercentual) * 0.05F
            Next
            '--------------------------------------------------------------------------------------------- Passa in rassegna tutte le interfacce
            For Each wlIface As NativeWifi.WlanClient.WlanInterface In wlclient.Interfaces
                '------------------------------------------------------------- GetNetworkBssList
                Dim wlBssEntries As WlanBssEntryN() = wlIface.GetNetworkBssList

                ' Several BSS entries can share an SSID; all of them feed the same NetworkData
                ' entry.
                For Each wlBssEntry As WlanBssEntryN In wlBssEntries
                    Dim ssid As String = GetStringForSSID(wlBssEntry.BaseEntry.dot11Ssid)
                    ' An empty SSID is skipped, so unnamed BSS entries never get a row.
                    If ssid = "" Then Continue For
                    '---------------------------------------------------- Trova nella lista quanti e quali network presenti
                    Dim i As Integer = GetNetworkDataIndex(ssid)
                    '---------------------------------------------------- Se nuovo, inizializza solo i dati "non temporali"
                    If NetworkDataArray(i).MAC_Address = "" Then
                        ' A freshly appended entry has Nothing in MAC_Address, which VB treats as
                        ' equal to "". This branch therefore runs once per SSID, seeding RSSI and
                        ' Quality unfiltered and fixing MAC, vendor and router details from this
                        ' first BSS.
                        NetworkDataArray(i).RSSI = wlBssEntry.BaseEntry.rssi
                        NetworkDataArray(i).Quality = wlBssEntry.BaseEntry.linkQuality
                        NetworkDataArray(i).MAC_Address = ByteArrayToMacAddress(wlBssEntry.BaseEntry.dot11Bssid)
                        NetworkDataArray(i).Vendor = GetVendorFromFileOui(NetworkDataArray(i).MAC_Address)

                        Dim VendorInfo As IeParser.VendorInfo
                        ' Router brand, model and name are read from the information elements of
                        ' this BSS only.
                        VendorInfo = IeParser.ParseVendorInfo(wlBssEntry.IEs)
                        NetworkDataArray(i).RouterBrand = VendorInfo.Brand
                        NetworkDataArray(i).RouterModel = VendorInfo.Model
                        NetworkDataArray(i).RouterName = VendorInfo.Name

                    Else
                        '----------------------------------------------- Filtra per togliere sfarfallamento RSSI e LinkQuality
                        NetworkDataArray(i).RSSI = NetworkDataArray(i).RSSI + (wlBssEntry.BaseEntry.rssi - NetworkDataArray(i).RSSI) * 0.2F
                        ' Later detections move RSSI and Quality 20% toward the new reading; for
                        ' example, stored -70 with a reading of -60 becomes -68. Readings from
                        ' different BSSIDs of the same SSID mix into one value.
                        NetworkDataArray(i).Quality = NetworkDataArray(i).Quality + (wlBssEntry.BaseEntry.linkQuality - NetworkDataArray(i).Quality) * 0.2F
                    End If
                    ' PHY, BSS type and LastDetection are refreshed on every detection, so the
                    ' last BSS read for an SSID wins.
                    NetworkDataArray(i).PhyType = PHY_ToString(wlBssEntry.BaseEntry.dot11BssPhyType)
                    NetworkDataArray(i).BssType = wlBssEntry.BaseEntry.dot11BssType.ToString
                    NetworkDataArray(i).LastDetection = Now
                    '---------------------------------------------------- Aggiorna schermate	ad ogni rilevamento !
                    NewData = True

                    '--------------------------------------------------------------------------------------- 802.11 AC
                    Dim ac As IeParser.TypeACSettings = IeParser.ParseAC(wlBssEntry.IEs)
                    ' Both parses run for every BSS. The AC result takes precedence, and the N
                    ' result is used only when AC data is incomplete.
                    Dim n As IeParser.TypeNSettings = IeParser.Parse(wlBssEntry.IEs)

                    ' The AC branch needs both capability and operation data; a partial AC parse
                    ' falls through to the 802.11n path.
                    If ac IsNot Nothing AndAlso ac.Capabilities IsNot Nothing AndAlso ac.Operations IsNot Nothing Then
                        Dim RateRx, RateTx As UInt16
                        RateRx = ac.Capabilities.MaxReceiveRate
                        RateTx = ac.Capabilities.MaxTransmitRate
                        Dim Supports160Mhz, Supports80Plus80Mhz As Boolean
                        Supports160Mhz = ac.Capabilities.Supports160Mhz
                        Supports80Plus80Mhz = ac.Capabilities.Supports80Plus80Mhz

                        ' 80 * 2.5 is the Double 200, stored as the Integer 200. It becomes the
                        ' MaxRate text "200 Mbps", or "400 Mbps" for 160 and 80+80.
                        Dim Rate As Integer = 80 * 2.5

                        Dim MainChannel, SecondChannel As UInteger
                        Dim SecondChannelLower As Boolean

                        MainChannel = ac.PrimaryChannel
                        SecondChannelLower = ac.SecondaryChannelLower
                        ' Second channel sits four channels below or above the primary; for
                        ' example, primary 36 gives 32 when lower and 40 otherwise.
                        SecondChannel = MainChannel + If(SecondChannelLower, -4, 4)

                        ' The 20/40, 80 and 160 MHz widths all show only the primary channel. Only
                        ' 80+80 lists two channels; 160 and 80+80 double the rate.
                        Select Case ac.Operations.ChannelWidth
                            Case IeParser.TypeACSettings.VHTOperations.VHTChannelWidth.TwentyOrForty
                                NetworkDataArray(i).Channel = MainChannel.ToString

                            Case IeParser.TypeACSettings.VHTOperations.VHTChannelWidth.Eighty
                                NetworkDataArray(i).Channel = MainChannel.ToString

                            Case IeParser.TypeACSettings.VHTOperations.VHTChannelWidth.OneSixty
                                NetworkDataArray(i).Channel = MainChannel.ToString
                                Rate *= 2

                            Case IeParser.TypeACSettings.VHTOperations.VHTChannelWidth.EightyPlusEighty
                                NetworkDataArray(i).Channel = MainChannel.ToString & " + " & SecondChannel.ToString
                                Rate *= 2

                        End Select
                        ' A width outside the four cases leaves Channel unchanged but still writes
                        ' the 200 Mbps rate.
                        NetworkDataArray(i).MaxRate = Rate.ToString & " Mbps"
                    Else

                        '--------------------------------------------------------------------------------------- 802.11 n
                        If n IsNot Nothing Then
                            Dim MainCh, AdditionalCh As UInteger
                            Dim is40Mhz, SecondChannelLower As Boolean
                            Dim Rate As Single
                            MainCh = n.PrimaryChannel
                            is40Mhz = n.Is40Mhz
                            SecondChannelLower = n.SecondaryChannelLower
                            ' Rate taken from the HT rate set; it is doubled for 40 MHz before the
                            ' minimum checks.
                            Rate = FindMaxRate(n.Rates)
                            If is40Mhz Then
                                ' For example, primary 6 with the secondary above gives the text
                                ' "6 + 10".
                                AdditionalCh = MainCh + If(SecondChannelLower, -4, 4)
                                NetworkDataArray(i).Channel = MainCh.ToString & " + " & AdditionalCh.ToString
                                Rate *= 2
                                ' Minimo 150 Mbps
                                If Rate < 0 Then
                                    ' Only a negative rate is replaced; for example, -1 doubles to
                                    ' -2 and then becomes 150.
                                    Rate = 150
                                End If
                            Else
                                NetworkDataArray(i).Channel = MainCh.ToString
                                ' Minimo 65 Mbps
                                If Rate < 0 Then
                                    Rate = 65
                                End If
                            End If
                            NetworkDataArray(i).MaxRate = Rate.ToString & " Mbps"
                            '--------------------------------------------------------------------------------------- 802.11 b e 0
                        Else
                            ' Without HT or VHT data, the channel is derived from the BSS center
                            ' frequency and the rate from its basic rate set.
                            Dim ChF As UInteger = wlBssEntry.BaseEntry.chCenterFrequency
                            Dim Ch As Integer = CenterFrequencyToChannel(ChF)
                            NetworkDataArray(i).Channel = Ch.ToString
                            NetworkDataArray(i).MaxRate = FindMaxRate(wlBssEntry.BaseEntry.wlanRateSet.Rates).ToString & " Mbps"
                        End If
                    End If
                Next

                '--------------------------------------------------------------- GetAvailableNetworkList
                ' Metodo molto più lento di GetNetworkBssList()
                ' ma fornisce Cypher e AuthAlgorithm !
                Dim wlAvailableNetworks As IEnumerable(Of Wlan.WlanAvailableNetwork) = wlIface.GetAvailableNetworkList(Wlan.WlanGetAvailableNetworkFlags.IncludeAllAdhocProfiles)
                ' Entries are matched by SSID alone, so an SSID seen only here still gets an entry
                ' with security and cipher but no MAC. The next BSS pass then treats it as new and
                ' fills its details.
                For Each wlAvailableNetwork As Wlan.WlanAvailableNetwork In wlAvailableNetworks
                    Dim ssid As String = GetStringForSSID(wlAvailableNetwork.dot11Ssid)
                    If ssid = "" Then Continue For
                    Dim i As Integer = GetNetworkDataIndex(ssid)
                    '----------------------------------------------------------------------------------------------- säkerhet
                    NetworkDataArray(i).Security = wlAvailableNetwork.dot11DefaultAuthAlgorithm.ToString
                    NetworkDataArray(i).Cypher = wlAvailableNetwork.dot11DefaultCipherAlgorithm.ToString
                Next
                '----------------------------------------------------------------------------------------------------- Scan
                wlIface.Scan()
            Next
        End If
        '======================================================================================================= Simula rete
        If System.Diagnostics.Debugger.IsAttached AndAlso (My.Computer.Keyboard.CtrlKeyDown And (My.Computer.Keyboard.ShiftKeyDown Or My.Computer.Keyboard.AltKeyDown)) Then

            ' Runs only with a debugger attached and Ctrl plus Shift or Alt held. Alt picks names
            ' from a fixed list; otherwise names are "Fake network N" with N from 0 to 100.
            Randomize()
            Dim i As Integer

            ' Below 14 entries, a network is added or refreshed; at 14 or more, one of the first
            ' ten entries is jittered instead.
            If NetworkDataArray.Length < 14 Then
                Dim testname As String
                If My.Computer.Keyboard.AltKeyDown Then
                    testname = GetSequentialNetName()
                Else
                    testname = GetFakeNetName()
                End If

                i = GetNetworkDataIndex(testname)
                ' RSSI falls in -100 to -50 and Quality in 10 to 100.
                NetworkDataArray(i).RSSI = -CInt(Rnd() * 50) - 50
                NetworkDataArray(i).Quality = CInt(Rnd() * 90) + 10
                NetworkDataArray(i).DetectionPercentual = Rnd() * 10
                NetworkDataArray(i).LastDetection = Now
                ' Only empty fields are filled, so a name drawn again keeps its earlier attributes
                ' while its signal values change.
                If NetworkDataArray(i).PhyType = "" Then NetworkDataArray(i).PhyType = GetRandomPhy()
                If NetworkDataArray(i).MaxRate = "" Then NetworkDataArray(i).MaxRate = GetRateFromPhy(NetworkDataArray(i).PhyType)
                If NetworkDataArray(i).Channel = "" Then NetworkDataArray(i).Channel = GetChannelFromPhy(NetworkDataArray(i).PhyType)
                If NetworkDataArray(i).Security = "" Then NetworkDataArray(i).Security = GetRandomSecurity()
                If NetworkDataArray(i).Cypher = "" Then NetworkDataArray(i).Cypher = GetRandomCypher()
                If NetworkDataArray(i).BssType = "" Then NetworkDataArray(i).BssType = GetRandomBssType()
                ' Uses an OUI prefix when the vendor file exists, so the vendor lookup on the next
                ' line can match it.
                If NetworkDataArray(i).MAC_Address = "" Then NetworkDataArray(i).MAC_Address = GetRandomMacFromOui()
                If NetworkDataArray(i).Vendor = "" Then NetworkDataArray(i).Vendor = GetVendorFromFileOui(NetworkDataArray(i).MAC_Address)
            Else

                ' Rnd()*9 rounds to 0 through 9 on the implicit Integer conversion; the length
                ' check above keeps these indexes in range.
                i = Rnd() * 9

                ' RSSI drifts by a whole step from -2 to 2, and Quality follows it linearly; for
                ' example, RSSI -60 gives 80 and -40 gives 120, which is clamped to 100.
                NetworkDataArray(i).RSSI += CInt((Rnd() - 0.5) * 3)
                NetworkDataArray(i).Quality = NetworkDataArray(i).RSSI * 2 + 200
                If NetworkDataArray(i).Quality > 100 Then NetworkDataArray(i).Quality = 100
                If NetworkDataArray(i).Quality < 0 Then NetworkDataArray(i).Quality = 0

                ' Each pass adds between 0.2 and 1.2, capped at 100.
                NetworkDataArray(i).DetectionPercentual += Rnd() + 0.2F
                If NetworkDataArray(i).DetectionPercentual > 100 Then NetworkDataArray(i).DetectionPercentual = 100

                NetworkDataArray(i).LastDetection = Now
            End If
            NewData = True

        End If

    End Sub

    '=============================================================================================== Local utilities

    Private Function GetRandomMac() As String
        ' Builds six random bytes as uppercase hex pairs, each followed by "-", for 18 characters
        ' in all. Left 17 then drops the trailing dash, giving a form such as "0A-FF-3C-00-7B-12".
        Dim temp_mac As String = ""
        Dim d As Single

        For i As Byte = 1 To 6
            d = Rnd() * 255

            Dim s As String = CInt(d).ToString("x2").ToUpper
            temp_mac &= s & "-"
        Next

        Return Left(temp_mac, 17)
    End Function

    Private Function GetRandomMacFromOui() As String
        Dim FilePath As String = Application.StartupPath & "\VendorsFiles\oui.txt"
        If My.Computer.FileSystem.FileExists(FilePath) Then
            ' Reads the whole file on every call. A line counts only if its third character is
            ' "-", meaning it starts with a dashed three-byte prefix such as "AA-BB-CC".
            Dim lines() As String = IO.File.ReadAllLines(FilePath)
            Do
                Dim index As Integer = Rnd() * (lines.Length - 1)
                Dim temp As String = Left$(lines(index), 8)
                If Mid$(temp, 3, 1) = "-" Then
                    ' The prefix plus the first three random pairs make a 17-character MAC; lines
                    ' in other formats are redrawn until one matches.
                    Return temp & "-" & Left(GetRandomMac(), 8)
                End If
            Loop
        Else
            ' Without the file, the MAC is fully random.
            Return GetRandomMac()
        End If
    End Function

    Private Function GetSequentialNetName() As String
        Dim A() As String = {"MyHomeNetwork", "Area 51", "FBI_AP1", "Do not touch", "SecureAP", "NotForYou", "TheBeerStore", "hack_me", "Access Denied", "Excalibur", "Not Found", "Your neighbor"}
        ' Rnd() times the last index rounds to a valid index from 0 to Length - 1; the same
        ' pattern picks from every list below.
        Return A(Rnd() * (A.Length - 1))
    End Function

    Private Function GetFakeNetName() As String
        ' The "Fake" prefix keeps these entries out of the detection aging in ScanNetworks.
        Return "Fake network " & CInt(Rnd() * 100).ToString
    End Function

    Private Function GetRandomPhy() As String
        ' Repeated entries weight the draw toward 802.11g and 802.11n.
        Dim A() As String = {"802.11b", "802.11g", "802.11g", "802.11g", "802.11g", "802.11n", "802.11n", "802.11n"}
        Return A(Rnd() * (A.Length - 1))
    End Function

    Private Function GetRateFromPhy(ByVal PhyType As String) As String
        ' 802.11n draws one of four rates; any text other than the three listed gets "1.2 Mbps".
        Select Case PhyType
            Case "802.11b" : Return "11 Mbps"
            Case "802.11g" : Return "54 Mbps"
            Case "802.11n"
                Dim A() As String = {"144 Mbps", "300 Mbps", "450 Mbps", "600 Mbps"}
                Return A(Rnd() * (A.Length - 1))
            Case Else
                Return "1.2 Mbps"
        End Select
    End Function

    Private Function GetChannelFromPhy(ByVal PhyType As String) As String
        ' Picks a channel between FirstVisibleChannel and LastVisibleChannel. For 802.11n, channels
        ' above 10 drop by 10, so 13 becomes "3 + 7".
        Dim ch As Integer = FirstVisibleChannel + (Rnd() * (LastVisibleChannel - FirstVisibleChannel))
        If PhyType = "802.11n" Then
            If ch > 10 Then ch -= 10
            ' The partner channel is always four above; for example, 5 gives "5 + 9".
            Return ch.ToString + " + " + (ch + 4).ToString
        Else
            Return ch.ToString
        End If
    End Function

    Private Function GetRandomSecurity() As String
        ' The duplicated entry weights the draw toward RSNA_PSK.
        Dim A() As String = {"RSNA_PSK", "RSNA_PSK", "WPA_PSK", "RSNA"}
        Return A(Rnd() * (A.Length - 1))
    End Function

    Private Function GetRandomCypher() As String
        ' Duplicates weight the draw toward CCMP.
        Dim A() As String = {"CCMP", "CCMP", "CCMP", "TKIP", "TKIP"}
        Return A(Rnd() * (A.Length - 1))
    End Function

    Private Function GetRandomBssType() As String
        ' With one element the index is Rnd()*0, so the result is always "Infrastructure".
        Dim A() As String = {"Infrastructure"}
        Return A(Rnd() * (A.Length - 1))
    End Function

#End Region

#Region "============================================================= Find Network Index and FirstDetection"

    ''' <summary>
    ''' Linear search by exact SSID. On a miss, a new entry is appended and its index returned, so
    ''' the caller always gets a valid index.
    ''' </summary>
    Private Function GetNetworkDataIndex(ByVal SSID As String) As Integer

        For i As Integer = 0 To NetworkDataArray.Length - 1
            If SSID = NetworkDataArray(i).SSID Then
                Return i
            End If
        Next

        '------------------------------------------------------------------------ Aggiungi un nuovo elemento e ritornane le'indice
        ReDim Preserve NetworkDataArray(NetworkDataArray.Length)
        ' ReDim Preserve with an upper bound equal to the old length grows the array by one. The
        ' new entry starts Checked, with FirstDetection set to now and every other field at its
        ' default.
        NetworkDataArray(NetworkDataArray.Length - 1).SSID = SSID
        NetworkDataArray(NetworkDataArray.Length - 1).FirstDetection = Now
        NetworkDataArray(NetworkDataArray.Length - 1).Checked = True
        ' Re-sorting here also refreshes Form1's list view, so every new SSID triggers a UI
        ' refresh from inside the scan.
        SortNetworks()
        Return NetworkDataArray.Length - 1
    End Function

#End Region

#Region "============================================================= Sort Networks"

    ''' <summary>
    ''' Returns the display rank stored for the entry at this array index.
    ''' </summary>
    Friend Function GetSortedIndex(ByVal index As Integer) As Integer
        Return NetworkDataArray(index).SortIndex
    End Function

    ''' <summary>
    ''' Recomputes all ranks with the stored column and order, then refreshes the list view.
    ''' </summary>
    Friend Sub SortNetworks()
        SortNetworks(sort_column_index, sort_order)
        Form1.ListView1.Refresh()
    End Sub


    Private Sub SortNetworks(ByVal column As Integer, ByVal sortorder As SortOrder)
        ' Column 0 ranks by array position, which is the order in which SSIDs were first seen.
        If column = 0 Then
            SortNetworksByDetectOrder(sortorder)
        Else
            SortNetworksByColumn(column, sortorder)
        End If
    End Sub

    Private Sub SortNetworksByDetectOrder(ByVal sortorder As SortOrder)
        Dim length As Integer = NetworkDataArray.Length
        If length = 0 Then Exit Sub
        For i As Integer = 0 To length - 1
            If sortorder = SortOrder.Ascending Then
                NetworkDataArray(i).SortIndex = i
            Else
                ' Descending reverses the rank; for example, with three entries, index 0 gets rank
                ' 2.
                NetworkDataArray(i).SortIndex = NetworkDataArray.Length - 1 - i
            End If
        Next
    End Sub

    Private Sub SortNetworksByColumn(ByVal column As Integer, ByVal sortorder As SortOrder)
        Dim length As Integer = NetworkDataArray.Length
        If length = 0 Then Exit Sub
        ' Every key is text, including RSSI, Quality and dates, so the ordering rests on
        ' CompareStrings_AlsoNumerics. Times keep only HH:mm:ss, so entries from different days
        ' compare by time of day. A column outside 1..17 leaves every key Nothing.
        Dim SortEntries(length - 1) As SortEntry
        '------------------------------------------------------------------------------------ Riempie array con i dati della colonna
        For i As Integer = 0 To length - 1
            SortEntries(i).index = i
            Select Case column
                Case 1 : SortEntries(i).str = NetworkDataArray(i).SSID
                Case 2 : SortEntries(i).str = NetworkDataArray(i).RSSI.ToString
                Case 3 : SortEntries(i).str = NetworkDataArray(i).Quality.ToString
                Case 4 : SortEntries(i).str = NetworkDataArray(i).DetectionPercentual.ToString
                Case 5 : SortEntries(i).str = NetworkDataArray(i).Channel
                Case 6 : SortEntries(i).str = NetworkDataArray(i).MaxRate
                Case 7 : SortEntries(i).str = NetworkDataArray(i).PhyType
                Case 8 : SortEntries(i).str = NetworkDataArray(i).Security
                Case 9 : SortEntries(i).str = NetworkDataArray(i).Cypher
                Case 10 : SortEntries(i).str = NetworkDataArray(i).BssType
                Case 11 : SortEntries(i).str = NetworkDataArray(i).FirstDetection.ToString("HH:mm:ss")
                Case 12 : SortEntries(i).str = NetworkDataArray(i).LastDetection.ToString("HH:mm:ss")
                Case 13 : SortEntries(i).str = NetworkDataArray(i).MAC_Address
                Case 14 : SortEntries(i).str = NetworkDataArray(i).Vendor
                Case 15 : SortEntries(i).str = NetworkDataArray(i).RouterBrand
                Case 16 : SortEntries(i).str = NetworkDataArray(i).RouterModel
                Case 17 : SortEntries(i).str = NetworkDataArray(i).RouterName
            End Select
        Next

        ' Array.Sort is not stable, so entries with equal keys may come out in either order.
        Array.Sort(SortEntries, AddressOf CompareSortEntry)

        '------------------------------------------------------------------------------------ Riempie array dei sort-index
        For i As Integer = 0 To length - 1
            If sortorder = SortOrder.Ascending Then
                ' Sorted position i becomes the rank of the entry it came from; descending maps
                ' position 0 to the last rank.
                NetworkDataArray(SortEntries(i).index).SortIndex = i
            Else
                NetworkDataArray(SortEntries(i).index).SortIndex = NetworkDataArray.Length - 1 - i
            End If
        Next
    End Sub

    Private Function CompareSortEntry(ByVal s1 As SortEntry, ByVal s2 As SortEntry) As Integer
        Return CompareStrings_AlsoNumerics(s1.str, s2.str)

    End Function


#End Region

#Region "============================================================= FindNetIndexFromSSID"

    ''' <summary>
    ''' Returns the first match or -1 and, unlike GetNetworkDataIndex, never adds an entry.
    ''' </summary>
    Friend Function FindNetIndexFromSSID(ByVal ssid As String) As Integer
        For index As Integer = 0 To NetworkDataArray.Length - 1
            If ssid = NetworkDataArray(index).SSID Then
                Return index
            End If
        Next
        Return -1
    End Function

    ''' <summary>
    ''' Matches only the one BSSID stored per SSID, so other access points of the same network are
    ''' not found.
    ''' </summary>
    Friend Function FindNetIndexFromMAC(ByVal mac As String) As Integer
        For index As Integer = 0 To NetworkDataArray.Length - 1
            If mac = NetworkDataArray(index).MAC_Address Then
                Return index
            End If
        Next
        Return -1
    End Function

#End Region
End Module
