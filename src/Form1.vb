' Keeps a live view of scanned wireless networks: a 300 ms timer scans, redraws the graph in
' pbox_Graph, refreshes the list view and writes output slots, in that order. On load, files and
' settings are read first, then the graph type, zoom and control state are copied from the
' controls, the list is built, and only then are events enabled and the reader started. List rows
' are linked to NetworkDataArray entries and graphs through the MAC address in subitem 13, so list
' selection, graph selection and checkboxes stay in step. EventsAreEnabled is shared by the
' handlers to ignore changes made while loading or adding rows. On close the reader is stopped
' before the settings are saved.
Partial Public Class Form1

    ''' <summary>
    ''' Compared only against "Channels"; any other value, including Nothing, is treated as graph
    ''' mode by EnableDisableControls and the toggle button.
    ''' </summary>
    Friend ViewMode As String
    Private ImageList1 As New ImageList

    Private Sub Form1_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        Me.Text = AppTitleAndVersion(False)

        ' ---------------------------------------------------------- LOAD
        Load_SlotsFile()
        ' The change handlers return early while EventsAreEnabled is false, so SetGraphType and
        ' SetZoom are called here to copy the current radio buttons and trackbar into
        ' SignalGraph1.
        Load_INI()
        SetGraphType()
        SetZoom()
        EnableDisableControls()
        ListView_Init()

        ' Each 300 ms tick runs a full scan, graph, list and slot update cycle.
        Timer1.Interval = 300
        Timer1.Start()

        ' Mostra il background
        SignalGraph1.Update(pbox_Graph)
        Me.Refresh()
        Me.Opacity = 1
        ' From here on the location, resize, trackbar, radio button and checkbox handlers start
        ' acting on user changes.
        EventsAreEnabled = True

        ' start Reader
        SignalReaderStart()
        SplitContainer1.Panel2MinSize = 195
        ShowVisibleChannels()
    End Sub

    Private Sub Form1_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        ' The reader is stopped before the settings are written.
        SignalReaderStop()
        Save_INI()
    End Sub

    Private Sub Form1_LocationChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.LocationChanged
        If Not EventsAreEnabled Then Exit Sub
        LimitFormPosition(Me)
    End Sub

    Private Sub Form1_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Resize
        If Not EventsAreEnabled Then Exit Sub
        ListView1.RefreshBackground()
    End Sub


