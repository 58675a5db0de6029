''' <summary>
''' Keeps Form1's view mode, graph type, zoom and window bounds between runs in a Name=Value text
''' file beside the program. Load_INI reads every line into a dictionary and then applies only the
''' keys it finds, so a partial file changes only what it names. Save_INI writes the same seven
''' keys, with the graph type stored as the name of the checked radio button from GraphTypeButtons.
''' LimitFormPosition runs after the bounds are applied so a saved position off the current screen
''' is pulled back.
''' </summary>
Module Module_INI

    ''' <summary>
    ''' A plain Name=Value settings file beside the program. With no file the form keeps the
    ''' designer's values.
    ''' </summary>
    Friend ReadOnly INI_FilePath As String = Application.StartupPath & "\PrinoLor.ini"

    Friend Sub Load_INI()
        If Not IO.File.Exists(INI_FilePath) Then Exit Sub
        Dim values As New Dictionary(Of String, String)
        For Each line As String In IO.File.ReadAllLines(INI_FilePath)
            Dim eq As Integer = line.IndexOf("="c)
            ' Lines with no "=" or with it first are skipped; the value is everything after the
            ' first "=", and a repeated name keeps its last value.
            If eq > 0 Then values(line.Substring(0, eq).Trim) = line.Substring(eq + 1).Trim
        Next

        With Form1
            If values.ContainsKey("ViewMode") Then .ViewMode = values("ViewMode")
            For Each rb As RadioButton In GraphTypeButtons()
                If values.ContainsKey("GraphType") AndAlso rb.Name = values("GraphType") Then rb.Checked = True
            Next
            ' Val reads only a leading number, so a value that is not numeric becomes 0.
            If values.ContainsKey("Zoom") Then .tkbar_Zoom.Value = CInt(Val(values("Zoom")))
            If values.ContainsKey("Left") Then .Left = CInt(Val(values("Left")))
            If values.ContainsKey("Top") Then .Top = CInt(Val(values("Top")))
            If values.ContainsKey("Width") Then .Width = CInt(Val(values("Width")))
            If values.ContainsKey("Height") Then .Height = CInt(Val(values("Height")))
            ' Runs after Width and Height are set, since the move-back depends on the form's right
            ' and bottom edges.
            LimitFormPosition(Form1)
        End With
    End Sub

    ''' <summary>
    ''' The graph-type buttons, saved as the name of the checked one.
    ''' </summary>
    Private Function GraphTypeButtons() As RadioButton()
        Return {Form1.rb_Quality, Form1.rb_Signal, Form1.rb_Detect, Form1.rb_QualityAndDetect}
    End Function

    Friend Sub Save_INI()
        With Form1
            Dim GraphType As String = ""
            For Each rb As RadioButton In GraphTypeButtons()
                ' With none checked GraphType is saved empty.
                If rb.Checked Then GraphType = rb.Name
            Next
            IO.File.WriteAllLines(INI_FilePath, { _
                "ViewMode=" & .ViewMode, _
                "GraphType=" & GraphType, _
                "Zoom=" & .tkbar_Zoom.Value.ToString, _
                "Left=" & .Left.ToString, _
                "Top=" & .Top.ToString, _
                "Width=" & .Width.ToString, _
                "Height=" & .Height.ToString})
        End With
    End Sub

End Module
