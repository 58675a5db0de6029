Friend Enum GraphTypes
    Quality
    Signal
    Detections
    QualityAndDetections
End Enum

''' <summary>
''' Draws the checked networks: their history over time, or their channels with Form1.ViewMode
''' "Channels".
''' </summary>
Friend Class SignalGraph

#Region "============================================================= Declarations"

    Friend GraphType As GraphTypes = GraphTypes.Quality
    ''' <summary>
    ''' Pixels per history sample.
    ''' </summary>
    Friend xScale As Integer = 1
    ''' <summary>
    ''' The network index drawn thicker, -1 for none.
    ''' </summary>
    Friend SelectedGraph As Integer = -1
    Friend GraphColors() As Color
    Friend NumGraphColors As Integer
    ''' <summary>
    ''' One copy of NetworkDataArray a second, newest last. Networks added later are missing from
    ''' the older copies.
    ''' </summary>
    Friend History As New List(Of NetworkData())
    Friend Const MaxHistory As Integer = 2000
    ' The points drawn for each network index by the last Update, for SelectNet.
    Private DrawnPoints As New Dictionary(Of Integer, PointF())

#End Region

#Region "============================================================= Data"

    Friend Sub InitGraphColors()
        GraphColors = {Color.Red, Color.Blue, Color.Green, Color.DarkOrange, Color.Magenta, Color.DarkCyan, _
                       Color.Brown, Color.Purple, Color.Olive, Color.DeepPink, Color.SteelBlue, Color.Black}
        NumGraphColors = GraphColors.Length
    End Sub

    Friend Function SelectData(ByVal net As NetworkData) As Single
        Select Case GraphType
            Case GraphTypes.Signal : Return net.RSSI
            Case GraphTypes.Detections : Return net.DetectionPercentual
            Case GraphTypes.QualityAndDetections : Return net.Quality * net.DetectionPercentual / 100
            Case Else : Return net.Quality
        End Select
    End Function

    ''' <summary>
    ''' Signal runs from -100 to 0 dBm, the other types from 0 to 100.
    ''' </summary>
    Private Function ValueToY(ByVal value As Single, ByVal h As Integer) As Single
        If GraphType = GraphTypes.Signal Then value += 100
        Return (h - 1) * (1 - Math.Max(0, Math.Min(100, value)) / 100)
    End Function

    Private Function ChannelToX(ByVal ch As Single, ByVal w As Integer) As Single
        Return (ch - FirstVisibleChannel + 1) * w / (LastVisibleChannel - FirstVisibleChannel + 2)
    End Function

#End Region

#Region "============================================================= Draw"

    Friend Sub Update(ByVal pbox As PictureBox)
        Dim w As Integer = Math.Max(1, pbox.ClientSize.Width)
        Dim h As Integer = Math.Max(1, pbox.ClientSize.Height)
        Dim channels As Boolean = (Form1.ViewMode = "Channels")

        Dim bmp As New Bitmap(w, h)
        DrawnPoints.Clear()
        Using g As Graphics = Graphics.FromImage(bmp)
            g.Clear(Color.White)
            DrawGrid(g, w, h, channels)
            g.SmoothingMode = Drawing2D.SmoothingMode.AntiAlias
            For net As Integer = 0 To NetworkDataArray.Length - 1
                If Not NetworkDataArray(net).Checked Then Continue For
                Dim pts() As PointF = If(channels, ChannelPoints(net, w, h), HistoryPoints(net, w, h))
                If pts.Length < 2 Then Continue For
                DrawnPoints(net) = pts
                Using p As New Pen(GraphColors(net Mod NumGraphColors), If(net = SelectedGraph, 3, 1))
                    g.DrawLines(p, pts)
                End Using
            Next
        End Using

        Dim old As Image = pbox.Image
        pbox.Image = bmp
        If old IsNot Nothing Then old.Dispose()
    End Sub

    Private Sub DrawGrid(ByVal g As Graphics, ByVal w As Integer, ByVal h As Integer, ByVal channels As Boolean)
        For i As Integer = 1 To 9
            g.DrawLine(Pens.Gainsboro, 0, h * i \ 10, w, h * i \ 10)
        Next
        If channels Then
            ' 5 GHz channels are four numbers apart.
            Dim stp As Integer = If(FirstVisibleChannel > 14, 4, 1)
            Using f As New Font("Microsoft Sans Serif", 7)
                For ch As Integer = FirstVisibleChannel To LastVisibleChannel Step stp
                    Dim x As Single = ChannelToX(ch, w)
                    g.DrawLine(Pens.LightGray, x, 0, x, h)
                    g.DrawString(ch.ToString, f, Brushes.Gray, x + 1, h - 12)
                Next
            End Using
        Else
            ' One line every ten samples, from the newest at the right.
            For x As Integer = w - 1 To 0 Step -10 * xScale
                g.DrawLine(Pens.Gainsboro, x, 0, x, h)
            Next
        End If
    End Sub

    ''' <summary>
    ''' The network's history as a line, newest at the right.
    ''' </summary>
    Private Function HistoryPoints(ByVal net As Integer, ByVal w As Integer, ByVal h As Integer) As PointF()
        Dim pts As New List(Of PointF)
        For k As Integer = 0 To History.Count - 1
            Dim sample() As NetworkData = History(History.Count - 1 - k)
            Dim x As Integer = w - 1 - k * xScale
            If x < 0 OrElse net >= sample.Length Then Exit For
            pts.Add(New PointF(x, ValueToY(SelectData(sample(net)), h)))
        Next
        Return pts.ToArray
    End Function

    ''' <summary>
    ''' A curve over the network's channels as high as its value: one channel +/- 2, or "a + b"
    ''' from a - 2 to b + 2. Empty outside FirstVisibleChannel..LastVisibleChannel.
    ''' </summary>
    Private Function ChannelPoints(ByVal net As Integer, ByVal w As Integer, ByVal h As Integer) As PointF()
        Dim parts() As String = (NetworkDataArray(net).Channel & "").Split("+"c)
        Dim lo As Single = Math.Min(Val(parts(0)), Val(parts(parts.Length - 1)))
        Dim hi As Single = Math.Max(Val(parts(0)), Val(parts(parts.Length - 1)))
        Dim pts As New List(Of PointF)
        If lo < FirstVisibleChannel OrElse hi > LastVisibleChannel Then Return pts.ToArray

        Dim top As Single = ValueToY(SelectData(NetworkDataArray(net)), h)
        For ch As Single = lo - 2 To hi + 2 Step 0.25
            Dim frac As Single = 1
            If ch < lo Then frac = Math.Sin((ch - lo + 2) / 2 * Math.PI / 2)
            If ch > hi Then frac = Math.Sin((hi + 2 - ch) / 2 * Math.PI / 2)
            pts.Add(New PointF(ChannelToX(ch, w), (h - 1) - (h - 1 - top) * frac))
        Next
        Return pts.ToArray
    End Function

