''' <summary>
''' Small helpers shared by the forms: Load_Combo replaces a combo box's items with an array's
''' strings by position, ArrayToList renders an array as index ('value') pairs joined by commas, and
''' Remove_Delimiter drops a string's first and last characters and collapses doubled delimiters.
''' </summary>
Module CommonFunc


    Public Sub Load_Combo(ByVal cmb As ComboBox, ByVal t As String())
        Dim i As Integer
        cmb.Items.Clear()
        For i = t.GetLowerBound(0) To t.GetUpperBound(0)
            cmb.Items.Insert(i, t(i))
        Next i
    End Sub

    Public Function ArrayToList(ByVal t As String()) As String
        Dim i As Integer = 0
        For i = 0 To t.GetUpperBound(0)
            If i <> 0 Then ArrayToList = ArrayToList & ", "
            ArrayToList = ArrayToList & i & " ('" & t(i) & "')"
        Next i
    End Function

    Public Function Remove_Delimiter(ByVal s As String, ByVal delim As String) As String

        Remove_Delimiter = Mid(s, 2)
        Remove_Delimiter = Left(Remove_Delimiter, Len(Remove_Delimiter) - 1)
        Remove_Delimiter = Remove_Delimiter.Replace(delim & delim, delim)

    End Function

End Module
