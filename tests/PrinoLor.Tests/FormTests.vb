''' <summary>
''' One test for each thing the program does, through My.Forms' Form1 as the program runs it.
''' </summary>
Public Class FormTests

    Private Const Alpha As String = "Alpha | 00-03-93-11-22-33 | -50 | 2412 | ERP | 1, 54 | RSNA_PSK | CCMP |"
    Private Const Beta As String = "Beta | 00-14-6C-3A-01-02 | -70 | 2462 | ERP | 1, 11 | WPA_PSK | TKIP |"
    Private Const Gamma As String = "Gamma | 00-00-0C-01-02-03 | -60 | 2437 | ERP | 1, 54 | RSNA | CCMP |"

    ''' <summary>
    ''' Column 1 of each row holds the SSID, so this reads the rows in the order the list currently
    ''' shows them.
    ''' </summary>
    Private Function SSIDsInListOrder(ByVal f As Form1) As String()
        Return f.ListView1.Items.Cast(Of ListViewItem).Select(Function(i) i.SubItems(1).Text).ToArray
    End Function

    <Fact>
    Public Sub Start_ShowsTitleColumnsBackgroundAndTheScannedNetworks()
        WriteScan(Alpha, Beta)
        Dim f As Form1 = StartForm()
        Try
            Assert.Equal("PrinoLor - V1.0", f.Text)
            Assert.Equal(18, f.ListView1.Columns.Count)
            Dim background As Bitmap = f.pbox_Graph.Image
            ' Once the form is shown, a pixel five in from the right edge at half height must have
            ' the Gainsboro background colour.
            Assert.Equal(Color.Gainsboro.ToArgb, background.GetPixel(background.Width - 5, background.Height * 5 \ 10).ToArgb)
            WaitFor(Function() f.ListView1.Items.Count = 2)
            ' The names are sorted before comparing, so this checks only which networks are listed
            ' and not their order.
            Assert.Equal({"Alpha", "Beta"}, SSIDsInListOrder(f).OrderBy(Function(s) s))
        Finally
            f.Close()
        End Try
    End Sub

    <Fact>
    Public Sub NetworkList_ShowsEveryFieldOfGNAndAcNetworks()
        ' The three lines cover an ERP network without elements, an HT network and a VHT network
        ' whose elements also include a vendor element.
        WriteScan("CoffeeShop | 00-03-93-11-22-33 | -48 | 2412 | ERP | 1, 2, 5.5, 11, 54 | IEEE80211_Open | None |",
                  "HomeNet_N | 00-14-6C-3A-01-02 | -55 | 2437 | HT | 1, 54 | RSNA_PSK | CCMP | 2D 1A EF 01 17 FF FF 00 00 00 00 00 00 00 00 00 00 00 00 00 00 00 00 00 00 00 00 00 3D 16 06 07 00 00 00 00 00 00 00 00 00 00 00 00 00 00 00 00 00 00 00 00",
                  "Office_5G | 00-17-9A-44-10-20 | -67 | 5180 | VHT | 6, 54 | RSNA | CCMP | 3D 16 24 05 00 00 00 00 00 00 00 00 00 00 00 00 00 00 00 00 00 00 00 00 BF 0C 00 00 00 00 FA FF 63 03 FA FF 63 03 C0 05 01 2A 00 FC FF " &
                  "DD 3E 00 50 F2 04 10 4A 00 01 10 10 21 00 07 54 50 2D 4C 49 4E 4B 10 23 00 09 41 72 63 68 65 72 20 43 37 10 11 00 19 57 69 72 65 6C 65 73 73 20 52 6F 75 74 65 72 20 41 72 63 68 65 72 20 43 37")
        Dim f As Form1 = StartForm()
        Try
            WaitFor(Function() f.ListView1.Items.Count = 3)
            Dim cells = Function(ssid As String)
                            Dim texts = Row(f, ssid).SubItems.Cast(Of ListViewItem.ListViewSubItem).Select(Function(s) s.Text).ToArray
                            Assert.Matches("^\d+ %$", texts(4))
                            Assert.Matches("^\d\d:\d\d:\d\d$", texts(11))
                            Assert.Matches("^\d\d:\d\d:\d\d$", texts(12))
                            ' Columns 4, 11 and 12 change with timing. They are checked only for
                            ' their shape, then dropped before the remaining cells are joined with
                            ' "|".
                            Return String.Join("|", texts.Where(Function(t, i) i <> 4 AndAlso i <> 11 AndAlso i <> 12))
                        End Function
            ' Quality 2*(-48+100)=104 is clamped to 100 %, rates 1 to 54 give 54 Mbps, and 2412
            ' MHz gives channel 1. There is no vendor element, so the last three cells are empty.
            Assert.Equal("|CoffeeShop|-48 dB|100 %|1|54 Mbps|802.11g|IEEE80211_Open|None|Infrastructure|00-03-93-11-22-33|Apple, Inc.|||", cells("CoffeeShop"))
            ' -55 dBm gives 2*45 = 90 %. The 260 Mbps shown is above 54 Mbps, the top of this
            ' line's rate list.
            Assert.Equal("|HomeNet_N|-55 dB|90 %|6 + 2|260 Mbps|802.11n|RSNA_PSK|CCMP|Infrastructure|00-14-6C-3A-01-02|NETGEAR|||", cells("HomeNet_N"))
            ' -67 dBm gives 2*33 = 66 %, and 5180 MHz gives channel 36. The last three cells are
            ' filled from the vendor element's strings.
            Assert.Equal("|Office_5G|-67 dB|66 %|36|200 Mbps|802.11ac|RSNA|CCMP|Infrastructure|00-17-9A-44-10-20|D-Link Corporation|TP-LINK|Archer C7|Wireless Router Archer C7", cells("Office_5G"))
        Finally
            f.Close()
        End Try
    End Sub

    ''' <summary>
    ''' The mean height of the red line (network 0) at its newest, rightmost point.
    ''' </summary>
    Private Function NewestY(ByVal f As Form1) As Double
        ' Red pixels belong to network 0, and its newest sample is drawn furthest right. Averaging
        ' the Y of every pixel in that column evens out the line's thickness.
        Dim red As List(Of Point) = Pixels(f, False)
        Dim right As Integer = red.Max(Function(p) p.X)
        Return red.Where(Function(p) p.X = right).Average(Function(p) p.Y)
    End Function

    <Fact>
    Public Sub GraphTypes_EachButtonChangesWhatIsGraphed()
        WriteScan(Gamma)
        Dim f As Form1 = StartForm()
        Try
            WaitForLines()
            Dim h As Integer = f.pbox_Graph.Image.Height
            ' Quality is the graph type at start. Gamma's quality of 80 is expected 20 % of the
            ' height down from the top, within 2 pixels.
            Assert.InRange(NewestY(f), 0.2 * (h - 1) - 2, 0.2 * (h - 1) + 2)

            f.rb_Signal.PerformClick()
            ' Pump gives the graph time to redraw before its pixels are read.
            Pump(400)
            ' In signal mode the graphed value is the raw -60 dBm, and the line is expected 60 %
            ' of the height down.
            Assert.Equal(-60, SignalGraph1.SelectData(NetworkDataArray(0)))
            Assert.InRange(NewestY(f), 0.6 * (h - 1) - 2, 0.6 * (h - 1) + 2)

            f.rb_Detect.PerformClick()
            Assert.Equal(NetworkDataArray(0).DetectionPercentual, SignalGraph1.SelectData(NetworkDataArray(0)))
            f.rb_QualityAndDetect.PerformClick()
            ' The combined mode scales quality 80 by the detection percentage. The result is
            ' compared to three decimal places because it can be fractional.
            Assert.Equal(80 * NetworkDataArray(0).DetectionPercentual / 100, SignalGraph1.SelectData(NetworkDataArray(0)), 3)
            f.rb_Quality.PerformClick()
            Assert.Equal(80, SignalGraph1.SelectData(NetworkDataArray(0)))
        Finally
            f.Close()
        End Try
    End Sub

    <Fact>
    Public Sub Zoom_SliderSetsPixelsPerSample()
        WriteScan(Alpha)
        Dim f As Form1 = StartForm()
        Try
            ' Three samples make the line span at least two steps at either zoom.
            WaitFor(Function() SignalGraph1.History.Count >= 3)
            Dim drawnWidth = Function()
                                 Pump(400)
                                 Dim red As List(Of Point) = Pixels(f, False)
                                 Return red.Max(Function(p) p.X) - red.Min(Function(p) p.X)
                             End Function
            ' The slider's maximum gives one pixel per sample and its minimum gives six. The wide
            ' span should therefore be about six times the narrow span, with a few pixels of slack
            ' for the line's ends.
            f.tkbar_Zoom.Value = f.tkbar_Zoom.Maximum
            Dim narrow As Integer = drawnWidth()
            Assert.Equal(1, SignalGraph1.xScale)

            f.tkbar_Zoom.Value = f.tkbar_Zoom.Minimum
            Dim wide As Integer = drawnWidth()
            Assert.Equal(6, SignalGraph1.xScale)
            Assert.InRange(wide, 6 * narrow - 2, 6 * narrow + 14)
        Finally
            f.Close()
        End Try
    End Sub

    <Fact>
    Public Sub Channels_ChangeModeSwitchesViewAndChannelsWalksTheBands()
        WriteScan(Alpha)
        Dim f As Form1 = StartForm()
        Try
            WaitFor(Function() f.ListView1.Items.Count = 1)
            f.btn_ChangeMode.PerformClick()
            ' The channels view turns off the zoom slider and shows the band button, and Alpha is
            ' still drawn there.
            Assert.Equal("Channels", f.ViewMode)
            Assert.False(f.tkbar_Zoom.Enabled)
            Assert.True(f.btn_Channels.Visible)
            Pump(400)
            Assert.NotEmpty(Pixels(f, False))

            ' Each click moves to the next band, and the label names that band's channel range.
            ' After four clicks the 1 to 14 band is back. Alpha is on channel 1, so nothing red is
            ' drawn in the 32 to 68 band.
            For Each band As String In {"32 68", "96 144", "149 177", "1 14"}
                f.btn_Channels.PerformClick()
                Assert.Equal("Channels" & vbCrLf & band, f.btn_Channels.Text)
                If band = "32 68" Then
                    Pump(400)
                    Assert.Empty(Pixels(f, False))
                End If
            Next

            f.btn_ChangeMode.PerformClick()
            Assert.Equal("Graphs", f.ViewMode)
            Assert.True(f.tkbar_Zoom.Enabled)
            Assert.False(f.btn_Channels.Visible)
        Finally
            f.Close()
        End Try
    End Sub

    <Fact>
    Public Sub Selecting_RowAndGraphSelectEachOther()
        WriteScan(Alpha, Beta)
        Dim f As Form1 = StartForm()
        Try
            WaitForLines()
            ' Selecting a row colours it yellow, leaves the other row white, and sets the graph's
            ' selected index to that network's index.
            Row(f, "Beta").Selected = True
            Assert.Equal(Color.Yellow, Row(f, "Beta").BackColor)
            Assert.Equal(Color.White, Row(f, "Alpha").BackColor)
            Assert.Equal(FindNetIndexFromSSID("Beta"), SignalGraph1.SelectedGraph)

            ' A click on a red pixel selects Alpha's line, and through it Alpha's row.
            Dim onAlpha As Point = Pixels(f, False).First
            Raise(f.pbox_Graph, "OnMouseClick", New MouseEventArgs(MouseButtons.Left, 1, onAlpha.X, onAlpha.Y, 0))
            Assert.Equal(FindNetIndexFromSSID("Alpha"), SignalGraph1.SelectedGraph)
            Assert.True(Row(f, "Alpha").Selected)
            Assert.Equal(Color.Yellow, Row(f, "Alpha").BackColor)

            ' A click near the bottom-left corner is expected to clear the selection in both the
            ' graph and the list.
            Raise(f.pbox_Graph, "OnMouseClick", New MouseEventArgs(MouseButtons.Left, 1, 5, f.pbox_Graph.Height - 5, 0))
            Assert.Equal(-1, SignalGraph1.SelectedGraph)
            Assert.Empty(f.ListView1.SelectedItems)
            Assert.Equal(Color.White, Row(f, "Alpha").BackColor)
        Finally
            f.Close()
        End Try
    End Sub

    <Fact>
    Public Sub Checking_AnUncheckedNetworkLeavesTheGraph()
        WriteScan(Alpha, Beta)
        Dim f As Form1 = StartForm()
        Try
            WaitForLines()
            ' Beta, network 1, is drawn in blue. Unchecking its row clears its Checked flag and
            ' removes its line, while Alpha's red line stays.
            Assert.NotEmpty(Pixels(f, True))
            Row(f, "Beta").Checked = False
            Pump(400)
            Assert.False(NetworkDataArray(FindNetIndexFromSSID("Beta")).Checked)
            Assert.Empty(Pixels(f, True))
            Assert.NotEmpty(Pixels(f, False))
        Finally
            f.Close()
        End Try
    End Sub

    <Fact>
    Public Sub Sorting_HeaderClicksSortAndMoveTheMark()
        WriteScan(Alpha, Beta, Gamma)
        Dim f As Form1 = StartForm()
        Try
            WaitFor(Function() f.ListView1.Items.Count = 3)
            ' The first click on a column sorts it ascending and marks its header ">". A second
            ' click reverses the order and changes the mark to "<".
            Raise(f.ListView1, "OnColumnClick", New ColumnClickEventArgs(1))
            Assert.Equal("> SSID", f.ListView1.Columns(1).Text)
            Assert.Equal({"Alpha", "Beta", "Gamma"}, SSIDsInListOrder(f))

            Raise(f.ListView1, "OnColumnClick", New ColumnClickEventArgs(1))
            Assert.Equal("< SSID", f.ListView1.Columns(1).Text)
            Assert.Equal({"Gamma", "Beta", "Alpha"}, SSIDsInListOrder(f))

            ' A click on another column moves the mark there and sorts ascending. RSSI -70, -60,
            ' -50 orders the rows Beta, Gamma, Alpha, a numeric order rather than a text order.
            Raise(f.ListView1, "OnColumnClick", New ColumnClickEventArgs(2))
            Assert.Equal("SSID", f.ListView1.Columns(1).Text)
            Assert.Equal("> RSSI", f.ListView1.Columns(2).Text)
            Assert.Equal({"Beta", "Gamma", "Alpha"}, SSIDsInListOrder(f))
        Finally
            f.Close()
        End Try
    End Sub

    <Fact>
    Public Sub Slots_SendEachListedSSIDsValueForOtherProgramsToRead()
        ' The shipped slots file is saved here and restored in Finally, because the test
        ' overwrites it with its own mapping.
        Dim slotsFile As String = Path.Combine(Application.StartupPath, "OutputSlots.txt")
        Dim shipped As String = File.ReadAllText(slotsFile)
        ' Each line maps a slot number to an SSID. "9x9" is not a number, and "Nowhere" is never
        ' scanned.
        File.WriteAllLines(slotsFile, {"# test slots", "900, Alpha", "9x9, Alpha", "901, Nowhere", "902, Beta"})
        ' Another program's unbuffered view of the slots file; markers show which slots are written.
        Using fs As New FileStream(Pribevel.Slots.FilePath, FileMode.OpenOrCreate, FileAccess.ReadWrite, FileShare.ReadWrite, 1)
            ' Each slot is a 4-byte Single at offset 4*n, so 4000 bytes hold slots 0 to 999. The
            ' stream's buffer size of one keeps every read going to the file.
            fs.SetLength(4000)
            Dim slot = Function(n As Integer) As Single
                           Dim b(3) As Byte
                           fs.Position = 4 * n
                           fs.Read(b, 0, 4)
                           Return BitConverter.ToSingle(b, 0)
                       End Function
            ' A marker of 123 in slots 9, 901 and 902 shows which slots the program writes.
            For Each n As Integer In {9, 901, 902}
                fs.Position = 4 * n
                fs.Write(BitConverter.GetBytes(123.0F), 0, 4)
            Next
            fs.Flush()
            WriteScan(Alpha, Beta)
            Dim f As Form1 = StartForm()
            Try
                WaitFor(Function() slot(902) = 600)
                Assert.Equal(1000.0F, slot(900))
                Assert.Equal(0.0F, slot(901))
                Assert.Equal(123.0F, slot(9))
            Finally
                f.Close()
                File.WriteAllText(slotsFile, shipped)
            End Try
        End Using
    End Sub

    <Fact>
    Public Sub Settings_SurviveARestartAndAnOffScreenWindowComesBack()
        WriteScan(Alpha)
        Dim f As Form1 = StartForm()
        ' These settings are changed through the controls, and the form is closed before
        ' restarting with the INI file kept.
        f.rb_Signal.PerformClick()
        f.tkbar_Zoom.Value = 3
        f.btn_ChangeMode.PerformClick()
        f.Location = New Point(40, 50)
        f.Close()

        ' The restarted form must restore the graph type, the zoom value 3 (with xScale 4), the
        ' view mode and the position.
        f = StartForm(KeepSettings:=True)
        Try
            Assert.True(f.rb_Signal.Checked)
            Assert.Equal(GraphTypes.Signal, SignalGraph1.GraphType)
            Assert.Equal(3, f.tkbar_Zoom.Value)
            Assert.Equal(4, SignalGraph1.xScale)
            Assert.Equal("Channels", f.ViewMode)
            Assert.True(f.btn_Channels.Visible)
            Assert.Equal(New Point(40, 50), f.Location)
        Finally
            f.Close()
        End Try

        ' Rewriting Left to 5000 puts the saved position far to the right. The restarted form is
        ' expected to bring its right edge back inside the working area.
        File.WriteAllLines(INI_FilePath, File.ReadAllLines(INI_FilePath).Select(Function(l) If(l.StartsWith("Left="), "Left=5000", l)))
        f = StartForm(KeepSettings:=True)
        Try
            Assert.InRange(f.Right, 1, Screen.GetWorkingArea(f).Right)
        Finally
            f.Close()
        End Try
    End Sub

    <Fact>
    Public Sub Detections_FallForANetworkGoneWhileOthersRise()
        WriteScan(Alpha, Beta)
        Dim f As Form1 = StartForm()
        Try
            ' Column 4 holds the detection percentage, and Val reads its leading number.
            Dim detections = Function(ssid As String) Val(Row(f, ssid).SubItems(4).Text)
            WaitFor(Function() f.ListView1.Items.Count = 2 AndAlso detections("Beta") >= 3)
            WriteScan(Alpha)
            Dim alphaBefore As Double = detections("Alpha")
            Dim peak As Double = 0
            ' The peak is tracked because Beta's percentage may still rise before it falls. The
            ' wait ends at the first value below the peak.
            WaitFor(Function()
                        peak = Math.Max(peak, detections("Beta"))
                        Return detections("Beta") < peak
                    End Function)
            ' Alpha is still scanned, so its percentage must have grown meanwhile.
            Assert.True(detections("Alpha") > alphaBefore)
        Finally
            f.Close()
        End Try
    End Sub

End Class
