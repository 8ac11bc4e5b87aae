Imports System.IO

''' <summary>
''' Checks the toolbar's spreadsheet button (tbbExcel). On a saved experiment it writes a
''' tab-separated .xls next to the .csv with no prompts. On an unsaved one it asks to save first,
''' and answering No leaves no file and the experiment still marked changed.
''' </summary>
<Collection("Program")>
Public Class ExcelTests

    <Fact>
    Public Sub Excel_WritesTheReadableLinesOfTheSavedExperiment()
        Dim csv As String = Path.Combine(Path.GetTempPath(), "y.csv")
        ' The export goes to the saved file's name with the .xls extension, here y.xls. It is
        ' deleted first so a file left by an earlier run can't pass the test.
        Dim xls As String = Path.ChangeExtension(csv, ".xls")
        If File.Exists(xls) Then File.Delete(xls)
        Ui.Run(Sub()
                   FileTests.Fill_Experiment()
                   Assert.True(Experiment_ToFile(csv))
               End Sub)
        Ui.ClearDialogs()
        Ui.Run(Sub() Experiments.PressToolbar(fResponse.tbbExcel))
        ' No prompt at all, because Experiment_ToFile has just saved the experiment.
        Assert.Empty(Ui.Dialogs)
        Dim lines() As String = File.ReadAllLines(xls)
        Assert.Equal("Experiment:" & vbTab & "y", lines(1))
        Assert.StartsWith("Date:" & vbTab, lines(2))
        Assert.Equal("Status:" & vbTab & "Stopped", lines(3))
        Assert.Equal("Executor:" & vbTab & "J. Smith", lines(4))
        Assert.Equal("Scenario:" & vbTab, lines(5))
        Assert.Equal("Description:", lines(6))
        Assert.Equal("second, with a comma", lines(8))
        Assert.Equal(2, lines.Count(Function(l) l.StartsWith("Step Number ")))
        Assert.StartsWith("Step Number 1; Step Status: Done; End of Step Condition: 3 registrations;", lines.First(Function(l) l.StartsWith("Step Number 1")))
        ' The "&&&" marker rows of the saved file are not carried into the export.
        Assert.DoesNotContain(lines, Function(l) l.StartsWith("&&&"))
        Assert.Contains(lines, Function(l) l.StartsWith("Registration" & vbTab & "1" & vbTab & "1" & vbTab))
    End Sub

    <Fact>
    Public Sub Excel_AsksToSaveFirstAndNoWritesNothing()
        Dim xls As String = Path.Combine(Path.GetTempPath(), "unsaved.xls")
        If File.Exists(xls) Then File.Delete(xls)
        Ui.Run(AddressOf FileTests.Fill_Experiment)
        Ui.ClearDialogs()
        Ui.Expect(Click("No"))
        Ui.Run(Sub() Experiments.PressToolbar(fResponse.tbbExcel))
        Assert.Equal(New String() {"You must save Experiment prior to opening it with MS Excel." & vbCrLf & vbCrLf & "Do you want to save Experiment?"}, Ui.Dialogs.ToArray)
        Assert.False(File.Exists(xls))
        ' Ui.Eval reads the flag on the program's thread; declining the save leaves it set.
        Assert.True(Ui.Eval(Function() ExpIsChanged))
    End Sub

End Class
