' Keeps the experiment's shared state and runs its lifecycle: starting a blank or scenario-based
' experiment, saving it to and loading it from a comma-separated text file, resetting and
' summarising step statuses, preparing and starting or stopping execution, and exporting to Excel.
' Experiment_ToFile writes the file through WRsys, WR1 and WR2, and Experiment_FromFile reads it
' back through RDsys, RD1 and RD2, all on file number 1, so the two must keep the same record
' order field by field. Machine records begin with the marker "&&&" followed by a name or step
' index. The human-readable lines between them are skipped on read with LineInput. State lives in
' module fields such as ExpSteps, ExpStatus and ExpIsChanged and in fResponse controls, where
' txtExperiment.Text holds the file name and its Tag the directory.
Option Strict Off
Option Explicit On 
Imports VB = Microsoft.VisualBasic
Imports System.IO
Imports Microsoft.Win32

Module mdlExperiment
    ' IF YOU CHANGE SOMETHING - DON'T FORGET TO UPDATE DESCRIPTION in WRsys functions and read formats!

    Public Enum stExpStatus
        ExpError
        ExpNew
        ExpReady
        ExpExecuting
        ExpStopped
        ExpDone
    End Enum
    ''' <summary>
    ''' Raised with Nothing by Experiment_LoadBlank for both result types, so listeners must accept
    ''' a null result as "nothing selected".
    ''' </summary>
    Public Event Result_Selected(ByVal pRes As Experiment_Result, ByVal rType As Experiment_Result.Res_Type)
    ''' <summary>
    ''' Indexed directly by stExpStatus values, so its order must follow the enum: index 0
    ''' (ExpError) gives "Step Error" and index 5 gives "Done".
    ''' </summary>
    Public tExpStatus() As String = {"Step Error", _
      "New", "Ready", "Executing", "Stopped", "Done"}
    ''' <summary>
    ''' Experiment_SetStatus keeps this and fResponse.txtStatus in step; the loader reads it
    ''' straight from the file and then passes it to Experiment_SetStatus.
    ''' </summary>
    Public ExpStatus As stExpStatus = stExpStatus.ExpNew
    ''' <summary>
    ''' Lets other modules raise this module's event, since a VB module event can only be raised
    ''' from inside the module.
    ''' </summary>
    Public Sub Experiment_RaiseResultSelectedEvent(ByVal pRes As Experiment_Result, ByVal rType As Experiment_Result.Res_Type)
        RaiseEvent Result_Selected(pRes, rType)
    End Sub
    ''' <summary>
    ''' Returns every piece of experiment state to empty: no steps, cleared result selections and
    ''' charts, reset channels and step grid, and empty names. It ends with status New, the current
    ''' time and the changed flag cleared. Experiment_FromFile also calls it before reading, and
    ''' again after a failed read.
    ''' </summary>
    Public Sub Experiment_LoadBlank()

        ' With ExpSteps set to Nothing, the other routines here take their "no steps" path, where
        ' the upper bound is treated as -1.
        ExpSteps = Nothing

        Experiment_RaiseResultSelectedEvent(Nothing, Experiment_Result.Res_Type.ADC_Results)
        Experiment_RaiseResultSelectedEvent(Nothing, Experiment_Result.Res_Type.Sync_Results)
        MultiCharts_SendMessageToAll(fResponse.tabResults, MultiChart.WMessages.chReset)
        MultiCharts_SendMessageToAll(fResponse.tabResults, MultiChart.WMessages.chSaveScales)
        Set_Default_LogicalChannels()
        fResponse.Refresh_Channels()
        Charts_Reset()

        MultiChart.MultiChart_RaiseEvent_ViewFinderAction(MultiChart.VF_Action.vfAllSet, 1, MultiChart.VF_Type.vfRegistration)
        MultiChart.MultiChart_RaiseEvent_ViewFinderAction(MultiChart.VF_Action.vfAllSet, 1, MultiChart.VF_Type.vfSyncPeriods)
        MultiChart.MultiChart_RaiseEvent_ViewFinderAction(MultiChart.VF_Action.vfNewPoint, 0, MultiChart.VF_Type.vfRegistration)
        MultiChart.MultiChart_RaiseEvent_ViewFinderAction(MultiChart.VF_Action.vfNewPoint, 0, MultiChart.VF_Type.vfSyncPeriods)
        MultiChart.MultiChart_RaiseEvent_ViewFinderAction(MultiChart.VF_Action.vfAllRemove, 0, MultiChart.VF_Type.vfRegistration)
        MultiChart.MultiChart_RaiseEvent_ViewFinderAction(MultiChart.VF_Action.vfAllRemove, 0, MultiChart.VF_Type.vfSyncPeriods)

        ' Every chart channel selector, from 0 to Max_Chart inclusive, is set to index LC_Max.
        For cmbInd As Integer = 0 To Max_Chart
            cmbChannel(cmbInd).SelectedIndex = LC_Max
        Next

        fResponse.dstExperiment.Tables(0).Rows.Clear()
        fResponse.dgrSteps.Refresh()

        fResponse.txtScenario.Text = ""
        fResponse.txtExperiment.Text = ""
        fResponse.txtExperiment.Tag = ""
        fResponse.txtComment.Lines = New String() {} ' Mono refuses Nothing here

        ' Experiment_SetDateTime stores the full Date in txtDate.Tag, and that Tag is what the
        ' save routine writes.
        Experiment_SetDateTime(Now)
        Experiment_SetStatus(stExpStatus.ExpNew)
        fResponse.txtExecutor.Focus()
        Experiment_SetChanged(False)

    End Sub
    Public Sub Experiment_LoadNormalOrBlank()
        ' The settings store full file paths (see Ask_ExperimentFile), so only the directory part
        ' is used; the default scenario folder ends in "\" so that it is kept whole.
        Dim direct As String = Path.GetDirectoryName(GetSetting(Assembly_Name, "Settings", "ExperimentFilePath", "."))
        ' Worked case: with no settings stored and a directory of "C:\Exp", the default is
        ' "C:\Exp\Scenario\", GetDirectoryName gives "C:\Exp\Scenario", and the file looked for is
        ' "C:\Exp\Scenario\Normal.csv".
        Dim ScenariosDir As String = Path.GetDirectoryName(GetSetting(Assembly_Name, "Settings", "ScenarioFilePath", direct & "\Scenario\"))
        Dim fname As String = ScenariosDir & "\Normal.csv"
        If System.IO.File.Exists(fname) Then
            ' Reset_Scenario False keeps the loaded step statuses and results, and only stamps the
            ' current time.
            Experiment_LoadScenarioOf(fname, False)
        Else
            Experiment_LoadBlank()
        End If
    End Sub
    ''' <summary>
    ''' Loads a saved experiment as a template for a new one. The source file's name becomes the
    ''' scenario name, the experiment name is cleared so the next Save goes through Save As, and the
    ''' executor typed before loading is kept.
    ''' </summary>
    Public Sub Experiment_LoadScenarioOf(ByVal fname As String, Optional ByVal Reset_Scenario As Boolean = True)

        Dim prevExecutor As String

        ' Captured first because Experiment_FromFile overwrites txtExecutor with the executor
        ' stored in the file.
        prevExecutor = fResponse.txtExecutor.Text

        ' On failure Experiment_FromFile has already shown the error and loaded a blank
        ' experiment, so nothing more is changed here.
        If Not Experiment_FromFile(fname) Then Exit Sub

        ' Right after loading, txtExperiment holds the source file's name without extension, and
        ' that name is recorded as the scenario.
        fResponse.txtScenario.Text = fResponse.txtExperiment.Text
        If Reset_Scenario Then
            ' Experiment_Reset sets all steps back to New and stamps the current time. The else
            ' branch keeps step statuses and only updates the time.
            Experiment_Reset()
        Else
            Experiment_SetDateTime(Now)
        End If

        ' With the name empty, Experiment_Save falls through to Experiment_SaveAs, so the source
        ' file cannot be overwritten by accident.
        fResponse.txtExperiment.Text = ""
        fResponse.txtExecutor.Text = prevExecutor

        fResponse.txtExecutor.Focus()
        Experiment_SetChanged(False)
    End Sub
    ''' <summary>
    ''' Saves under the current name and directory, or asks for a file when the experiment has no
    ''' name yet. It returns True only when the file was written.
    ''' </summary>
    Public Function Experiment_Save() As Boolean
        If fResponse.txtExperiment.Text = "" Then Return Experiment_SaveAs()

        ' A separator is added only when the directory lacks one: Tag "C:\Data" with name "Run1"
        ' gives "C:\Data\Run1.csv", and Tag "C:\" gives "C:\Run1.csv".
        Return Experiment_ToFile(fResponse.txtExperiment.Tag & IIf(Right(fResponse.txtExperiment.Tag, 1) = "\", "", "\") & fResponse.txtExperiment.Text & ".csv")
    End Function
    Public Function Experiment_SaveAs() As Boolean
        Dim fname As String

        ' The suggested file name is the experiment name, or the scenario name for an experiment
        ' that has never been saved.
        fname = CStr(IIf(fResponse.txtExperiment.Text = "", fResponse.txtScenario.Text, fResponse.txtExperiment.Text))

        fResponse.dlgSaveFile.FileName = fname
        ' The setting holds the full path of the last opened experiment, so only its directory is
        ' used as the start folder.
        fResponse.dlgSaveFile.InitialDirectory = Path.GetDirectoryName(GetSetting(Assembly_Name, "Settings", "ExperimentFilePath", "."))
        If fResponse.dlgSaveFile.ShowDialog <> Windows.Forms.DialogResult.OK Then Return False
        fname = fResponse.dlgSaveFile.FileName
        ' Experiment_ToFile reports its own errors, so a failed write just returns False; a
        ' cancelled dialog also returns False.
        If Not Experiment_ToFile(fname) Then Return False
        Return True
    End Function
    ''' <summary>
    ''' Shows the open dialog for either an experiment or a scenario source, remembers the chosen
    ''' full path under the matching setting, and returns it. It returns "" when the dialog is
    ''' cancelled.
    ''' </summary>
    Public Function Ask_ExperimentFile(ByVal IsScenario As Boolean) As String
        fResponse.dlgOpenFile.FileName = ""
        fResponse.dlgOpenFile.InitialDirectory = Path.GetDirectoryName(GetSetting(Assembly_Name, "Settings", CStr(IIf(IsScenario, "ScenarioFilePath", "ExperimentFilePath")), "."))
        fResponse.dlgOpenFile.Title = CStr(IIf(IsScenario, "Select Experiment to take Scenario from", "Select Experiment to Open"))
        If fResponse.dlgOpenFile.ShowDialog <> DialogResult.OK Then Return ""

        ' The whole file path is stored, which is why every reader of these settings applies
        ' Path.GetDirectoryName.
        SaveSetting(Assembly_Name, "Settings", CStr(IIf(IsScenario, "ScenarioFilePath", "ExperimentFilePath")), fResponse.dlgOpenFile.FileName)
        Return fResponse.dlgOpenFile.FileName

    End Function
    ''' <summary>
    ''' Writes the experiment in format version 11. The order is: header, global settings, readable
    ''' summary, comment lines, the LC entries, chart settings, MultiCharts data, then each step's
    ''' parameters and results, and an end marker. Experiment_FromFile reads the same order, so any
    ''' field added here must be added there at the same place.
    ''' </summary>
    Public Function Experiment_ToFile(ByVal fname As String) As Boolean
        Dim i As Integer, j As Integer, k As Integer
        Dim ResIndex As Integer, StepInd As Integer
        Dim LastResPoint As Integer
        Dim pRes As Experiment_Result

        fResponse.Cursor = Cursors.WaitCursor
        fResponse.Refresh()

        ' Only the FileOpen call runs under Resume Next. A failed open jumps to ToFileEr, which
        ' skips FileClose because no file was opened.
        On Error Resume Next
        ' File number 1 is hard-coded and shared by the WR* and RD* helpers, so only one
        ' experiment file can be open through them at a time.
        FileOpen(1, fname, OpenMode.Output, OpenAccess.Write, OpenShare.LockReadWrite)
        If Err.Number <> 0 Then GoTo ToFileEr

        ' From here on, any write error closes file 1 before the message is shown.
        On Error GoTo ToFileEr1

        ' The leading empty line is what Experiment_FromFile discards with its first LineInput.
        WriteLine(1)
        ' The version number 11 here must match the upper limit checked on read and the
        ' version-dependent branches in Experiment_FromFile.
        WRsys("Response Data File", 11) ' DON'T FORGET TO UPDATE DESCRIPTION

        WRsys("InputChannels", InputChannels)
        WRsys("OutputChannels", OutputChannels)
        WRsys("FirstInputChannel", FirstInputChannel)
        WRsys("FirstOutputChannel", FirstOutputChannel)

        WRsys("ExpSyncSampling", ExpSyncSampling)
        WRsys("ExpRegPoints", ExpRegPoints)
        WRsys("ExpADCFrequency", ExpADCFrequency)
        WRsys("ExpStatus", ExpStatus)

        ' The full date and time from txtDate.Tag is the value that gets read back. The "Date:"
        ' line below only serves human readers.
        WRsys("Date", fResponse.txtDate.Tag)

        ' These label-value lines are for a person reading the file or the Excel sheet. The loader
        ' keeps only Executor and Scenario from them.
        WR2("Experiment:", Path.GetFileNameWithoutExtension(fname))
        WR2("Date:", fResponse.txtDate.Tag)
        WR2("Status:", tExpStatus(ExpStatus))
        WR2("Executor:", fResponse.txtExecutor.Text)
        WR2("Scenario:", fResponse.txtScenario.Text)
        WR1("Description:")

        ' The upper bound is written, not the count, so an empty comment writes -1 and the read
        ' loop then runs zero times.
        WRsys("MaxCommentLine", fResponse.txtComment.Lines.GetUpperBound(0))
        For i = 0 To fResponse.txtComment.Lines.GetUpperBound(0)
            WR1(fResponse.txtComment.Lines(i))
        Next
        ' The stored upper bound is followed by one "&&&" line per LC entry, 12 fields each, with
        ' the color stored as an ARGB integer.
        WRsys("LastChannel", LC.GetUpperBound(0))
        For i = 0 To LC.GetUpperBound(0)
            WriteLine(1, "&&&", i, LC(i).Data.Type, LC(i).Data.Number, LC(i).Data.Name, LC(i).Data.ADCChannelNumber, _
            LC(i).Data.ADCChannelRange, LC(i).Data.UserLevelOf0, LC(i).Data.UnitsPerVolt, LC(i).Data.ADCChannelThreshold, _
            LC(i).Data.ChartColor.ToArgb, LC(i).Data.UserUnit)
        Next

        WRsys("Max_Chart", Max_Chart)
        For i = 0 To Max_Chart
            ' The second field written is LC_Max for every chart; on read, that field goes into
            ' ChartChannel(i).
            WriteLine(1, "&&&", i, LC_Max, mdlCharts.ChartScale(i), mdlCharts.ChartDot(i), mdlCharts.ChartColor(i).ToArgb)
        Next

        ' MultiCharts data sits between the chart settings and the steps. Version 11 files are
        ' read back with MultiCharts_FromFile at this same position.
        MultiCharts_ToFile(fResponse.tabResults)

        LastResPoint = -1
        ' -1 means no steps, so the loop below is skipped and only the end-of-file marker follows.
        If Not ExpSteps Is Nothing Then LastResPoint = ExpSteps.GetUpperBound(0)
        WRsys("Max_Experiment", LastResPoint)
        ' This header line and each step's summary line are read back with LineInput and thrown
        ' away.
        WriteLine(1, "Steps Conditions and Results:")
        For StepInd = 0 To LastResPoint
            WriteLine(1, "Step Number " & ExpSteps(StepInd).Data.StepNumber & _
            "; Step Status: " & mdlStep.tStepStatus(ExpSteps(StepInd).Data.StepStatus) & _
            "; End of Step Condition: " & ExpSteps(StepInd).Type_String & _
            "; Registration: " & ExpSteps(StepInd).Registration_String & _
            "; Synchronization: " & ExpSteps(StepInd).Synchronization_String & _
            "; " & LC(FirstOutputChannel).Name & ": " & ExpSteps(StepInd).OutputChannel_String(0) & _
            "; " & LC(LastOutputChannel).Name & ": " & ExpSteps(StepInd).OutputChannel_String(1) & _
            "; Frequency Detection: " & ExpSteps(StepInd).FrequencyDetection_String)

            ' Field order of the step's Data record. Experiment_FromFile reads RegPeriod into a
            ' scratch value and assigns it only after RegSync is known.
            WriteLine(1, "&&&", StepInd, "Data", ExpSteps(StepInd).Data.StepStatus, _
            ExpSteps(StepInd).Data.StepNumber, ExpSteps(StepInd).Data.StepType, _
            ExpSteps(StepInd).Data.StepDuration, ExpSteps(StepInd).Data.RegMode, ExpSteps(StepInd).Data.RegQuantity, _
            ExpSteps(StepInd).Data.RegDuration, ExpSteps(StepInd).Data.RegPeriod, ExpSteps(StepInd).Data.RegSync, _
            ExpSteps(StepInd).Data.RegDelay, ExpSteps(StepInd).Data.SyncMode, ExpSteps(StepInd).Data.SyncSource, _
            ExpSteps(StepInd).Data.SyncLevel, ExpSteps(StepInd).Data.SyncEdge, ExpSteps(StepInd).Data.SyncStorePeriods, _
            ExpSteps(StepInd).Data.SyncTimeout, ExpSteps(StepInd).Data.StepText)

            WriteLine(1, "&&&", StepInd, "Pulse0", ExpSteps(StepInd).Pulse0.Mode, _
            ExpSteps(StepInd).Pulse0.Width, ExpSteps(StepInd).Pulse0.Amplitude, ExpSteps(StepInd).Pulse0.Period, _
            ExpSteps(StepInd).Pulse0.Type, ExpSteps(StepInd).Pulse0.SeriesQuantity, _
            ExpSteps(StepInd).Pulse0.SeriesPeriod, ExpSteps(StepInd).Pulse0.SeriesType, _
            ExpSteps(StepInd).Pulse0.Sync, ExpSteps(StepInd).Pulse0.Delay)

            WriteLine(1, "&&&", StepInd, "Pulse1", ExpSteps(StepInd).Pulse1.Mode, _
            ExpSteps(StepInd).Pulse1.Width, ExpSteps(StepInd).Pulse1.Amplitude, ExpSteps(StepInd).Pulse1.Period, _
            ExpSteps(StepInd).Pulse1.Type, ExpSteps(StepInd).Pulse1.SeriesQuantity, _
            ExpSteps(StepInd).Pulse1.SeriesPeriod, ExpSteps(StepInd).Pulse1.SeriesType, _
            ExpSteps(StepInd).Pulse1.Sync, ExpSteps(StepInd).Pulse1.Delay)

            WriteLine(1, "&&&", StepInd, "Frequency Detection", ExpSteps(StepInd).Data.FrequencySamplePeriod, _
            ExpSteps(StepInd).Data.FrequencyPeriods)

            ' All registration results of the step are written first and all synchronization
            ' results after them. Each group is numbered from 1 on its own through ResIndex.
            pRes = ExpSteps(StepInd).pResFirst
            ResIndex = 1
            While Not (pRes Is Nothing)
                With pRes
                    If .Type = Experiment_Result.Res_Type.ADC_Results Then
                        ' One line per channel from 0 to LastChannel. It holds label, step number,
                        ' result index, start values, channel index, name and frequency, then
                        ' ExpRegPoints samples, with the last written by WriteLine to end the
                        ' line.
                        For k = 0 To LastChannel
                            Write(1, "Registration", ExpSteps(StepInd).Data.StepNumber, ResIndex, .StartedAt, .StartedDate, k, LC(k).Data.Name, pRes.Frequency(k))
                            For j = 0 To ExpRegPoints - 2
                                Write(1, .UserData(k, j))
                            Next j
                            WriteLine(1, .UserData(k, ExpRegPoints - 1))
                        Next k
                        ResIndex = ResIndex + 1
                    End If
                    pRes = .pNext
                End With
            End While

            pRes = ExpSteps(StepInd).pResFirst
            ResIndex = 1
            While Not (pRes Is Nothing)
                With pRes
                    If .Type = Experiment_Result.Res_Type.Sync_Results Then
                        ' Synchronization lines have the same leading columns as registration
                        ' lines, with channel -1, a fixed name and a 0 frequency, so both kinds
                        ' line up in the same spreadsheet columns.
                        Write(1, "Synchronization Periods", ExpSteps(StepInd).Data.StepNumber, ResIndex, .StartedAt, .StartedDate, -1, "Synchronization Periods", 0)
                        For j = 0 To ExpRegPoints - 2
                            Write(1, .SyncPeriods(j))
                        Next j
                        WriteLine(1, .SyncPeriods(ExpRegPoints - 1))
                        ResIndex = ResIndex + 1
                    End If
                    pRes = .pNext
                End With
            End While
            ' The step index after the marker is checked on read to confirm the results of the
            ' right step have ended.
            WRsys("[End Of Results]", StepInd)
        Next StepInd
        WRsys("[End Of File]", True)

        FileClose(1)
        ' Storing the name and directory here makes later Experiment_Save calls write to this same
        ' file.
        fResponse.txtExperiment.Text = Path.GetFileNameWithoutExtension(fname)
        fResponse.txtExperiment.Tag = Path.GetDirectoryName(fname)
        Experiment_SetChanged(False)
        fResponse.Cursor = Cursors.Arrow
        Return True
' Reached only after the file is open, so it must be closed before the shared message below.
ToFileEr1:
        FileClose(1)
ToFileEr:

        MsgBox("Error saving Experiment to file '" & fname & "':" & vbCrLf & Err.Description, MsgBoxStyle.Critical)
        fResponse.Cursor = Cursors.Arrow
        Return False
    End Function
    ''' <summary>
    ''' Writes one machine record: "&amp;&amp;&amp;", the name and the value. WriteLine quotes
    ''' strings and separates fields with commas.
    ''' </summary>
    Public Sub WRsys(ByVal name As String, ByVal value As Object)
        WriteLine(1, "&&&", name, value)
    End Sub
    Public Sub WR1(ByVal v As String)
        WriteLine(1, v)
    End Sub
    Public Sub WR2(ByVal v1 As String, ByVal v2 As Object)
        WriteLine(1, v1, v2)
    End Sub
    ''' <summary>
    ''' Writes the marker, the name, the upper bound and all elements on one line. The last element
    ''' goes through WriteLine to end the record; RDArray reads this layout back.
    ''' </summary>
    Public Sub WRArray(ByVal arName As String, ByVal ar As Array)
        Dim i As Integer

        Write(1, "&&&", arName, ar.GetUpperBound(0))
        For i = 0 To ar.GetUpperBound(0) - 1
            Write(1, ar(i))
        Next i
        WriteLine(1, ar(ar.GetUpperBound(0)))
    End Sub
    ''' <summary>
    ''' Reads a file written by Experiment_ToFile, accepting format versions up to 11 and converting
    ''' older layouts where fields differ. Any mismatch in markers, names or indices raises an
    ''' error. The error path closes the file, shows the message and loads a blank experiment, so a
    ''' failed read never leaves partial data.
    ''' </summary>
    Public Function Experiment_FromFile(ByVal fname As String) As Boolean
        Dim r As String, i As Integer, j As Integer
        Dim StepInd As Integer
        Dim FileVersion As Integer
        Dim LastResPoint As Integer
        Dim FileLastChannel As Integer
        Dim Date_Value As Date
        Dim AdcChannelNumber As Integer
        Dim FileInputChannels As Integer
        Dim Test As Integer
        Dim DoubleValue As Double
        Dim IntValue As Integer
        Dim pRes As Experiment_Result
        Dim ResType As String

        fResponse.Cursor = Cursors.WaitCursor

        On Error Resume Next
        FileOpen(1, fname, OpenMode.Input, OpenAccess.Read, OpenShare.LockRead)
        If Err.Number <> 0 Then GoTo FromFileEr

        ' Experiment_LoadBlank runs without a local handler, so an error inside it goes to the
        ' caller and does not show the file-read message.
        On Error GoTo 0
        Experiment_LoadBlank()

        On Error GoTo FromFileEr1
        ' Discards the empty first line written by Experiment_ToFile.
        r = LineInput(1)
        RDsys("Response Data File", FileVersion)
        ' Files newer than this reader are refused before any of their fields are used.
        If FileVersion > 11 Then Err.Raise(vbObjectError + 513, , "Unsupported Response Data File Version: " & CStr(FileVersion))
        RDsys("InputChannels", FileInputChannels)
        RDsys("OutputChannels", IntValue)
        ' IntValue serves as scratch here and in many reads below. These values are read
        ' only to keep the stream position.
        RDsys("FirstInputChannel", IntValue)
        RDsys("FirstOutputChannel", IntValue)

        RDsys("ExpSyncSampling", ExpSyncSampling)
        RDsys("ExpRegPoints", ExpRegPoints)
        RDsys("ExpADCFrequency", ExpADCFrequency)
        ' Older files are read through this field for position only, and their frequency is forced
        ' to the fixed value.
        If FileVersion < 11 Then ExpADCFrequency = 200

        RDsys("ExpStatus", ExpStatus)
        Experiment_SetStatus(ExpStatus)

        RDsys("Date", Date_Value)
        Experiment_SetDateTime(Date_Value)

        ' The readable copies of name, date and status go into scratch; the name comes from the
        ' file path and the date from the "Date" record.
        RD2("Experiment:", r)
        RD2("Date:", r)
        RD2("Status:", r)
        ' The executor value is taken as the rest of the line and passed through Remove_Delimiter
        ' with a quote character, so a value with commas is kept whole.
        RD1("Executor:")
        fResponse.txtExecutor.Text = Remove_Delimiter(LineInput(1), """")
        RD2("Scenario:", fResponse.txtScenario.Text)
        RD1("Description:")

        RDsys("MaxCommentLine", IntValue)
        ' IntValue is the stored upper bound. For -1 no lines are read; otherwise lines are joined
        ' with line breaks, the first without a leading break.
        For i = 0 To IntValue
            fResponse.txtComment.Text = fResponse.txtComment.Text & IIf(i = 0, "", vbCrLf) & Remove_Delimiter(LineInput(1), """")
        Next

        RDsys("LastChannel", FileLastChannel)
        ' The loop follows the file's own upper bound, and each entry finds its slot from its
        ' stored type and number, not from its position in the file.
        For i = 0 To FileLastChannel
            RD1("&&&")
            RD1(i)
            Input(1, Test) ' Log Type
            Input(1, AdcChannelNumber)
            ' Type 0 maps straight to its number, and other types are offset by
            ' FirstOutputChannel. For example, type 1 with number 1 and FirstOutputChannel 16 goes
            ' to slot 17.
            j = IIf(Test = 0, AdcChannelNumber, FirstOutputChannel + AdcChannelNumber)
            LC(j).Data.Type = Test
            LC(j).Data.Number = AdcChannelNumber
            Input(1, LC(j).Name)
            ' A name still equal to the old default for its type and number is replaced by the
            ' current default, so files saved with the old default name get the current one.
            If Trim(LC(j).Name) = Default_LCName_v10(Test, AdcChannelNumber) Then
                LC(j).Name = Default_LCName_v11(Test, AdcChannelNumber)
            End If
            ' Older files carry one more field at this position, which is read and discarded.
            If FileVersion < 11 Then Input(1, r)
            Input(1, LC(j).ADCChannelNumber)
            Input(1, LC(j).ADCChannelRange)
            Input(1, DoubleValue)
            LC(j).UserLevelOf0 = CStr(DoubleValue)
            Input(1, DoubleValue)
            LC(j).UnitsPerVolt = CStr(DoubleValue)
            ' Threshold and chart color exist only from version 11. In older files these keep the
            ' values left by Experiment_LoadBlank.
            If FileVersion >= 11 Then
                Input(1, DoubleValue)
                LC(j).ADCChannelThreshold = CStr(DoubleValue)
                Input(1, IntValue)
                LC(j).Data.ChartColor = Color.FromArgb(IntValue)
            End If
            ' The unit is the rest of the line, so it must stay the last field of the record.
            LC(j).Data.UserUnit = Remove_Delimiter(LineInput(1), """")
            LC(j).Set_UserRange(False)
        Next i
        ' When a DAQ session can be opened, both analog outputs are set to the CodeOf0 of their LC
        ' entries, and the session is then closed.
        If DAQ_SessionOpen(False) Then
            DAQ_DACSetPoint(0, LC(FirstOutputChannel).Data.CodeOf0)
            DAQ_DACSetPoint(1, LC(LastOutputChannel).Data.CodeOf0)
            DAQ_SessionClose(False, False, False)
        End If
        fResponse.Refresh_Channels()
        ' The stored count goes to scratch, and the loop uses the current Max_Chart.
        RDsys("Max_Chart", IntValue)
        For i = 0 To Max_Chart
            RD1("&&&")
            RD1(i)
            Input(1, ChartChannel(i))
            Input(1, ChartScale(i))
            Input(1, ChartDot(i))
            Input(1, IntValue)
            ChartColor(i) = Color.FromArgb(IntValue)
        Next
        ' Only version 11 files hold MultiCharts data; older ones just reset the charts and save
        ' their scales.
        If FileVersion >= 11 Then
            MultiCharts_DestroyAllPages(fResponse.tabResults)
            MultiCharts_FromFile(fResponse.tabResults)
        Else
            MultiCharts_SendMessageToAll(fResponse.tabResults, MultiChart.WMessages.chReset)
            MultiCharts_SendMessageToAll(fResponse.tabResults, MultiChart.WMessages.chSaveScales)
        End If
        fResponse.Refresh()
        LastResPoint = -1
        RDsys("Max_Experiment", LastResPoint)
        ' Skips the "Steps Conditions and Results:" header line.
        r = LineInput(1)
        ' No ReDim for -1, so ExpSteps stays Nothing as set by Experiment_LoadBlank.
        If LastResPoint >= 0 Then ReDim ExpSteps(LastResPoint)
        For StepInd = 0 To LastResPoint
            ' Skips the readable summary line written before each step's records.
            r = LineInput(1)
            RD1("&&&")
            RD1(StepInd)
            RD1("Data")
            ExpSteps(StepInd) = New Experiment_Step(StepInd + 1)
            Input(1, ExpSteps(StepInd).StepStatus)
            ' Ready and Error come from a preparation run and are not kept; such steps load as New
            ' and must be prepared again. Executing, Done and other statuses are kept.
            If ExpSteps(StepInd).Data.StepStatus = mdlStep.stStepStatus.StepReady Or ExpSteps(StepInd).Data.StepStatus = mdlStep.stStepStatus.StepError Then
                ExpSteps(StepInd).Data.StepStatus = mdlStep.stStepStatus.StepNew
            End If
            Input(1, ExpSteps(StepInd).StepNumber)
            Input(1, ExpSteps(StepInd).StepType)
            Input(1, ExpSteps(StepInd).StepDuration(False))
            Input(1, ExpSteps(StepInd).RegMode)
            Input(1, ExpSteps(StepInd).RegQuantity)
            Input(1, ExpSteps(StepInd).Data.RegDuration)
            ' RegPeriod is held in r until RegSync has been read, because old files convert it
            ' differently depending on RegSync.
            Input(1, r)
            Input(1, ExpSteps(StepInd).Data.RegSync)
            Input(1, ExpSteps(StepInd).RegDelay)
            If FileVersion >= 11 Then ' RegPeriod is string
                ExpSteps(StepInd).RegPeriod = r
            Else
                ' For old files a synchronized step gets period 0, and otherwise the stored number
                ' is used.
                ExpSteps(StepInd).Data.RegPeriod = CInt(IIf(ExpSteps(StepInd).Data.RegSync, 0, r))
            End If
            Input(1, ExpSteps(StepInd).SyncMode)
            Input(1, IntValue)
            ' Channel indices at or above the file's input count are shifted to the output range.
            ' With 8 inputs in the file and FirstOutputChannel 16, stored 8 becomes 16.
            If IntValue >= FileInputChannels Then IntValue += FirstOutputChannel - FileInputChannels
            ExpSteps(StepInd).SyncSource = CStr(IntValue)
            Input(1, ExpSteps(StepInd).Data.SyncLevel)
            Input(1, ExpSteps(StepInd).SyncEdge)
            Input(1, ExpSteps(StepInd).Data.SyncStorePeriods)
            Input(1, ExpSteps(StepInd).SyncTimeout)
            ExpSteps(StepInd).StepText = Remove_Delimiter(LineInput(1), """")
            RD1("&&&")
            RD1(StepInd)
            RD1("Pulse0")
            Input(1, ExpSteps(StepInd).PulseMode0)
            Input(1, r)
            ' From version 11 the width text is kept as stored. Older numeric widths are scaled by
            ' 1000, so "5" becomes "5000".
            ExpSteps(StepInd).PulseWidth0 = CStr(IIf(FileVersion >= 11, r, CInt(r) * 1000))
            Input(1, ExpSteps(StepInd).Pulse0.Amplitude)
            Input(1, r)
            Input(1, ExpSteps(StepInd).PulseType0)
            ' Version 11 files store a period, and older files a frequency, each given to its own
            ' property.
            If FileVersion >= 11 Then
                ExpSteps(StepInd).PulsePeriod0 = r
            Else
                ExpSteps(StepInd).PulseFreq0 = r
            End If
            Input(1, ExpSteps(StepInd).PulseSeriesQuantity0)
            Input(1, r)
            Input(1, ExpSteps(StepInd).PulseSeriesType0)
            Input(1, ExpSteps(StepInd).Pulse0.Sync)
            ' The series period was read into r before type and sync, and is assigned here once
            ' those are in, keeping the file's column order.
            ExpSteps(StepInd).PulseSeriesPeriod0 = r
            Input(1, ExpSteps(StepInd).PulseDelay0)

            RD1("&&&")
            RD1(StepInd)
            RD1("Pulse1")
            Input(1, ExpSteps(StepInd).PulseMode1)
            Input(1, r)
            ExpSteps(StepInd).PulseWidth1 = CStr(IIf(FileVersion >= 11, r, CInt(r) * 1000))
            Input(1, ExpSteps(StepInd).Pulse1.Amplitude)
            Input(1, r)
            Input(1, ExpSteps(StepInd).PulseType1)
            If FileVersion >= 11 Then
                ExpSteps(StepInd).PulsePeriod1 = r
            Else
                ExpSteps(StepInd).PulseFreq1 = r
            End If
            Input(1, ExpSteps(StepInd).PulseSeriesQuantity1)
            Input(1, r)
            Input(1, ExpSteps(StepInd).PulseSeriesType1)
            Input(1, ExpSteps(StepInd).Pulse1.Sync)
            ExpSteps(StepInd).PulseSeriesPeriod1 = r
            Input(1, ExpSteps(StepInd).PulseDelay1)
            ' Only version 11 writes the frequency-detection record.
            If FileVersion >= 11 Then
                RD1("&&&")
                RD1(StepInd)
                RD1("Frequency Detection")
                Input(1, ExpSteps(StepInd).FrequencySamplePeriod)
                Input(1, ExpSteps(StepInd).FrequencyPeriods)
            End If
            ' Test counts channels within the current registration result. At 0 a new result is
            ' created, so a result's channel lines must be read as one unbroken run.
            Test = 0
            Do
                Input(1, r)
                Select Case r
                    Case "&&&"
                        ' A "&&&" first field can only be this step's end marker, and its index
                        ' must equal StepInd.
                        RD2("[End Of Results]", StepInd)
                        Exit Do
                    Case "Registration"
                        If Test = 0 Then
                            pRes = New Experiment_Result(Experiment_Result.Res_Type.ADC_Results, ExpRegPoints, ADCPBlockChannels, 0, #12:00:00 AM#, ExpSteps(StepInd))
                            ReDim pRes.UserData(LastChannel, ExpRegPoints - 1)
                        End If
                        RD1(ExpSteps(StepInd).Data.StepNumber)
                        Input(1, IntValue)
                        Input(1, pRes.StartedAt)
                        If FileVersion >= 11 Then Input(1, pRes.StartedDate)
                        RD1(Test)
                        Input(1, ResType) ' Log Type
                        If FileVersion >= 11 Then
                            Input(1, pRes.Frequency(Test))
                        Else
                            Input(1, DoubleValue)
                        End If
                        ' Amplitude becomes the largest absolute sample: samples -3, 2 and 1 give
                        ' 3.
                        pRes.Amplitude(Test) = 0
                        For j = 0 To ExpRegPoints - 1
                            Input(1, DoubleValue)
                            If pRes.Amplitude(Test) < Math.Abs(DoubleValue) Then
                                pRes.Amplitude(Test) = Math.Abs(DoubleValue)
                            End If
                            pRes.UserData(Test, j) = DoubleValue
                        Next j
                        ' The counter wraps back to 0 after the last channel of a result: at 10
                        ' for version 11 files, and at the file's input count for older ones.
                        Test += 1
                        If FileVersion >= 11 Then
                            Test = Test Mod 10
                        Else
                            Test = Test Mod FileInputChannels
                        End If
                        pRes.NextPoint = ExpRegPoints
                        pRes.UserDataPoints = ExpRegPoints
                    Case "Synchronization Periods"
                        ' Every synchronization line is one whole result, so a new result is
                        ' created each time.
                        pRes = New Experiment_Result(Experiment_Result.Res_Type.Sync_Results, ExpRegPoints, ADCPBlockChannels, 0, #12:00:00 AM#, ExpSteps(StepInd))
                        RD1(ExpSteps(StepInd).Data.StepNumber)
                        Input(1, IntValue)
                        Input(1, pRes.StartedAt)
                        If FileVersion >= 11 Then Input(1, pRes.StartedDate)
                        RD1(-1)
                        RD1("Synchronization Periods")
                        Input(1, DoubleValue)
                        IntValue = -1
                        For j = 0 To ExpRegPoints - 1
                            Input(1, pRes.SyncPeriods(j))
                            ' NextPoint is the index of the first zero period, so periods 5, 7, 0,
                            ' 0 give 2. With no zero it is ExpRegPoints.
                            If (IntValue = -1) AndAlso (pRes.SyncPeriods(j) = 0) Then IntValue = j
                        Next j
                        pRes.NextPoint = CInt(IIf(IntValue = -1, ExpRegPoints, IntValue))
                    Case Else
                        Err.Raise(vbObjectError + 513, , "Reading file: Not expected Type of result.")
                End Select
            Loop
            ' Cleared so the next step cannot add registration lines to a result left from this
            ' step.
            pRes = Nothing
        Next StepInd
        RDsys("[End Of File]", True)

        FileClose(1)
        fResponse.txtExperiment.Text = Path.GetFileNameWithoutExtension(fname)
        fResponse.txtExperiment.Tag = Path.GetDirectoryName(fname)
        ' The step grid, channel listeners and charts are refreshed only after the whole file has
        ' been read without error.
        fResponse.Fill_Steps()
        RaiseChangedEvent_onEveryLogicalChannel()
        Charts_LoadExperiment()
        Experiment_SetChanged(False)
        fResponse.Cursor = Cursors.Arrow
        Return True

FromFileEr1:
        FileClose(1)
FromFileEr:
        MsgBox("Error opening Experiment from file '" & fname & "':" & vbCrLf & Err.Description, MsgBoxStyle.Critical)
        ' Only version 11 reads reach MultiCharts_FromFile, so only then may partly loaded pages
        ' need removing before blanking.
        If FileVersion >= 11 Then MultiCharts_DestroyAllPages(fResponse.tabResults)
        Experiment_LoadBlank()
        fResponse.Cursor = Cursors.Arrow
        Return False

    End Function
    ''' <summary>
    ''' Reads one record from file 1 and checks that it starts with "&amp;&amp;&amp;" and the
    ''' expected name before reading the value. With Option Strict Off, a typed variable passed to
    ''' the ByRef Object parameter receives the value read.
    ''' </summary>
    Public Sub RDsys(ByVal name As String, ByRef value As Object)
        Dim r As String
        Input(1, r)
        If r <> "&&&" Then Err.Raise(vbObjectError + 513, , "Reading file: '&&&' is absent")
        Input(1, r)
        If r <> name Then Err.Raise(vbObjectError + 513, , "Reading file: '" & r & "' is got but '" & name & "' is expected.")
        Input(1, value)
    End Sub
    ''' <summary>
    ''' Checks that the next field equals v. Numeric expectations such as a step index are compared
    ''' with the text read after conversion under Option Strict Off.
    ''' </summary>
    Public Sub RD1(ByVal v As Object)
        Dim r As String
        Input(1, r)
        If (r <> v) Then Err.Raise(vbObjectError + 513, , "Reading file: '" & r & "' is got but '" & v & "' is expected.")
    End Sub
    Public Sub RD2(ByVal v1 As String, ByRef v2 As Object)
        Dim r As String
        Input(1, r)
        If r <> v1 Then Err.Raise(vbObjectError + 513, , "Reading file: '" & r & "' is got but '" & v1 & "' is expected.")
        Input(1, v2)
    End Sub
    ''' <summary>
    ''' Reads a record written by WRArray into an existing array. The stored upper bound must equal
    ''' the array's, so the array must be sized before the call.
    ''' </summary>
    Public Sub RDArray(ByVal arName As String, ByRef ar As Array)
        Dim i As Integer
        Dim v As Integer
        Dim value As Object

        RDsys(arName, v)

        If v <> ar.GetUpperBound(0) Then Err.Raise(vbObjectError + 513, , "Reading array from file: UpperBound(0)='" & CStr(v) & "' is got but '" & CStr(ar.GetUpperBound(0)) & "' is expected.")

        For i = 0 To ar.GetUpperBound(0)
            ' Each element goes through an Object variable, starting with its current value, and
            ' is written back after Input.
            value = ar(i)
            Input(1, value)
            ar(i) = value
        Next i
    End Sub
    ''' <summary>
    ''' Stamps the current time, clears the experiment name so the next Save asks for a file, and
    ''' sets every step back to New, last step first. Only when some ChangeStatus call returns True
    ''' is the experiment marked changed and the charts reloaded.
    ''' </summary>
    Public Sub Experiment_Reset()
        Experiment_SetDateTime(Now)
        fResponse.txtExperiment.Text = ""
        Dim stInd As Integer
        Dim MaxStepInd As Integer = -1
        Dim Do_Reset As Boolean = False

        If Not ExpSteps Is Nothing Then MaxStepInd = ExpSteps.GetUpperBound(0)
        For stInd = MaxStepInd To 0 Step -1
            If ExpSteps(stInd).ChangeStatus(mdlStep.stStepStatus.StepNew) Then Do_Reset = True
        Next stInd

        If Do_Reset Then
            Experiment_SetChanged(True)
            Charts_LoadExperiment()
        End If

    End Sub
    Public Sub Experiment_SetDateTime(ByVal d As Date)
        fResponse.txtDate.Tag = d
        ' The text boxes show the date and time separately, while the Tag keeps the full Date that
        ' gets saved.
        fResponse.txtDate.Text = d.Date
        fResponse.txtTime.Text = Format(d, "T")
    End Sub
    ''' <summary>
    ''' Sets back to New the step just before the first one still to execute, so that one step can
    ''' be run again.
    ''' </summary>
    Public Sub Experiment_LastDoneReset()
        Dim LastDoneInd As Integer
        Dim Result As Boolean = False
        LastDoneInd = Step_FirstToExecute() - 1
        ' -1 from Step_FirstToExecute means nothing is left to execute, so the last step is the
        ' one reset. If the first to execute is index 3, step 2 is reset; if it is 0, nothing is
        ' reset.
        If LastDoneInd = -2 Then
            If Not ExpSteps Is Nothing Then LastDoneInd = ExpSteps.GetUpperBound(0)
        End If
        If LastDoneInd >= 0 Then Result = ExpSteps(LastDoneInd).ChangeStatus(mdlStep.stStepStatus.StepNew)
        If Result Then
            Experiment_SetChanged(True)
            Charts_LoadExperiment()
        End If
    End Sub
    ''' <summary>
    ''' Sets the experiment status from the set of step statuses. The priority is Error, then
    ''' Executing, then Ready, New, Done and Stopped.
    ''' </summary>
    Public Sub Experiment_UpdateStatus()
        Dim stInd As Integer, MaxStepInd As Integer
        Dim IsNew As Boolean, IsReady As Boolean, IsError As Boolean, IsExecuting As Boolean
        Dim IsDone As Boolean

        MaxStepInd = -1
        If Not ExpSteps Is Nothing Then MaxStepInd = ExpSteps.GetUpperBound(0)

        IsNew = False
        IsReady = False
        IsError = False
        IsExecuting = False
        IsDone = False

        For stInd = 0 To MaxStepInd
            Select Case ExpSteps(stInd).Data.StepStatus
                Case mdlStep.stStepStatus.StepNew
                    IsNew = True
                Case mdlStep.stStepStatus.StepReady
                    IsReady = True
                Case mdlStep.stStepStatus.StepError
                    IsError = True
                Case mdlStep.stStepStatus.StepExecuting
                    IsExecuting = True
                Case mdlStep.stStepStatus.StepDone
                    IsDone = True
            End Select
        Next stInd

        ' Worked cases: Done and New steps give Stopped; all Done gives Done; only Ready gives
        ' Ready; Ready with New and no Done gives New; no steps at all gives New.
        If IsError Then
            Experiment_SetStatus(stExpStatus.ExpError)
        ElseIf IsExecuting Then
            Experiment_SetStatus(stExpStatus.ExpExecuting)
        ElseIf IsReady And Not IsNew And Not IsDone Then
            Experiment_SetStatus(stExpStatus.ExpReady)
        ElseIf Not IsDone Then
            Experiment_SetStatus(stExpStatus.ExpNew)
        ElseIf Not (IsNew Or IsReady) Then
            Experiment_SetStatus(stExpStatus.ExpDone)
        Else
            Experiment_SetStatus(stExpStatus.ExpStopped)
        End If

    End Sub
    ''' <summary>
    ''' Returns True when the current experiment may be replaced: it has no changes, the user
    ''' declines to save, or the save succeeds. Cancelling the Save As dialog returns False.
    ''' </summary>
    Public Function Is_Safe_To_OverWrite() As Boolean
        If Not ExpIsChanged Then Return True
        If MsgBoxResult.No = MsgBox("Do you want to save changes made to current Experiment?", MsgBoxStyle.YesNo Or MsgBoxStyle.Question) Then Return True
        Return Experiment_Save()
    End Function
    Public Sub Experiment_SetStatus(ByVal st As stExpStatus)
        ExpStatus = st
        fResponse.txtStatus.Text = tExpStatus(st)
    End Sub
    Public Sub Experiment_SetChanged(ByVal flag As Boolean)
        ' The label and flag are touched only when the value really changes. Because of Resume
        ' Next, the flag is still set even if updating the label fails.
        If ExpIsChanged <> flag Then
            On Error Resume Next
            fResponse.lblChanged.Text = (CStr(IIf(flag, "Is Changed", "Is Not Changed")))
            ExpIsChanged = flag
        End If
    End Sub
    ''' <summary>
    ''' Runs the experiment from its first step still to execute. Manual runs one step; otherwise,
    ''' after an optional save and a confirmation, it runs all remaining steps. Navigation is
    ''' disabled for the run and always enabled again at the end.
    ''' </summary>
    Public Sub Experiment_Start(ByVal Manual As Boolean)
        Dim Answer As Boolean
        If fResponse.mnuFileDAQOffLine.Checked Then
            MsgBox("DAQ is offline.", MsgBoxStyle.Critical)
            Exit Sub
        End If

        If Not HDC_Verify(Answer) Then
            If Not frmKey.HDC_GetKey() Then
                MsgBox("Thank you for using this program!" & vbCrLf & vbCrLf & "To obtain registered version write to:" & _
                    vbCrLf & vbCrLf & "Email: registration@lab-software.example", MsgBoxStyle.Information)
                Exit Sub
            End If
        End If

        Experiment_Navigation(False, False)

        ' -1 means no step is left to execute.
        Dim StInd As Integer = Step_FirstToExecute()

        If StInd = -1 Then
            MsgBox("There is nothing to execute in Experiment.", MsgBoxStyle.Critical)
        Else
            ' All steps that are not Done are prepared first, and any failure stops the start
            ' before hardware is touched.
            If Experiment_Prepare() Then
                Step_Select(StInd)
                ' A manual step skips the save prompt; an automatic run asks to save unsaved
                ' changes first and stops if that fails.
                If Manual OrElse Is_Safe_To_OverWrite() Then
                    ' Moves each result selector that has a selection to its last item.
                    If fResponse.cmbReg.SelectedIndex <> -1 Then fResponse.cmbReg.SelectedIndex = fResponse.cmbReg.Items.Count - 1
                    If fResponse.cmbSync.SelectedIndex <> -1 Then fResponse.cmbSync.SelectedIndex = fResponse.cmbSync.Items.Count - 1
                    If Manual Then
                        If DAQ_ChainStart(StInd, 1) Then Charts_ShowInLoop()
                    Else
                        ' The count runs from StInd to the last step: with 5 steps (upper bound 4)
                        ' and StInd 2, it is 3.
                        If MsgBoxResult.Yes = MsgBox("Start Experiment?", MsgBoxStyle.YesNo Or MsgBoxStyle.Question) AndAlso DAQ_ChainStart(StInd, ExpSteps.GetUpperBound(0) - StInd + 1) Then _
                            Charts_ShowInLoop()
                    End If

                    fResponse.lblDebug.Text = "ADC buffer used: " & ADCBufferUsed_ms & "/" & 250 & " ms, Max SyncPulse shift: " & MaxSyncPulseShift_ms & " ms"
                End If
            End If
        End If
        Experiment_Navigation(True, False)

    End Sub
    ''' <summary>
    ''' Copies registration, synchronization and both pulse settings from the previous step wherever
    ''' a step's mode for that group is Same_as_Previous_Step. Done steps are skipped and keep their
    ''' values.
    ''' </summary>
    Public Sub Copy_SameAsStepData()

        ' Starts at 1 because step 0 has no previous step. The forward order lets chains resolve:
        ' if step 2 and step 1 both follow their previous step, step 1 takes step 0's values first
        ' and step 2 then takes those.
        For StepInd As Integer = 1 To ExpSteps.GetUpperBound(0)
            If ExpSteps(StepInd).Data.StepStatus <> mdlStep.stStepStatus.StepDone Then

                If ExpSteps(StepInd).Data.RegMode = mdlStep.stMode.Same_as_Previous_Step Then
                    ExpSteps(StepInd).Data.RegQuantity = ExpSteps(StepInd - 1).Data.RegQuantity
                    ExpSteps(StepInd).Data.RegDuration = ExpSteps(StepInd - 1).Data.RegDuration
                    ExpSteps(StepInd).Data.RegPeriod = ExpSteps(StepInd - 1).Data.RegPeriod
                    ExpSteps(StepInd).Data.RegSync = ExpSteps(StepInd - 1).Data.RegSync
                    ExpSteps(StepInd).Data.RegDelay = ExpSteps(StepInd - 1).Data.RegDelay
                End If

                If ExpSteps(StepInd).Data.SyncMode = mdlStep.stMode.Same_as_Previous_Step Then
                    ExpSteps(StepInd).Data.SyncSource = ExpSteps(StepInd - 1).Data.SyncSource
                    ExpSteps(StepInd).Data.SyncLevel = ExpSteps(StepInd - 1).Data.SyncLevel
                    ExpSteps(StepInd).Data.SyncEdge = ExpSteps(StepInd - 1).Data.SyncEdge
                    ExpSteps(StepInd).Data.SyncStorePeriods = ExpSteps(StepInd - 1).Data.SyncStorePeriods
                    ExpSteps(StepInd).Data.SyncTimeout = ExpSteps(StepInd - 1).Data.SyncTimeout
                End If

                If ExpSteps(StepInd).Pulse0.Mode = mdlStep.stMode.Same_as_Previous_Step Then
                    ExpSteps(StepInd).Pulse0.Width = ExpSteps(StepInd - 1).Pulse0.Width
                    ExpSteps(StepInd).Pulse0.Amplitude = ExpSteps(StepInd - 1).Pulse0.Amplitude
                    ExpSteps(StepInd).Pulse0.Period = ExpSteps(StepInd - 1).Pulse0.Period
                    ExpSteps(StepInd).Pulse0.Type = ExpSteps(StepInd - 1).Pulse0.Type
                    ExpSteps(StepInd).Pulse0.SeriesQuantity = ExpSteps(StepInd - 1).Pulse0.SeriesQuantity
                    ExpSteps(StepInd).Pulse0.SeriesPeriod = ExpSteps(StepInd - 1).Pulse0.SeriesPeriod
                    ExpSteps(StepInd).Pulse0.SeriesType = ExpSteps(StepInd - 1).Pulse0.SeriesType
                    ExpSteps(StepInd).Pulse0.Sync = ExpSteps(StepInd - 1).Pulse0.Sync
                    ExpSteps(StepInd).Pulse0.Delay = ExpSteps(StepInd - 1).Pulse0.Delay
                End If

                If ExpSteps(StepInd).Pulse1.Mode = mdlStep.stMode.Same_as_Previous_Step Then
                    ExpSteps(StepInd).Pulse1.Width = ExpSteps(StepInd - 1).Pulse1.Width
                    ExpSteps(StepInd).Pulse1.Amplitude = ExpSteps(StepInd - 1).Pulse1.Amplitude
                    ExpSteps(StepInd).Pulse1.Period = ExpSteps(StepInd - 1).Pulse1.Period
                    ExpSteps(StepInd).Pulse1.Type = ExpSteps(StepInd - 1).Pulse1.Type
                    ExpSteps(StepInd).Pulse1.SeriesQuantity = ExpSteps(StepInd - 1).Pulse1.SeriesQuantity
                    ExpSteps(StepInd).Pulse1.SeriesPeriod = ExpSteps(StepInd - 1).Pulse1.SeriesPeriod
                    ExpSteps(StepInd).Pulse1.SeriesType = ExpSteps(StepInd - 1).Pulse1.SeriesType
                    ExpSteps(StepInd).Pulse1.Sync = ExpSteps(StepInd - 1).Pulse1.Sync
                    ExpSteps(StepInd).Pulse1.Delay = ExpSteps(StepInd - 1).Pulse1.Delay
                End If
            End If
        Next StepInd

    End Sub
    ''' <summary>
    ''' Prepares every step that is not Done, marking it Ready or Error. The loop does not stop at
    ''' the first failure, so every step gets a status, and the result is False if any step failed.
    ''' With no steps it returns True.
    ''' </summary>
    Public Function Experiment_Prepare() As Boolean
        Dim stInd As Integer
        Dim Res As Boolean = True

        If ExpSteps Is Nothing Then Return True

        'Prepare Steps
        For stInd = 0 To ExpSteps.GetUpperBound(0)
            If ExpSteps(stInd).Data.StepStatus <> mdlStep.stStepStatus.StepDone Then
                Step_Select(stInd)
                If Step_Prepare(stInd) Then
                    ExpSteps(stInd).ChangeStatus(mdlStep.stStepStatus.StepReady)
                Else
                    ExpSteps(stInd).ChangeStatus(mdlStep.stStepStatus.StepError)
                    Res = False
                End If
            End If
        Next

        Return Res
    End Function
    ''' <summary>
    ''' Checks one step's parameters, showing a message and returning False on the first problem
    ''' found. It then builds a Pulsing_Channel for each enabled pulse output, and sets it to
    ''' Nothing for a disabled one.
    ''' </summary>
    Public Function Step_Prepare(ByVal ind As Integer) As Boolean

        If ExpSteps(ind).Data.RegMode <> mdlStep.stMode.Disabled Then
            Dim minRegDuration As Integer
            ' Worked case: 500 points with ADCPBlockTime_mks 150 gives 75000 / 1000 = 75, so the
            ' step's duration must be at least 75.
            minRegDuration = CInt(ExpRegPoints * ADCPBlockTime_mks / 1000)
            If ExpSteps(ind).Data.RegDuration < minRegDuration Then
                MsgBox("Error in the Step Number " & CStr(ExpSteps(ind).StepNumber) & ":" & vbCrLf & vbCrLf & _
                    "Minimum Registration Duration value is the function of Registration Points Quantity, total number of Input Channels and ADC Frequency." & vbCrLf & _
                    "For currently set above values minimum value of Registration Duration is " & CStr(minRegDuration) & " ms." & vbCrLf & _
                    "'" & CStr(ExpSteps(ind).Data.RegDuration) & "' is specified in the Step.", MsgBoxStyle.Critical)
                Return False
            End If
        End If

        If ExpSteps(ind).Data.SyncMode <> mdlStep.stMode.Disabled Then
            ' SyncSource is used as an index into LC, and the level must lie strictly inside that
            ' entry's user range.
            With LC(ExpSteps(ind).Data.SyncSource)
                If ExpSteps(ind).Data.SyncLevel <= .Data.UserLevelMin OrElse ExpSteps(ind).Data.SyncLevel >= .Data.UserLevelMax Then
                    MsgBox("Error in the Step Number " & CStr(ExpSteps(ind).StepNumber) & ":" & vbCrLf & vbCrLf & _
                        "Synchronization Level of Channel '" & .Data.Name & "'" & vbCrLf & "must be from " & _
                        CStr(.Data.UserLevelMin) & " to " & CStr(.Data.UserLevelMax) & " (but not including bounds)." & vbCrLf & _
                        "'" & CStr(ExpSteps(ind).Data.SyncLevel) & "' is specified in the Step.", MsgBoxStyle.Critical)
                    Return False
                End If
            End With
        End If
        On Error GoTo PulseError

        ' The amplitude is set again from its own text so that it is parsed anew. A parse error
        ' goes to PulseError and is reported as an error in this step.
        ExpSteps(ind).PulseAmplitude0 = CStr(ExpSteps(ind).Pulse0.Amplitude)
        ExpSteps(ind).PulseAmplitude1 = CStr(ExpSteps(ind).Pulse1.Amplitude)
        On Error GoTo 0

        ExpSteps(ind).PChannel0 = Nothing
        If ExpSteps(ind).Pulse0.Mode <> mdlStep.stMode.Disabled Then ExpSteps(ind).PChannel0 = New Pulsing_Channel(ExpSteps(ind), 0)
        ExpSteps(ind).PChannel1 = Nothing
        If ExpSteps(ind).Pulse1.Mode <> mdlStep.stMode.Disabled Then ExpSteps(ind).PChannel1 = New Pulsing_Channel(ExpSteps(ind), 1)
        Return True
PulseError:
        MsgBox("Error in the Step Number " & CStr(ExpSteps(ind).StepNumber) & ":" & vbCrLf & vbCrLf & _
            Err.Description, MsgBoxStyle.Critical)
        Return False 'Formula error
    End Function
    ''' <summary>
    ''' Asks before stopping; during the question every control, Stop included, is disabled. On Yes,
    ''' no further steps are scheduled, the current step is told to stop at the present time, and
    ''' the input-waiting thread is aborted, with any error from Abort ignored.
    ''' </summary>
    Public Sub Experiment_Stop()
        Experiment_Navigation(False, True)
        If MsgBoxResult.No = MsgBox("Do you want to Stop Experiment Executing?", MsgBoxStyle.YesNo Or MsgBoxStyle.Question) Then
            ' On No, the running state returns: controls stay disabled and Stop is enabled again.
            Experiment_Navigation(False, False)
            Exit Sub
        End If

        StepsToExecute = 0
        StopStepAt_mks = GTime_mks
        On Error Resume Next
        ThreadAskUserInput.Abort()
    End Sub
    ''' <summary>
    ''' Three states: Enabled True turns everything on except Stop; Enabled False turns everything
    ''' off except Stop; DisableAll True also turns Stop off.
    ''' </summary>
    Public Sub Experiment_Navigation(ByVal Enabled As Boolean, ByVal DisableAll As Boolean)
        fResponse.mnuFile.Enabled = Enabled
        fResponse.mnuExpManualStep.Enabled = Enabled
        fResponse.mnuExpReset.Enabled = Enabled
        fResponse.mnuExpStart.Enabled = Enabled
        fResponse.mnuExpStop.Enabled = CBool(IIf(DisableAll, False, Not Enabled))
        fResponse.mnuMStep.Enabled = Enabled
        fResponse.pnlCommon.Enabled = Enabled
        fResponse.dgrSteps.Enabled = Enabled
        fResponse.dgrChannels.Enabled = Enabled
        fResponse.tbbExpManualStep.Enabled = Enabled
        fResponse.tbbExpReset.Enabled = Enabled
        fResponse.tbbExpStart.Enabled = Enabled
        fResponse.tbbExpStop.Enabled = CBool(IIf(DisableAll, False, Not Enabled))
        fResponse.tbbFileNewBlank.Enabled = Enabled
        fResponse.tbbFileNewOn.Enabled = Enabled
        fResponse.tbbFileOpen.Enabled = Enabled
        fResponse.tbbFileSave.Enabled = Enabled
        fResponse.tbbFileSaveAs.Enabled = Enabled
        fResponse.tbbInsertStep.Enabled = Enabled
        fResponse.tbbStepDelete.Enabled = Enabled
        fResponse.tbbStepEdit.Enabled = Enabled
        fResponse.tbbStepNew.Enabled = Enabled
        fResponse.tbbExcel.Enabled = Enabled
        fResponse.tbpOptions.Enabled = Enabled
    End Sub
    ''' <summary>
    ''' Opens the saved CSV in Excel as a text query with comma delimiters and keeps only the
    ''' readable rows. It reuses a visible running Excel instance and an open workbook window of the
    ''' same name when they exist, or else creates them, then saves the workbook beside the CSV.
    ''' </summary>
    Public Sub Experiment_ToExcel()
        Dim ExcelFile As String, AutoFile As String
        Dim XL As Object
        Dim XLExisted As Boolean
        Dim TestStr As String

        ' The query reads the file on disk, so the experiment must first be saved under a name.
        ' Declining or a failed save ends here.
        If ExpIsChanged Or fResponse.txtExperiment.Text = "" Then
            If MsgBoxResult.No = MsgBox("You must save Experiment prior to opening it with MS Excel." & vbCrLf & vbCrLf & "Do you want to save Experiment?", MsgBoxStyle.YesNo Or MsgBoxStyle.Question) Then Exit Sub
            If Not Experiment_Save() Then Exit Sub
        End If

        AutoFile = fResponse.txtExperiment.Tag & IIf(Right(fResponse.txtExperiment.Tag, 1) = "\", "", "\") & fResponse.txtExperiment.Text & ".csv"
        ExcelFile = fResponse.txtExperiment.Tag & IIf(Right(fResponse.txtExperiment.Tag, 1) = "\", "", "\") & fResponse.txtExperiment.Text & ".xls"

        TestStr = fResponse.txtExperiment.Text & ".xls"

        On Error Resume Next
        XL = GetObject(, "Excel.Application")
        ' Here a running Excel instance is reused only when it is visible; otherwise a new one is
        ' created.
        If Err.Number <> 0 OrElse Not XL.Visible Then
            On Error GoTo 0
            XL = CreateObject("Excel.Application", "")
        End If
        On Error GoTo XlToFileErr

        XL.Visible = True
        XL.WindowState = -4137
        XLExisted = False
        On Error Resume Next
        ' The window name is the workbook's file name. If it is open, its old query table is
        ' deleted and its cells cleared so the new import starts at A1; if not, a new workbook is
        ' added.
        XL.Parent.Windows(TestStr).Activate()
        If Err.Number <> 0 Then
            On Error GoTo XlToFileErr
            XL.Workbooks.Add()
        Else
            XL.ActiveSheet.QueryTables(1).Delete()
            On Error GoTo XlToFileErr
            XL.Cells.Select()
            XL.Selection.ClearContents()
            XL.Selection.ClearContents()
            XL.Range("A1").Activate()
            XLExisted = True
        End If
        XL.Windows(1).Visible = True
        XL.Windows(1).WindowState = -4137

        With XL.ActiveSheet.QueryTables.Add(Connection:="TEXT;" & AutoFile, Destination:=XL.ActiveSheet.Range("A1"))
            .Name = fResponse.txtExperiment.Text
            .FieldNames = True
            .RowNumbers = False
            .FillAdjacentFormulas = False
            .PreserveFormatting = True
            .RefreshOnFileOpen = False
            .RefreshStyle = 1
            .SavePassword = False
            .SaveData = True
            .AdjustColumnWidth = True
            .RefreshPeriod = 0
            .TextFilePromptOnRefresh = False
            .TextFilePlatform = 1251
            .TextFileStartRow = 1
            .TextFileParseType = 1 'xlDelimited
            .TextFileTextQualifier = 1
            .TextFileConsecutiveDelimiter = False
            .TextFileTabDelimiter = False
            .TextFileSemicolonDelimiter = False
            .TextFileCommaDelimiter = True
            .TextFileSpaceDelimiter = False
            .TextFileTrailingMinusNumbers = True
            .Refresh(BackgroundQuery:=False)
        End With

        XL.ActiveSheet.Rows("1:1").Select()
        XL.Selection.AutoFilter()
        ' The autofilter on column A hides every row whose first cell is "&&&", leaving only the
        ' readable summary and result rows.
        XL.Selection.AutoFilter(Field:=1, Criteria1:="<>&&&", Operator:=1)

        XL.ActiveSheet.Columns("A:A").ColumnWidth = 22
        XL.ActiveSheet.Columns("B:B").ColumnWidth = 10
        XL.ActiveSheet.Columns("C:C").ColumnWidth = 6
        XL.ActiveSheet.Columns("E:E").ColumnWidth = 3

        XL.ActiveWorkbook.Activate()
        ' A reused workbook is saved in place; a new one is saved as the ".xls" file next to the
        ' CSV, with errors in that call ignored.
        If XLExisted = True Then
            XL.ActiveWorkbook.Save()
        Else
            On Error Resume Next
            XL.ActiveWorkbook.SaveAs(Filename:=ExcelFile, FileFormat:=-4143, Password:="", WriteResPassword:="", ReadOnlyRecommended:=False, CreateBackup:=False)
        End If
        On Error GoTo XlToFileErr

        Exit Sub
XlToFileErr:
        ' This error number gets a message about the locale setting; every other error shows its
        ' number and description.
        If Err.Number = 32792 Then
            MsgBox("Currently set Locale (LCID) is not supported by installed Excel." & vbCrLf & vbCrLf & _
                "Set 'English (United States)' in 'Control Panel'->'Regional Options'->'Standards and Formats' to use this command.", MsgBoxStyle.Critical, "Response Data To Excel Error")
        Else
            MsgBox(Err.Number & vbCrLf & vbCrLf & Err.Description, MsgBoxStyle.Critical, "Response Data To Excel Error")
        End If

    End Sub
End Module
