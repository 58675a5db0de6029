''' <summary>
''' Starts the program's own main form on a scan file that the test writes, and pumps its
''' messages so its timers tick.
''' </summary>
Module TestHelpers

    Friend ReadOnly ScanFile As String = Path.Combine(Path.GetTempPath(), "PrinoLor.Tests.scan.txt")

    Friend Sub WriteScan(ByVal ParamArray lines() As String)
        File.WriteAllLines(ScanFile, lines)
        Environment.SetEnvironmentVariable("NATIVEWIFI_SCAN_FILE", ScanFile)
    End Sub

    ''' <summary>
    ''' Shows My.Forms' Form1 with no networks seen yet and, unless kept, no saved settings.
    ''' </summary>
    Friend Function StartForm(Optional ByVal KeepSettings As Boolean = False) As Form1
        If Not KeepSettings AndAlso File.Exists(INI_FilePath) Then File.Delete(INI_FilePath)
        ' As at the program's start, before the form's Load turns its handlers on.
        EventsAreEnabled = False
        ' One scan drops what the stand-in read for an earlier test and reads the new file.
        ScanNetworks()
        NetworkDataArray = {}
        sort_column_index = 0
        sort_order = SortOrder.Ascending
        SignalGraph1.History.Clear()
        SignalGraph1.SelectedGraph = -1
        Dim f As Form1 = Global.PrinoLor.My.Forms.Form1
        f.Show()
        Pump(100)
        Return f
    End Function

    ''' <summary>
    ''' The list row of the network with this SSID.
    ''' </summary>
    Friend Function Row(ByVal f As Form1, ByVal ssid As String) As ListViewItem
        Return f.ListView1.Items.Cast(Of ListViewItem).First(Function(i) i.SubItems(1).Text = ssid)
    End Function

    ''' <summary>
    ''' Raises a control's event as Windows does, through its protected On... method.
    ''' </summary>
    Friend Sub Raise(ByVal c As Control, ByVal method As String, ByVal e As EventArgs)
        c.GetType.GetMethod(method, Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(c, {e})
    End Sub

    ''' <summary>
    ''' The graph's pixels whose colour leans to red (network 0) or blue (network 1).
    ''' </summary>
    Friend Function Pixels(ByVal f As Form1, ByVal blue As Boolean) As List(Of Point)
        Dim bmp As Bitmap = f.pbox_Graph.Image
        Dim found As New List(Of Point)
        For x As Integer = 0 To bmp.Width - 1
            For y As Integer = 0 To bmp.Height - 1
                Dim p As Color = bmp.GetPixel(x, y)
                Dim lean As Integer = If(blue, CInt(p.B) - Math.Max(p.R, p.G), CInt(p.R) - Math.Max(p.G, p.B))
                If lean > 60 Then found.Add(New Point(x, y))
            Next
        Next
        Return found
    End Function

    ''' <summary>
    ''' Waits until the history holds two samples, so the lines are drawn, and the graph is redrawn.
    ''' </summary>
    Friend Sub WaitForLines()
        WaitFor(Function() SignalGraph1.History.Count >= 2)
        Pump(400)
    End Sub

    ''' <summary>
    ''' Pumps messages until the condition holds, failing after ten seconds.
    ''' </summary>
    Friend Sub WaitFor(ByVal condition As Func(Of Boolean))
        Dim limit As Date = Now.AddSeconds(10)
        Do Until condition()
            If Now > limit Then Throw New TimeoutException("condition not met in time")
            Pump(20)
        Loop
    End Sub

    Friend Sub Pump(ByVal ms As Integer)
        Dim limit As Date = Now.AddMilliseconds(ms)
        Do
            Application.DoEvents()
            Threading.Thread.Sleep(5)
        Loop While Now < limit
    End Sub

End Module
