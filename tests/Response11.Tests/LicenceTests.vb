Imports Microsoft.Win32

<Collection("Program")>
Public Class LicenceTests

    ''' <summary>
    ''' The trial's remaining time as the program keeps it in this profile: the one value it writes
    ''' under its "Source" settings.
    ''' </summary>
    Private Const TrialKey As String = "Software\VB and VBA Program Settings\Microsoft Visual Basic AddIns\Source"

    <Fact>
    Public Sub Start_WithTheTrialOver_AsksForAKeyRefusesAMadeUpOneAndRunsNothing()
        Dim serial As String = Nothing
        Ui.Run(Sub()
                   Experiments.Blank()
                   Experiments.AddStep("RegQuantity=1")
                   Experiment_SetChanged(False)
               End Sub)
        Dim name As String = Nothing
        Dim original As Object = Nothing
        Using key As RegistryKey = Registry.CurrentUser.OpenSubKey(TrialKey)
            name = key.GetValueNames().Single()
            original = key.GetValue(name)
        End Using
        Try
            ' No time left: the program itself reads its stored state again.
            Registry.SetValue("HKEY_CURRENT_USER\" & TrialKey, name, "99999999")
            Assert.False(Ui.Eval(Function() HDC_Verify(True)))
            Ui.ClearDialogs()
            Ui.Expect(Fill(Of frmKey)(Sub(f)
                                          serial = f.tSerNum.Text
                                          f.tRegKey.Text = "0123456789ABCDEF"
                                      End Sub, "OK"),
                      Click("Cancel"), Click("OK"))
            Ui.Run(Sub() fResponse.mnuExpStart.PerformClick())
            Assert.Equal(3, Ui.Dialogs.Count)
            Assert.Equal("Регистрация", Ui.Dialogs(0))
            Assert.StartsWith("Ключ введен неправильно или неприменим", Ui.Dialogs(1))
            Assert.StartsWith("Thank you for using this program!", Ui.Dialogs(2))
            Assert.Matches("^[0-9A-F]{8,}$", serial)
            Ui.Run(Sub()
                       Assert.Equal(stStepStatus.StepNew, ExpSteps(0).Data.StepStatus)
                       Assert.Equal(0, ExpSteps(0).ResRegNumber)
                       Assert.Equal("New", fResponse.txtStatus.Text)
                       ' The refused key's dialog and its messages leave the main window taking input.
                       Assert.True(fResponse.Enabled)
                   End Sub)
        Finally
            Registry.SetValue("HKEY_CURRENT_USER\" & TrialKey, name, original)
            Assert.True(Ui.Eval(Function() HDC_Verify(True)))
        End Try
    End Sub

End Class