#End Region

#Region "============================================================= Select"

    ''' <summary>
    ''' Selects the checked network drawn nearest the click and its list row, or none.
    ''' </summary>
    Friend Sub SelectNet(ByVal x As Integer, ByVal y As Integer)
        Const MaxDistance As Single = 10
        Dim nearest As Integer = -1
        Dim best As Single = MaxDistance
        For Each kv As KeyValuePair(Of Integer, PointF()) In DrawnPoints
            For Each p As PointF In kv.Value
                Dim d As Single = Math.Sqrt((p.X - x) ^ 2 + (p.Y - y) ^ 2)
                If d <= best Then
                    best = d
                    nearest = kv.Key
                End If
            Next
        Next

        SelectedGraph = nearest
        If nearest < 0 Then
            Form1.ListView1.SelectedIndices.Clear()
        Else
            Form1.SelectListLineFromMAC(NetworkDataArray(nearest).MAC_Address)
        End If
    End Sub

#End Region

End Class

Module Module_SignalGraph

    Friend SignalGraph1 As New SignalGraph
    Private WithEvents ReaderTimer As Timer

    ''' <summary>
    ''' Once a second adds a copy of every network's values to SignalGraph1's history. A Windows
    ''' Forms timer, so it runs on the UI thread with Timer1.
    ''' </summary>
    Friend Sub SignalReaderStart()
        ReaderTimer = New Timer With {.Interval = 1000}
        ReaderTimer.Start()
    End Sub

    Friend Sub SignalReaderStop()
        If ReaderTimer IsNot Nothing Then ReaderTimer.Stop()
    End Sub

    Private Sub ReaderTimer_Tick(ByVal sender As Object, ByVal e As EventArgs) Handles ReaderTimer.Tick
        SignalGraph1.History.Add(NetworkDataArray.Clone)
        If SignalGraph1.History.Count > SignalGraph.MaxHistory Then SignalGraph1.History.RemoveAt(0)
    End Sub

End Module
