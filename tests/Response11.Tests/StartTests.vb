''' <summary>
''' Checks what the main window showed once it opened (captured by Ui.Start) and the trace list's
''' double-click. Every row of the ten-row channel table must equal the row that a fresh
''' Logical_Channel fills. Rows 0–7 are channels of type 0 numbered 0–7, and rows 8–9 are type 1
''' numbered 0–1.
''' </summary>
<Collection("Program")>
Public Class StartTests

    <Fact>
    Public Sub Start_ShowsTenChannelsAndANewExperiment()
        Ui.Run(
            Sub()
                Dim tbl As DataTable = Ui.StartChannels
                Assert.Equal(10, tbl.Rows.Count)
                For i As Integer = 0 To 9
                    Dim expected As DataRow = tbl.NewRow()
                    Dim ch As New Logical_Channel(CInt(IIf(i < 8, 0, 1)), i Mod 8)
                    ch.Fill_DataRow(expected)
                    Assert.Equal(expected.ItemArray, tbl.Rows(i).ItemArray)
                Next
                Assert.Equal("Input-1", tbl.Rows(0)(0))
                Assert.Equal("Output-2", tbl.Rows(9)(0))
                Assert.Equal("±10 V", tbl.Rows(0)(4))
                Assert.Equal("New", Ui.StartStatus)
                Assert.Equal(Assembly_Name, Ui.StartTitle)
            End Sub)
    End Sub

    <Fact>
    Public Sub TraceList_LeftDoubleClickShowsTheProgramsThreads()
        Ui.Run(Sub()
                   ' A double click (clicks = 2) at x = 5 raised through the control's own
                   ' OnMouseDown.
                   Ui.LeftMouse(lbStringWriter.TargetListBox, "OnMouseDown", 2, 5)
                   Dim lines As List(Of String) = lbStringWriter.TargetListBox.Items.Cast(Of String).ToList
                   ' Startup wrote one thread listing labelled Main Start, and the double-click
                   ' adds one labelled on Request, which must be the latest "--- " header.
                   Assert.Contains(lines, Function(l) l.StartsWith("--- Process Threads Collection (") AndAlso l.EndsWith("): Main Start"))
                   Assert.EndsWith("): on Request", lines.Last(Function(l) l.StartsWith("--- ")))
               End Sub)
    End Sub

End Class
