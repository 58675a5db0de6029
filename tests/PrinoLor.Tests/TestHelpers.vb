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
    ''' Shows My.Forms' Form1 with no saved settings and no networks seen yet.
    ''' </summary>
    Friend Function StartForm() As Form1
        If File.Exists(INI_FilePath) Then File.Delete(INI_FilePath)
        NetworkDataArray = {}
        SignalGraph1.History.Clear()
        Dim f As Form1 = Global.PrinoLor.My.Forms.Form1
        f.Show()
        Pump(100)
        Return f
    End Function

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