#Region " Events  ==============================================================================="


    Private Sub Timer1_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Timer1.Tick
        ' Scanning comes first so the graph and list show the newest data; ShowNetworksData does
        ' nothing unless NewData was set, and the slots are written last from the updated values.
        ScanNetworks()
        SignalGraph1.Update(pbox_Graph)
        ShowNetworksData()
        UpdateSlots()
    End Sub

    Private Sub tkbar_Zoom_ValueChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tkbar_Zoom.ValueChanged
        If Not EventsAreEnabled Then Exit Sub
        SetZoom()
        Save_INI()
    End Sub

    Private Sub SetZoom()
        ' The scale is inverted against the trackbar: with Maximum 10, Value 10 gives xScale 1 and
        ' Value 7 gives 4, so moving the thumb left widens the scale.
        SignalGraph1.xScale = tkbar_Zoom.Maximum - tkbar_Zoom.Value + 1
    End Sub

    Private Sub tkbar_Zoom_MouseClick(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles tkbar_Zoom.MouseClick
        If Not EventsAreEnabled Then Exit Sub
        ' Clicking the trackbar hands keyboard focus back to the graph picture box.
        pbox_Graph.Select()
    End Sub


    Private Sub btn_ChangeMode_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btn_ChangeMode.Click
        ' Toggles between the two modes; an unset or unknown mode becomes "Channels".
        If ViewMode = "Channels" Then
            ViewMode = "Graphs"
        Else
            ViewMode = "Channels"
        End If
        EnableDisableControls()
        Save_INI()
    End Sub

    Private Sub btn_Channels_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btn_Channels.Click
        ' Cycles the visible channel range 1-14, 32-68, 96-144, 149-177 and back to 1-14; only
        ' FirstVisibleChannel is tested, and any value not listed restarts the cycle at 1-14.
        Select Case FirstVisibleChannel
            Case 1 'Bands 2.4 Ghz
                FirstVisibleChannel = 32
                LastVisibleChannel = 68
            Case 32 'Band 5.2 Ghz
                FirstVisibleChannel = 96
                LastVisibleChannel = 144
            Case 96 'Band 5.8 Ghz
                FirstVisibleChannel = 149
                LastVisibleChannel = 177
            Case Else
                FirstVisibleChannel = 1
                LastVisibleChannel = 14
        End Select
        ShowVisibleChannels()
    End Sub

    Private Sub ShowVisibleChannels()
        ' Two-line caption, for example "Channels" above "32 68".
        btn_Channels.Text = "Channels" & vbCrLf & FirstVisibleChannel.ToString & " " & LastVisibleChannel.ToString
    End Sub


    Private Sub EnableDisableControls()
        ' Channel mode disables zoom and shows the channel range button; graph mode does the
        ' opposite.
        If ViewMode = "Channels" Then
            tkbar_Zoom.Enabled = False
            btn_Channels.Visible = True
        Else
            tkbar_Zoom.Enabled = True
            btn_Channels.Visible = False
        End If
    End Sub

    Private Sub btn_EditSlots_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btn_EditSlots.Click
        ' The form is dimmed while the slots text file is open in its external program; once that
        ' program exits the file is reloaded, so the edits take effect at once.
        Me.Opacity = 0.7
        ProcessStartAndWait(Application.StartupPath & "\OutputSlots.txt")
        Load_SlotsFile()
        Me.Opacity = 1
    End Sub

    ''' <summary>
    ''' One handler serves all four graph-type radio buttons; each change syncs the graph type,
    ''' returns focus to the graph and saves the settings.
    ''' </summary>
    Private Sub rb_Signal_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles rb_Detect.CheckedChanged, rb_QualityAndDetect.CheckedChanged, rb_Quality.CheckedChanged, rb_Signal.CheckedChanged
        If Not EventsAreEnabled Then Exit Sub
        SetGraphType()
        pbox_Graph.Select()
        Save_INI()
    End Sub
    ''' <summary>
    ''' If no button is checked the graph type is left unchanged; if several were checked, the last
    ''' test that matches wins.
    ''' </summary>
    Private Sub SetGraphType()
        'Graph type
        If rb_Quality.Checked Then SignalGraph1.GraphType = GraphTypes.Quality
        If rb_Signal.Checked Then SignalGraph1.GraphType = GraphTypes.Signal
        If rb_Detect.Checked Then SignalGraph1.GraphType = GraphTypes.Detections
        If rb_QualityAndDetect.Checked Then SignalGraph1.GraphType = GraphTypes.QualityAndDetections
    End Sub

    Private Sub pbox_Graph_MouseClick(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles pbox_Graph.MouseClick
        ' Only left clicks select a network; the click position in pixels is handed to
        ' SignalGraph1.SelectNet.
        If e.Button <> Windows.Forms.MouseButtons.Left Then Return
        SignalGraph1.SelectNet(e.X, e.Y)
    End Sub


    ' ======================================== LISTVIEW
    Private Sub ListView1_GotFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles ListView1.GotFocus
        ' Whenever the list gains focus, focus is handed to the graph picture box.
        pbox_Graph.Select()
    End Sub

    Private Sub ListView1_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles ListView1.SelectedIndexChanged
        ' Graph selection is synced first, then rows are recolored by hand.
        SetSelectGraph_FromSelectedListIndex()

        ' change the selected_listviewitem backcolor to yellow
        Me.ListView1.HideSelection = True
        ' HideSelection is switched on so the system highlight is not drawn; the selected row is
        ' painted yellow and every other row is reset to white.
        For n As Integer = 0 To ListView1.Items.Count - 1
            If Me.ListView1.Items(n).Selected = False Then
                Me.ListView1.Items(n).BackColor = Color.White
                Me.ListView1.Items(n).ForeColor = Color.Black
            Else
                Me.ListView1.Items(n).BackColor = Color.Yellow
                Me.ListView1.Items(n).ForeColor = Color.Black
            End If
        Next
    End Sub

    Private Sub ListView1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ListView1.Click
        SetSelectGraph_FromSelectedListIndex()
    End Sub

    ''' <summary>
    ''' Used after the list is rebuilt to restore the earlier selection; setting Selected raises
    ''' SelectedIndexChanged, which in turn syncs the graph selection.
    ''' </summary>
    Friend Sub SelectListLineFromMAC(ByVal mac As String)
        Dim ix As Integer = FindListLineIndexFromMAC(mac)
        ListView1.Items(ix).Selected = True
    End Sub

    Private Sub SetSelectGraph_FromSelectedListIndex()
        ' No selected row clears the graph selection with -1; otherwise the row's MAC in subitem
        ' 13 is mapped to its NetworkDataArray index.
        If ListView1.SelectedIndices.Count = 0 Then

            SignalGraph1.SelectedGraph = -1

        Else

            ' Subitem 13 is the "MAC Address" column, counting the untitled image column as 0.
            Dim sel_mac As String = ListView1.Items(ListView1.SelectedIndices.Item(0)).SubItems.Item(13).Text
            Dim i As Integer = FindNetIndexFromMAC(sel_mac)
            SignalGraph1.SelectedGraph = i

        End If
    End Sub

    Private Sub SetSelectListItem_FromSelectedGraph()
        Dim SelGraph As Integer = SignalGraph1.SelectedGraph

        ' The selection is cleared first, so a negative SelectedGraph or a MAC that is not in the
        ' list leaves no row selected.
        ListView1.SelectedIndices.Clear()
        If SelGraph < 0 Then Exit Sub

        Dim selmac As String = NetworkDataArray(SelGraph).MAC_Address
        Dim ix As Integer = FindListLineIndexFromMAC(selmac)

        If ix < 0 Then Exit Sub
        ListView1.Items(ix).Selected = True
    End Sub

    Friend Function FindListLineIndexFromMAC(ByVal mac As String) As Integer
        ' =============================== looks in the list the mac address and returns index. if not found returns -1
        For ix As Integer = 0 To ListView1.Items.Count - 1
            ' Linear scan that returns the first row whose MAC text matches exactly; with
            ' duplicate MACs, later rows are never found.
            If mac = ListView1.Items(ix).SubItems.Item(13).Text Then Return ix
        Next
        Return -1
    End Function

    Private Sub ListView1_ItemChecked(ByVal sender As Object, ByVal e As System.Windows.Forms.ItemCheckedEventArgs) Handles ListView1.ItemChecked
        If Not EventsAreEnabled Then Exit Sub
        ' The checkbox state is copied to the network with the same MAC; when ShowNetworksData
        ' sets Checked from the array, this handler writes the same value back.
        Dim Index As Integer = FindNetIndexFromMAC(e.Item.SubItems.Item(13).Text)
        NetworkDataArray(Index).Checked = e.Item.Checked

    End Sub

    Private Sub ListView_Init()
        With ListView1
            ' Configure the control.
            .GridLines = True
            .FullRowSelect = True
            .LabelEdit = False
            .View = View.Details
            ' Later changed to True by SelectedIndexChanged, which then paints the selection
            ' colors itself.
            .HideSelection = False
            .AllowColumnReorder = False
            .CheckBoxes = True
            .Sorting = SortOrder.None
            .HeaderStyle = ColumnHeaderStyle.Clickable
            .BringToFront()
            .MultiSelect = False

            ' Intestazione -----------------------------------------------------------
            .Header_ForeColor = Color.FromArgb(20, 20, 20)
            .Header_ShadowColor = Color.FromArgb(255, 255, 200)
            .Header_Font = New Font("Microsoft Sans Serif", 10, FontStyle.Regular)
            .Header_TextVerticalPosition = 1

            ' Create without title (the graph is selected from the line color)
            .Clear()
            ' The narrow untitled first column holds the color square image; the order of the
            ' columns below fixes the subitem indexes used throughout the form, such as 13 for the
            ' MAC.
            .Columns.Add("", 10, System.Windows.Forms.HorizontalAlignment.Left)
            .Columns.Add("SSID", 160, System.Windows.Forms.HorizontalAlignment.Left)
            .Columns.Add("RSSI", 40, System.Windows.Forms.HorizontalAlignment.Center)
            .Columns.Add("Quality", 70, System.Windows.Forms.HorizontalAlignment.Center)
            .Columns.Add("Detections", 80, System.Windows.Forms.HorizontalAlignment.Center)
            .Columns.Add("Channel", 60, System.Windows.Forms.HorizontalAlignment.Left)
            .Columns.Add("Max Rate", 70, System.Windows.Forms.HorizontalAlignment.Left)
            .Columns.Add("PHY Type", 80, System.Windows.Forms.HorizontalAlignment.Left)
            .Columns.Add("Security", 70, System.Windows.Forms.HorizontalAlignment.Left)
            .Columns.Add("Cypher", 60, System.Windows.Forms.HorizontalAlignment.Left)
            .Columns.Add("BSS Type", 80, System.Windows.Forms.HorizontalAlignment.Left)
            .Columns.Add("First Seen", 80, System.Windows.Forms.HorizontalAlignment.Left)
            .Columns.Add("Last Seen", 80, System.Windows.Forms.HorizontalAlignment.Left)
            .Columns.Add("MAC Address", 110, System.Windows.Forms.HorizontalAlignment.Left)
            .Columns.Add("Vendor", 120, System.Windows.Forms.HorizontalAlignment.Left)
            .Columns.Add("Router Brand", 120, System.Windows.Forms.HorizontalAlignment.Left)
            .Columns.Add("Router Model", 120, System.Windows.Forms.HorizontalAlignment.Left)
            .Columns.Add("Router Name", 120, System.Windows.Forms.HorizontalAlignment.Left)

        End With

        ' Column widths are grown to fit the headers once the columns exist.
        ResizeColumnsAndRefresh(ListView1)
        ' inits the listview square-shaped images that have the same color as the graphs
        CreateStateImageList()

    End Sub
    Private Sub CreateStateImageList()
        ' The colors are initialised before NumGraphColors and GraphColors are read.
        SignalGraph1.InitGraphColors()
        ImageList1.Images.Clear()
        ImageList1.ImageSize = New Size(15, 15)

        Dim NewImage As Bitmap
        Dim g As Graphics
        For i As Integer = 0 To SignalGraph1.NumGraphColors - 1
            ' Crea una nuova immagine
            ' una bitmap di 15 x 15 pixels
            NewImage = New Bitmap(15, 15, System.Drawing.Imaging.PixelFormat.Format24bppRgb)
            ' Builds one 15x15 square per graph color, in color order, so image index i shows the
            ' same color as graph color i.
            g = Graphics.FromImage(NewImage)
            ' NO ANTIALIASING
            g.Clear(Color.White)
            'draw a bordered rectangle filled with the graph color
            g.DrawRectangle(Pens.Black, New Rectangle(2, 1, 10, 12))
            Using brush As New SolidBrush(SignalGraph1.GraphColors(i))
                g.FillRectangle(brush, New Rectangle(2, 1, 10, 12))
            End Using
            g.Dispose()
            'add the new image to the image array
            ImageList1.Images.Add(NewImage)
        Next

        ' The image list is attached only after all squares are added.
        ListView1.SmallImageList = ImageList1
    End Sub



    Private Sub ShowNetworksData()
        ' NewData is cleared before the work starts, so the next refresh waits for the next data
        ' update.
        If Not NewData Then Exit Sub
        NewData = False

        Dim SelectedMAC As String = ""

        ' Rows are rebuilt only when the row count differs from the network count; the selected
        ' MAC is saved first so that selection can be restored at the end. When the counts match,
        ' the existing rows are reused.
        If ListView1.Items.Count <> NetworkDataArray.Length Then
            If ListView1.SelectedIndices.Count > 0 Then
                SelectedMAC = ListView1.Items(ListView1.SelectedIndices(0)).SubItems.Item(13).Text
            End If

            ' ===================================== CLEAR LIST
            ListView1.Items.Clear()
            '====================================== ADD ITEMS
            For r As Integer = 0 To NetworkDataArray.Length - 1
                ' Events are off while a row is added, so ItemChecked does not try to read subitem
                ' 13 on a row that does not have it yet.
                EventsAreEnabled = False
                ListView1.Items.Add("")
                EventsAreEnabled = True
                ' Adds 17 empty subitems, giving indexes 1 to 17 that match the columns after the
                ' image column.
                For sub_ix As Integer = 1 To 17
                    ListView1.Items(r).SubItems.Add("")
                Next
            Next
        End If

        '==================================== UPDATE SUBITEMS
        For Net As Integer = 0 To NetworkDataArray.Length - 1
            ' GetSortedIndex gives the list row for network Net, so the data order and the display
            ' order can differ after sorting.
            Dim row As Integer = GetSortedIndex(Net)

            UpdateListViewItem(row, 1, NetworkDataArray(Net).SSID)
            ' Format "0" rounds to a whole number before the unit is added.
            UpdateListViewItem(row, 2, NetworkDataArray(Net).RSSI.ToString("0") & " dB")
            UpdateListViewItem(row, 3, NetworkDataArray(Net).Quality.ToString("0") & " %")
            UpdateListViewItem(row, 4, NetworkDataArray(Net).DetectionPercentual.ToString("0") & " %")
            UpdateListViewItem(row, 5, NetworkDataArray(Net).Channel)
            UpdateListViewItem(row, 6, NetworkDataArray(Net).MaxRate)
            UpdateListViewItem(row, 7, NetworkDataArray(Net).PhyType)
            UpdateListViewItem(row, 8, NetworkDataArray(Net).Security)
            UpdateListViewItem(row, 9, NetworkDataArray(Net).Cypher)
            UpdateListViewItem(row, 10, NetworkDataArray(Net).BssType)
            UpdateListViewItem(row, 11, NetworkDataArray(Net).FirstDetection.ToString("HH:mm:ss"))
            UpdateListViewItem(row, 12, NetworkDataArray(Net).LastDetection.ToString("HH:mm:ss"))
            UpdateListViewItem(row, 13, NetworkDataArray(Net).MAC_Address)
            UpdateListViewItem(row, 14, NetworkDataArray(Net).Vendor)
            UpdateListViewItem(row, 15, NetworkDataArray(Net).RouterBrand)
            UpdateListViewItem(row, 16, NetworkDataArray(Net).RouterModel)
            UpdateListViewItem(row, 17, NetworkDataArray(Net).RouterName)

            'select and color the square images, depending on line in list
            ListView1.Items(row).Checked = NetworkDataArray(Net).Checked
            ' The color follows the network index, not the row: with 8 colors, network 10 gets
            ' image 2 wherever it is sorted, matching its graph color.
            ListView1.Items(row).ImageIndex = Net Mod SignalGraph1.NumGraphColors
        Next

        ' ===================================== Set Selected line =============
        If SelectedMAC <> "" Then
            ' Reached only after a rebuild during which a row was selected.
            SelectListLineFromMAC(SelectedMAC)
        End If

        ' Widths may grow with the new texts; the background is refreshed only if any width
        ' changed.
        ResizeColumnsAndRefresh(ListView1)


    End Sub
    Private Sub UpdateListViewItem(ByVal ItemIndex As Integer, ByVal Subitem As Integer, ByVal s As String)
        With ListView1.Items(ItemIndex).SubItems(Subitem)
            ' Unchanged cells are not reassigned, so each tick only rewrites the texts that
            ' differ.
            If s = .Text Then Exit Sub
            .Text = s
        End With
    End Sub

    ''' <summary>
    ''' Records every column width, auto-sizes the columns to their headers, then compares the
    ''' widths and refreshes the background only when at least one column changed.
    ''' </summary>
    Private Sub ResizeColumnsAndRefresh(ByRef lvff As PrinoLor.ListViewFlickerFree)

        ' traccia tutte le dimensioni delle colonne correnti
        Dim ColumnsWidth(lvff.Columns.Count - 1) As Integer
        For ix As Integer = 0 To lvff.Columns.Count - 1
            ColumnsWidth(ix) = lvff.Columns.Item(ix).Width
        Next

        ' ridimensiona le colonne secondo il header size
        lvff.AutoResizeColumns(ColumnHeaderAutoResizeStyle.HeaderSize)

        ' verifica se almeno una colonna è cambiata e se esegui i cambiamenti
        Dim RefreshNeeded As Boolean = False
        For ix As Integer = 0 To lvff.Columns.Count - 1
            If ColumnsWidth(ix) <> lvff.Columns.Item(ix).Width Then RefreshNeeded = True
        Next
        If RefreshNeeded Then lvff.RefreshBackground()
    End Sub

#End Region


    Private Sub UpdateSlots()
        ' For each slot, the network is found by SSID and the value for the current graph type is
        ' written times ten, for example 45.5 becomes 455; a slot whose SSID is not present gets
        ' 0.
        For Each s As OutputSlotStructure In OutputSlots
            Dim ix As Integer = FindNetIndexFromSSID(s.SSID)
            If ix >= 0 Then
                Dim output As Single = SignalGraph1.SelectData(NetworkDataArray(ix))
                Pribevel.Slots.WriteSlot(s.Slot, output * 10)
            Else
                Pribevel.Slots.WriteSlot(s.Slot, 0)
            End If
        Next
    End Sub

    Private Sub ListView1_ColumnClick(ByVal sender As Object, ByVal e As System.Windows.Forms.ColumnClickEventArgs) Handles ListView1.ColumnClick
        ' ordine...
        sort_column_index = e.Column

        ' The "> " or "< " prefix on the header text is the only record of the current direction:
        ' clicking the same column flips an ascending column to descending and anything else to
        ' ascending, while a new column always starts ascending.
        Dim new_sorting_column As ColumnHeader = ListView1.Columns(sort_column_index)

        ' Determine sort order.
        If m_SortingColumn Is Nothing Then
            ' First time this column has been sorted on.
            ' Sort ascending.
            sort_order = System.Windows.Forms.SortOrder.Ascending
        Else
            ' See if this is the same column.
            If new_sorting_column.Equals(m_SortingColumn) Then
                ' Same column. Switch the sort order.
                If m_SortingColumn.Text.StartsWith("> ") Then
                    sort_order = System.Windows.Forms.SortOrder.Descending
                Else
                    sort_order = System.Windows.Forms.SortOrder.Ascending
                End If
            Else
                ' New column. Sort ascending.
                sort_order = System.Windows.Forms.SortOrder.Ascending
            End If

            ' Remove the old sort indicator.
            m_SortingColumn.Text = _
                m_SortingColumn.Text.Substring(2)
        End If

        ' Display the new sort order.
        m_SortingColumn = new_sorting_column
        ' Every sorted header gets a two-character prefix, which the Substring(2) above strips on
        ' the next click before a new marker is added.
        If sort_order = System.Windows.Forms.SortOrder.Ascending Then
            m_SortingColumn.Text = "> " & m_SortingColumn.Text
        Else
            m_SortingColumn.Text = "< " & m_SortingColumn.Text
        End If

        ' sort the actual data
        SortNetworks()

        ' update the grid
        NewData = True
        ' NewData is forced so the rows are rewritten in the new order without waiting for a scan;
        ' the selection is then restored from the graph, because rows have moved.
        ShowNetworksData()

        ' keep the same item selected after the sorting the values
        SetSelectListItem_FromSelectedGraph()
    End Sub

    ''' <summary>
    ''' The header that currently carries the sort marker; Nothing until the first column click.
    ''' </summary>
    Private m_SortingColumn As ColumnHeader

End Class
