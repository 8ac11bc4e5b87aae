<Collection("Program")>
Public Class StartTests

    <Fact>
    Public Sub Start_ShowsTenChannelsAndANewExperiment()
        Ui.Run(
            Sub()
                Dim tbl As DataTable = fResponse.dstExperiment.Tables(1)
                Assert.Equal(10, tbl.Rows.Count)
                For i As Integer = 0 To 9
                    Dim expected As DataRow = tbl.NewRow()
                    LC(i).Fill_DataRow(expected)
                    Assert.Equal(expected.ItemArray, tbl.Rows(i).ItemArray)
                Next
                Assert.Equal("Input-1", tbl.Rows(0)(0))
                Assert.Equal("Output-2", tbl.Rows(9)(0))
                Assert.Equal("New", fResponse.txtStatus.Text)
                Assert.Equal(Assembly_Name, fResponse.Text)
            End Sub)
    End Sub

End Class
