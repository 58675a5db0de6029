Module Module_Slots

    Friend Structure OutputSlotStructure
        Dim Slot As Integer
        Dim SSID As String
    End Structure

    ''' <summary>
    ''' The SSIDs whose values Form1 writes to the output slots.
    ''' </summary>
    Friend OutputSlots As New List(Of OutputSlotStructure)

    ''' <summary>
    ''' Reads "slot, SSID" lines from OutputSlots.txt. A line whose first part is not a whole slot
    ''' number is skipped, so comments are free.
    ''' </summary>
    Friend Sub Load_SlotsFile()
        OutputSlots = New List(Of OutputSlotStructure)
        Dim FilePath As String = Application.StartupPath & "\OutputSlots.txt"
        If Not IO.File.Exists(FilePath) Then Exit Sub
        For Each line As String In IO.File.ReadAllLines(FilePath)
            Dim comma As Integer = line.IndexOf(","c)
            If comma < 0 Then Continue For
            Dim s As OutputSlotStructure
            If Not Integer.TryParse(line.Substring(0, comma).Trim, s.Slot) Then Continue For
            s.SSID = line.Substring(comma + 1).Trim
            OutputSlots.Add(s)
        Next
    End Sub

End Module

Namespace Pribevel

    ''' <summary>
    ''' The slots that other programs read: a memory-mapped file of 1000 Singles in the temp
    ''' folder, slot N at byte 4 * N.
    ''' </summary>
    Friend Class Slots

        Friend Const NumSlots As Integer = 1000
        Friend Shared ReadOnly FilePath As String = IO.Path.Combine(IO.Path.GetTempPath(), "Pribevel_Slots.bin")
        Private Shared Accessor As IO.MemoryMappedFiles.MemoryMappedViewAccessor

        Friend Shared Sub WriteSlot(ByVal Slot As Integer, ByVal Value As Single)
            If Slot < 0 OrElse Slot >= NumSlots Then Exit Sub
            If Accessor Is Nothing Then
                ' Opened once. A named map without a file would be private to the process under Mono.
                Dim mmf As IO.MemoryMappedFiles.MemoryMappedFile = IO.MemoryMappedFiles.MemoryMappedFile.CreateFromFile( _
                    FilePath, IO.FileMode.OpenOrCreate, Nothing, NumSlots * 4)
                Accessor = mmf.CreateViewAccessor()
            End If
            Accessor.Write(Slot * 4, Value)
        End Sub

    End Class

End Namespace
