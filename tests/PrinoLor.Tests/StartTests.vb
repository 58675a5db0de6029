Public Class StartTests

    <Fact>
    Public Sub Start_ListsTheScannedNetworksAfterTheTimerTicks()
        WriteScan("Alpha | 00-03-93-11-22-33 | -50 | 2412 | ERP | 1, 54 | RSNA_PSK | CCMP |",
                  "Beta | 00-14-6C-3A-01-02 | -70 | 2462 | ERP | 1, 11 | WPA_PSK | TKIP |")
        Dim f As Form1 = StartForm()
        Try
            WaitFor(Function() f.ListView1.Items.Count = 2)
            Dim names = f.ListView1.Items.Cast(Of ListViewItem).Select(Function(i) i.SubItems(1).Text).ToList
            Assert.Contains("Alpha", names)
            Assert.Contains("Beta", names)
            Assert.Equal("Apple, Inc.", f.ListView1.Items(names.IndexOf("Alpha")).SubItems(14).Text)
        Finally
            f.Close()
        End Try
    End Sub

End Class
