' Lists the Wi-Fi networks seen by the machine's first wireless interface into the text NetList,
' and can write a WLAN profile for that interface and connect with it. GetWiFiList opens a native
' WLAN client handle, enumerates interfaces, stores the first interface's GUID in a module field,
' and formats one line per network whose SSID text is not empty. Wifi_SetProfile reads that stored
' GUID, so the scan must run first; before it, InterfaceGuid is still the empty GUID. Both
' routines share clientHandle and close it in their Finally blocks only when their open succeeded.
Imports PrinoLor.Wlan
Imports System.Runtime.InteropServices
Imports Microsoft.VisualBasic
Module WiFi
    ''' <summary>
    ''' Native client handle, written by WlanOpenHandle and passed to every later WLAN call in the
    ''' same routine; it is closed before the routine returns whenever the open succeeded.
    ''' </summary>
    Private clientHandle As IntPtr
    Private negotiatedVersion As UInt32
    ''' <summary>
    ''' Assigned only by the scan, so the profile routine always works on the interface found by the
    ''' most recent scan.
    ''' </summary>
    Private InterfaceGuid As Guid
    ''' <summary>
    ''' Rebuilt from empty on each scan that gets a network list; a scan that fails before that
    ''' point leaves it as it was.
    ''' </summary>
    Friend NetList As String
    Friend Sub GetWiFiList()
        GetListWifiConnection()
    End Sub
    Private Sub GetListWifiConnection()
        Dim interfaceList As WLAN_INTERFACE_INFO_LIST
        ' Outside the Try, so the Finally frees the list and closes the handle whatever fails.
        Dim ptr As IntPtr = IntPtr.Zero
        Dim opened As Boolean

        Try
            ' Asks for client version 1; a return of zero is success, and opened records it so the
            ' Finally knows whether a close is owed.
            opened = WlanOpenHandle(1, IntPtr.Zero, negotiatedVersion, clientHandle) = 0
            Dim result As Boolean = opened

            If result Then
                result = WlanEnumInterfaces(clientHandle, IntPtr.Zero, ptr) = 0

                If result Then
                    interfaceList = New WLAN_INTERFACE_INFO_LIST(ptr)
                    Dim availableNetworkList As IntPtr = IntPtr.Zero

                    ' Only the first enumerated interface is used, both for the network list and
                    ' for any later profile call.
                    InterfaceGuid = interfaceList.InterfaceInfo(0).InterfaceGuid

                    ' Gives an audible signal when that interface is already connected; it does
                    ' not change what is listed.
                    If interfaceList.InterfaceInfo(0).isState = WLAN_INTERFACE_STATE.wlan_interface_state_connected Then
                        Beep()
                    End If
                    ' The flag asks the service to include hidden networks that have manual
                    ' profiles alongside the ordinary scanned ones.
                    result = WlanGetAvailableNetworkList(clientHandle, InterfaceGuid, WlanGetAvailableNetworkFlags.IncludeAllManualHiddenProfiles, IntPtr.Zero, availableNetworkList) = 0

                    If result Then
                        Dim availableNetworks As New WLAN_AVAILABLE_NETWORK_LIST(availableNetworkList)
                        Dim availableNetwork As WLAN_AVAILABLE_NETWORK
                        WlanFreeMemory(availableNetworkList)

                        NetList = ""
                        ' A count of zero runs the loop no times and leaves NetList empty.
                        For I As Integer = 0 To availableNetworks.dwNumberOfItems - 1
                            availableNetwork = availableNetworks.Networks(I)
                            Dim SSIDString As String = GetStringForSSID(availableNetwork.dot11Ssid)

                            ' Networks whose SSID yields no text are left out of the list.
                            If SSIDString <> "" Then
                                ' Each part is padded to a fixed width so the columns line up: a
                                ' profile "Home" gives "SSID: Home", 10 characters, padded with 17
                                ' spaces to 27. Longer text is not cut, so that row's later
                                ' columns shift right.
                                NetList &= ("SSID: " & availableNetwork.strProfileName).PadRight(27) & ("Dot11-SSID: " & SSIDString).PadRight(33) & "Quality: " & availableNetwork.wlanSignalQuality.ToString & vbNewLine
                            End If
                        Next
                    End If
                End If
            End If
        Catch exception As Exception
        Finally
            ' ptr stays zero when enumeration failed, so only a list the service allocated is
            ' freed.
            If ptr <> IntPtr.Zero Then
                WlanFreeMemory(ptr)
            End If
            If opened Then
                WlanCloseHandle(clientHandle, IntPtr.Zero)
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Builds the SSID text by appending, in its string form, each of the first uSSIDLength
    ''' elements of ucSSID; a length of zero gives an empty string, and any exception returns
    ''' whatever was built so far.
    ''' </summary>
    Private Function GetStringForSSID(ssid As DOT11_SSID) As String
        Dim str As String = ""

        Try
            For I As Integer = 0 To ssid.uSSIDLength - 1
                str &= ssid.ucSSID(I)
            Next
        Catch exception As Exception

        End Try

        Return str
    End Function

    ''' <summary>
    ''' Writes a profile for the stored interface from XML chosen by the authentication algorithm,
    ''' then connects with it in profile mode; only the open and RSNA-PSK cases build a profile.
    ''' </summary>
    Private Sub Wifi_SetProfile(ByVal connType As DOT11_AUTH_ALGORITHM, ByVal sNetSSId As String)
        Dim sLanProfileName As String = ""
        Dim sKey As String = ""
        Dim sProfileXml As String = ""
        Dim opened As Boolean

        Try
            ' The scan closes its handle when it ends, so the profile and connect calls open their own.
            opened = WlanOpenHandle(1, IntPtr.Zero, negotiatedVersion, clientHandle) = 0
            If Not opened Then Exit Sub
            sLanProfileName = "this is wifi lan name"
            sKey = "this is a key to connect wifi"

            Dim connectionParams As New WlanConnectionParameters
            ' Profile mode makes the service take the SSID and security from the named profile,
            ' which is why the SSID and BSSID list pointers stay zero.
            connectionParams.wlanConnectionMode = WlanConnectionMode.Profile
            connectionParams.profile = sLanProfileName
            connectionParams.dot11SsidPtr = IntPtr.Zero
            connectionParams.desiredBssidListPtr = IntPtr.Zero
            connectionParams.dot11BssType = Dot11BssType.Infrastructure
            connectionParams.flags = 0

            Select Case connType
                Case DOT11_AUTH_ALGORITHM.DOT11_AUTH_ALGO_80211_OPEN
                    ' {0} fills both the profile name and the SSID name, and {1} the key material;
                    ' this variant uses open authentication with WEP and a network key.
                    sProfileXml = String.Format("<?xml version=""1.0""?><WLANProfile xmlns=""http://www.microsoft.com/networking/WLAN/profile/v1""><name>{0}</name><SSIDConfig><SSID><name>{0}</name></SSID></SSIDConfig><connectionType>ESS</connectionType><MSM><security><authEncryption><authentication>open</authentication><encryption>WEP</encryption><useOneX>false</useOneX></authEncryption><sharedKey><keyType>networkKey</keyType><protected>false</protected><keyMaterial>{1}</keyMaterial></sharedKey><keyIndex>0</keyIndex></security></MSM></WLANProfile>", sLanProfileName, sKey)

                    Dim reason As WlanReasonCode

                    ' Overwrite is True, so a profile with the same name is replaced; the connect
                    ' step depends only on reason.
                    WlanSetProfile(clientHandle, InterfaceGuid, WlanProfileFlags.AllUser, sProfileXml, Nothing, True, IntPtr.Zero, reason)

                    If reason = WlanReasonCode.Success Then
                        ' The structure and the GUID are copied into unmanaged blocks because
                        ' WlanConnect, as called here, takes pointers to them.
                        Dim connectionParamsInPtr As IntPtr = Marshal.AllocHGlobal(Marshal.SizeOf(connectionParams))
                        Marshal.StructureToPtr(connectionParams, connectionParamsInPtr, False)
                        Dim InterfaceGuidPtr As IntPtr = Marshal.AllocHGlobal(Marshal.SizeOf(InterfaceGuid))
                        Marshal.StructureToPtr(InterfaceGuid, InterfaceGuidPtr, False)
                        Dim errorCode As Integer = CInt(WlanConnect(clientHandle.ToInt32, InterfaceGuidPtr, connectionParamsInPtr, IntPtr.Zero))
                        ' DestroyStructure frees memory the marshaller allocated for the
                        ' structure's reference fields, such as the profile string, and must run
                        ' before FreeHGlobal releases the block it reads.
                        Marshal.DestroyStructure(connectionParamsInPtr, GetType(WlanConnectionParameters))
                        Marshal.FreeHGlobal(connectionParamsInPtr)
                        Marshal.FreeHGlobal(InterfaceGuidPtr)

                        If errorCode <> 0 Then
                        End If
                    End If

                Case DOT11_AUTH_ALGORITHM.DOT11_AUTH_ALGO_RSNA_PSK
                    ' Same steps as the open case, but the profile is WPA-PSK with TKIP and a
                    ' passphrase, set to connect automatically without switching to other
                    ' networks.
                    sProfileXml = String.Format("<?xml version=""1.0""?><WLANProfile xmlns=""http://www.microsoft.com/networking/WLAN/profile/v1""><name>{0}</name><SSIDConfig><SSID><name>{0}</name></SSID></SSIDConfig><connectionType>ESS</connectionType><connectionMode>auto</connectionMode><autoSwitch>false</autoSwitch><MSM><security><authEncryption><authentication>WPAPSK</authentication><encryption>TKIP</encryption><useOneX>false</useOneX></authEncryption><sharedKey><keyType>passPhrase</keyType><protected>false</protected><keyMaterial>{1}</keyMaterial></sharedKey></security></MSM></WLANProfile>", sLanProfileName, sKey)

                    Dim reason As WlanReasonCode

                    WlanSetProfile(clientHandle, InterfaceGuid, WlanProfileFlags.AllUser, sProfileXml, Nothing, True, IntPtr.Zero, reason)

                    If reason = WlanReasonCode.Success Then
                        Dim connectionParamsInPtr As IntPtr = Marshal.AllocHGlobal(Marshal.SizeOf(connectionParams))
                        Marshal.StructureToPtr(connectionParams, connectionParamsInPtr, False)
                        Dim InterfaceGuidPtr As IntPtr = Marshal.AllocHGlobal(Marshal.SizeOf(InterfaceGuid))
                        Marshal.StructureToPtr(InterfaceGuid, InterfaceGuidPtr, False)
                        Dim errorCode As Integer = CInt(WlanConnect(clientHandle.ToInt32, InterfaceGuidPtr, connectionParamsInPtr, IntPtr.Zero))
                        Marshal.DestroyStructure(connectionParamsInPtr, GetType(WlanConnectionParameters))
                        Marshal.FreeHGlobal(connectionParamsInPtr)
                        Marshal.FreeHGlobal(InterfaceGuidPtr)

                        If errorCode <> 0 Then
                        End If

                    End If

                ' Plain RSNA builds no profile and makes no connect call.
                Case DOT11_AUTH_ALGORITHM.DOT11_AUTH_ALGO_RSNA

            End Select
        Catch exception As Exception

        Finally
            If opened Then
                WlanCloseHandle(clientHandle, IntPtr.Zero)
            End If
        End Try
    End Sub
End Module
