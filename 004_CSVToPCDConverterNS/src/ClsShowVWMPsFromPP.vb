' Reads the active PCDLRN part program into the view-model and shows the result as a new ESF tab
' in the workspace. ShowVWMPsFromPPAsync runs on the UI thread: it connects to PCDLRN, takes the
' workspace, main window and status bar from the presenter, clears the result collections and
' calls DoWorkAsync. DoWorkAsync first passes every entry of SortedESFUidDictionary to
' Einlesen_VWMP, then converts each entry of VWFeaturesForCSVExportToMTA into ListOfICSVFeatures.
' That list becomes the new ViewModel_ESF, and a Finally block restores PCDLRN visibility, the
' status bar and the cursor.
Option Explicit On
Option Strict On

Imports CSVToPCDConverter_NS.Input.Module_CSVToPCD
Imports System.Threading
Imports Common.BasisKlassen
Imports CSVToPCDConverter_NS.ViewModel
Imports System.Globalization
Imports Common.ProcessINSFile
Imports System.ComponentModel
Imports System.Windows
Imports System.Windows.Threading
Imports Common.PCDWrapper
Imports Common.SerializableCommentClasses
Imports Common.CommonEnumerations
Imports CSVToPCDConverter_NS.ViewModel.Services
Imports Common.Presentation.StatusBarViewModel
Imports Common.WpfCustomControlLib
Public Class ClsShowVWMPsFromPP
    ''' <summary>
    ''' Workspace, main window and status bar are only assigned in ShowVWMPsFromPPAsync, so
    ''' ReportProgress and DoWorkAsync depend on that method having run first.
    ''' </summary>
    Dim i_VM_Workspace As ViewModel_Workspace
    Dim i_VM_MainWindow As ViewModel_MainWindow
    Dim StatusBarPresenter As ClsStatusBarPresenter

    ''' <summary>
    ''' PCDLRN application and command list handed to InitializePCD; later code reads i_Cmds.Count
    ''' and calls i_PCD, so it relies on InitializePCD setting them.
    ''' </summary>
    Dim i_PCD As PCDLRN.Application
    Dim i_Cmds As PCDLRN.Commands
    ''' <summary>
    ''' One shared status instance is filled and reported again for every step of both passes in
    ''' DoWorkAsync.
    ''' </summary>
    Dim ReadOnly StatusBarInfo As New Common.BasisKlassen.ClsStatusBarInfo
    ''' <summary>
    ''' Receives the converted features in DoWorkAsync and is the source for the new ViewModel_ESF.
    ''' </summary>
    Dim ListOfICSVFeatures As ProcessINSFile.ICSVFeatures

    Dim CSVFeaturesPresenter As ViewModel_CSVFeatures

    Public Sub New()
    End Sub
#Region "Einlesen von VC"
    ''' <summary>
    ''' Only stores the presenter; ShowVWMPsFromPPAsync overwrites it with its own argument.
    ''' </summary>
    Public Sub New(ByVal _CSVFeaturesPresenter As ViewModel_CSVFeatures)
        Dim ThisMethod As String = $"{NameOf(ClsShowVWMPsFromPP)} - Sub New()"
        Try

            CSVFeaturesPresenter = _CSVFeaturesPresenter
        Catch ex As Exception
            CustomMessageBox.Show(ex.Message, ThisMethod, MessageBoxButton.OK, MessageBoxImage.Warning)

        End Try
    End Sub

    Public Function Einlesen_VC(ByVal cmd As PCDLRN.Command, ByRef i_CounterFeatureAndOPRInPP As Integer,
                                ByRef VM_CSVFeatures As ViewModel_CSVFeatures,
                                ByVal EINLESEMODUS As ENUM_EINLESEMODUSVWMP) As Boolean

        Einlesen_VC = False
        Try

            Return True

        Catch ex As Exception
            CustomMessageBox.Show(ex.Message, "Module_ShowVWMPsFromPP - Einlesen_VC()", MessageBoxButton.OK, MessageBoxImage.Warning)
        End Try
    End Function
#End Region
#Region "Verarbeitung des Programms"

    ''' <summary>
    ''' Target of the Progress(Of ClsStatusBarInfo) created in ShowVWMPsFromPPAsync, so it runs on
    ''' the UI thread. Each report also sets the bar maximum, replacing the command count set
    ''' earlier.
    ''' </summary>
    Private Sub ReportProgress(info As ClsStatusBarInfo)
        Dim PGB As ClsProgressBarPresenter = StatusBarPresenter.ProgressBar
        PGB.Maximum = info.PGBMaximum
        PGB.Value = CStr(info.Value)
        PGB.Visibility = Visibility.Visible 'ondemand visible
        StatusBarPresenter.Progress.Visibility = Visibility.Visible
        ' A step text such as "3 of 10" from DoWorkAsync is shown as is; without one, an integral
        ' Value of 42 is shown as "42%".
        If Not String.IsNullOrEmpty(info.ProgressMessage) Then
            StatusBarPresenter.Progress.Text = info.ProgressMessage
        Else
            StatusBarPresenter.Progress.Text = String.Format(CultureInfo.CurrentCulture, "{0:D1}%", info.Value)
        End If
        StatusBarPresenter.Hauptaktivität.Text = info.Message
    End Sub
    ''' <summary>
    ''' Returns False when PCDLRN cannot be initialised, when DoWorkAsync returns False, or when any
    ''' exception reaches the Catch, including the OperationCanceledException that DoWorkAsync
    ''' rethrows on cancel. It returns True once the new tab has been added.
    ''' </summary>
    Public Async Function ShowVWMPsFromPPAsync(_CSVFeaturesPresenter As ViewModel_CSVFeatures) As Task(Of Boolean)
        Dim ThisMethod As String = $"{NameOf(ClsShowVWMPsFromPP)} - {NameOf(ShowVWMPsFromPPAsync)}"
        Try

            ' 2) alles folgende UI-Boilerplate auf dem UI-Thread:
            Dim oWriteToPCDCommands As New ClsWritePCDCommands(_CSVFeaturesPresenter)
            Dim i_PP As PCDLRN.PartProgram = Nothing
            ' Nothing below runs when initialisation fails; the Finally block still runs and
            ' resets the status bar.
            If oWriteToPCDCommands.InitializePCD(i_PCD, i_PP, i_Cmds, _CSVFeaturesPresenter) = False Then Return False
            CSVFeaturesPresenter = _CSVFeaturesPresenter

            i_VM_Workspace = _CSVFeaturesPresenter.VM_AvalonWorkspace
            i_VM_MainWindow = _CSVFeaturesPresenter.VM_MainWindow
            StatusBarPresenter = i_VM_MainWindow.VM_StatusBar
            ' A fresh list on every run, so features from an earlier run are not carried into the
            ' new ESF view.
            ListOfICSVFeatures = New ProcessINSFile.ICSVFeatures

            ' The token source is stored on the status bar presenter, where it can be reached to
            ' cancel; DoWorkAsync checks the token after each command it reads.
            Dim cts As CancellationTokenSource = New CancellationTokenSource()
            StatusBarPresenter.CancellationTokenSource = cts
            Dim token As CancellationToken = cts.Token

            ' -------------------------------------------------------------
            ' 3) ProgressBar konfigurieren (im UI-Thread)
            Dim pgb As ClsProgressBarPresenter = StatusBarPresenter.ProgressBar
            pgb.IsIndeterminate = False
            ' Provisional maximum only; every report through ReportProgress replaces it with the
            ' count DoWorkAsync is working through.
            pgb.Maximum = CDbl(i_Cmds.Count)
            pgb.Visibility = Visibility.Visible
            StatusBarPresenter.Progress.Visibility = Visibility.Visible

            StatusBarPresenter.Progress.Visibility = Visibility.Visible
            i_PCD.Maximize()
            ' PCDLRN is hidden during the run only when the setting asks for it; the Finally block
            ' makes it visible again in every case.
            If CSVFeaturesPresenter.CSVFeatures.CSVSettings.IsPCDVisible = False Then
                i_PCD.Visible = False
            End If
            SetCursorBusy(i_VM_MainWindow)

            ' These collections are cleared before the work starts so results of a previous run do
            ' not mix with the new ones.
            CSVFeaturesPresenter.VM_FeaturesAndOperationsInExecutionOrder.VWFeaturesInPP.Clear()
            CSVFeaturesPresenter.UpdateCandidates.Clear()
            CSVFeaturesPresenter.VWFeaturesForCSVExportToMTA.Clear()

            ' 4) Progress<ClsStatusBarInfo> erzeugen, der immer im UI-Thread landet das geht fast neben bei
            Dim progress = New Progress(Of ClsStatusBarInfo)(AddressOf ReportProgress)

            ' 5) Kurz idle werden, damit WPF überhaupt rendert, sonst sieht man auch die Progresse nicht während der Arbeit
            Await Task.Yield()

            ' 6) Jetzt die eigentliche Arbeit erledigen
            If Await DoWorkAsync(progress, token) = False Then
                Return False
            End If
            CSVFeaturesPresenter.VM_ESFs = New ViewModel_ESF(ListOfICSVFeatures, CSVFeaturesPresenter)

            ' Same collection as VM_AvalonWorkspace._files, because i_VM_Workspace was taken from
            ' it above. ToList iterates a snapshot so Remove does not change the list being
            ' walked, and Exit For removes only the first match.
            For Each itm As Object In i_VM_Workspace._files.ToList
                If TypeOf itm Is ViewModel_ESF Then
                    CSVFeaturesPresenter.VM_AvalonWorkspace._files.Remove(itm)
                    Exit For
                End If
            Next
            For Each itm As Object In i_VM_Workspace._files.ToList
                If TypeOf itm Is ViewModel_ESFMatchCAD Then
                    CSVFeaturesPresenter.VM_AvalonWorkspace._files.Remove(itm)
                    Exit For
                End If
            Next

            ' The new ESF view is added only after old ESF and ESFMatchCAD tabs are gone, then
            ' selected so it comes to the front.
            CSVFeaturesPresenter.VM_AvalonWorkspace._files.Add(CSVFeaturesPresenter.VM_ESFs)
            CSVFeaturesPresenter.VM_ESFs.IsSelected = True

        Catch ex As Exception
            CustomMessageBox.Show(ex.Message, ThisMethod, MessageBoxButton.OK, MessageBoxImage.Warning)
            Return False

        Finally
            ' 9) Hier landen wir wieder im UI-Thread
            '   Aufräumen oder Cursor wiederherstellen
            If i_PCD IsNot Nothing Then
                i_PCD.Visible = True
            End If

            ' The fields are copied to locals so the delayed lambda works on the objects of this
            ' run.
            Dim oStatusBar As ClsStatusBarPresenter = StatusBarPresenter
            Dim oMainWindow As ViewModel_MainWindow = i_VM_MainWindow
            ' Without a WPF application there is no dispatcher; the status bar is then reset
            ' directly and the "Ready" text is not set.
            Dim UIDispatcher As Dispatcher = Application.Current?.Dispatcher
            If UIDispatcher IsNot Nothing Then
                ' ContextIdle queues the reset behind pending rendering and background work, so
                ' the last progress updates are drawn before the bar is hidden.
                UIDispatcher.InvokeAsync(
                    Sub()
                        If oStatusBar IsNot Nothing Then
                            oStatusBar.Hauptaktivität.Text = CSVFeaturesPresenter.Localize.Activity.Ready
                            oStatusBar.Progress.Text = String.Empty
                            oStatusBar.ProgressBar.Visibility = Visibility.Hidden
                            oStatusBar.Progress.Visibility = Visibility.Collapsed
                        End If
                        If oMainWindow IsNot Nothing Then
                            SetCursorDefault(oMainWindow)
                        End If
                    End Sub, DispatcherPriority.ContextIdle)
            Else
                If oStatusBar IsNot Nothing Then
                    oStatusBar.Progress.Text = String.Empty
                    oStatusBar.ProgressBar.Visibility = Visibility.Hidden
                    oStatusBar.Progress.Visibility = Visibility.Collapsed
                End If
                If oMainWindow IsNot Nothing Then
                    SetCursorDefault(oMainWindow)
                End If
            End If
        End Try
        Return True
    End Function

    ''' <summary>
    ''' Pass one reads the commands, pass two converts the features; both report through the shared
    ''' StatusBarInfo. Cancellation is rethrown with a localized message, any other exception shows
    ''' a message box and returns False.
    ''' </summary>
    Private Async Function DoWorkAsync(progress As IProgress(Of ClsStatusBarInfo), ct As CancellationToken) As Task(Of Boolean)
        Dim ThisMethod As String = $"{NameOf(ClsShowVWMPsFromPP)} - {NameOf(DoWorkAsync)}"
        Try

            '   Wir berechnen den Step an einer beliebigen Stelle
            StatusBarInfo.PGBMaximum = i_Cmds.Count
            Dim Step_ As Integer
            Dim i_PP As PCDLRN.PartProgram = i_PCD.ActivePartProgram

            StatusBarInfo.PGBMaximum = 100
            StatusBarInfo.Message = $"{CSVFeaturesPresenter.Localize.Activity.Activity_LeseMessprogramme} {i_PP.Name}..."

            CSVFeaturesPresenter.PPInfo = New ProcessINSFile.oPPInfo
            ' The step counter runs from 1 to this count, so with 10 entries the text goes from "1
            ' of 10" to "10 of 10".
            StatusBarInfo.PGBMaximum = CSVFeaturesPresenter.WrappedCommands.SortedESFUidDictionary.Count
            Step_ = 0
            For Each kvp In CSVFeaturesPresenter.WrappedCommands.SortedESFUidDictionary
                Dim uID As ClsUID = kvp.Value
                Step_ += 1
                StatusBarInfo.Message = $"{CSVFeaturesPresenter.Localize.Activity.Activity_Read} {i_PP.Name} - {uID.WrappedCmd.ID} ..."
                StatusBarInfo.ProgressMessage = $"{Step_} {CSVFeaturesPresenter.Localize.Activity.Activity_Of} {StatusBarInfo.PGBMaximum}"
                StatusBarInfo.ReportProgressAbsoluteInUpdateInterval(progress, Step_, StatusBarInfo.PGBMaximum)

                Dim oEinlesenfeatures = New ClsEinlesenFeatures(CSVFeaturesPresenter)
                ' Each command is read in UpDate mode through a new ClsEinlesenFeatures; the
                ' dictionary key plus one is passed as the second argument, so key 0 is passed as
                ' 1.
                CSVFeaturesPresenter.Einlesemodus = ENUM_EINLESEMODUSVWMP.UpDate
                oEinlesenfeatures.Einlesen_VWMP(uID.WrappedCmd, kvp.Key + 1, CSVFeaturesPresenter)

                '   Immer die UI etwas auslassen lassen,
                '   damit die Progress-Anzeige aktualisiert wird.
                If Step_ Mod 1 = 0 Then
                    ' Dispatcher.Yield lets higher-priority dispatcher work such as rendering run
                    ' before the loop continues on the UI thread.
                    Await Dispatcher.Yield(DispatcherPriority.Background)
                End If
                ' Cancellation is checked only between commands; a command being read is finished
                ' first.
                ct.ThrowIfCancellationRequested()
            Next

            ' idx is not changed in this method, so both converters that take it receive 0.
            Dim idx As Integer = 0
            ListOfICSVFeatures.Clear()
            Step_ = 0
            StatusBarInfo.PGBMaximum = CSVFeaturesPresenter.VWFeaturesForCSVExportToMTA.Count
            For Each VWFeature In CSVFeaturesPresenter.VWFeaturesForCSVExportToMTA
                Step_ += 1
                StatusBarInfo.Message = $"{CSVFeaturesPresenter.Localize.Activity.Activity_Process} - {VWFeature.ID} ..."
                StatusBarInfo.ProgressMessage = $"{Step_} {CSVFeaturesPresenter.Localize.Activity.Activity_Of} {StatusBarInfo.PGBMaximum}"
                StatusBarInfo.ReportProgressAbsoluteInUpdateInterval(progress, Step_, StatusBarInfo.PGBMaximum)

                ' Now convert the IVWFeatures into Features which can be used to export to the MTAs
                Select Case True
                    Case TypeOf VWFeature Is ProcessINSFile.VW_Point
                        Dim VWPoint As ProcessINSFile.ICSVFeature = CType(CType(VWFeature, ProcessINSFile.VW_Point).Convert_ToCSVFeature(VWFeature, idx), ProcessINSFile.ICSVFeature)
                        ListOfICSVFeatures.Add(VWPoint)

                    Case TypeOf VWFeature Is ProcessINSFile.VWContourPoint
                        Dim VWContourPoint As ProcessINSFile.ICSVFeature = CType(CType(VWFeature, ProcessINSFile.VWContourPoint).Convert_ToCSV_OPR(idx), ProcessINSFile.ICSVFeature)
                        ListOfICSVFeatures.Add(VWContourPoint)

                    Case TypeOf VWFeature Is ProcessINSFile.VW_CA
                        Dim oVWCA As ProcessINSFile.ICSVFeature = CType(CType(VWFeature, ProcessINSFile.VW_CA).Convert_ToCSVFeature(), ProcessINSFile.ICSVFeature)
                        ListOfICSVFeatures.Add(oVWCA)

                    Case TypeOf VWFeature Is ProcessINSFile.VW_CB
                        Dim oVWCB As ProcessINSFile.ICSVFeature = CType(CType(VWFeature, ProcessINSFile.VW_CB).Convert_ToCSVFeature(), ProcessINSFile.ICSVFeature)
                        ListOfICSVFeatures.Add(oVWCB)

                    Case TypeOf VWFeature Is ProcessINSFile.VW_DG
                        Dim oVWDG As ProcessINSFile.ICSVFeature = CType(CType(VWFeature, ProcessINSFile.VW_DG).Convert_ToCSVFeature(), ProcessINSFile.ICSVFeature)
                        ListOfICSVFeatures.Add(oVWDG)

                    Case TypeOf VWFeature Is ProcessINSFile.VW_GA
                        Dim oVWGA As ProcessINSFile.ICSVFeature = CType(CType(VWFeature, ProcessINSFile.VW_GA).Convert_ToCSVFeature(), ProcessINSFile.ICSVFeature)
                        ListOfICSVFeatures.Add(oVWGA)

                    Case TypeOf VWFeature Is ProcessINSFile.ClsVWStandardPart
                        Dim oStandardPart As ProcessINSFile.ICSVFeature = CType(CType(VWFeature, ProcessINSFile.ClsVWStandardPart).Convert_ToCSVFeature(), ProcessINSFile.ICSVFeature)
                        ListOfICSVFeatures.Add(oStandardPart)

                    Case TypeOf (VWFeature) Is ProcessINSFile.ClsVWFeature
                        ' The layer is set to "32" before converting, and the converter is given
                        ' the list built so far.
                        CType(VWFeature, ProcessINSFile.ClsVWFeature).Layer = "32"
                        Dim _opr As ProcessINSFile.CSV_OPR = CType(VWFeature, ProcessINSFile.ClsVWFeature).Convert_ToCSV_OPR(ListOfICSVFeatures)
                        ' A Nothing result adds no entry; Continue For also skips the yield check
                        ' below for this step.
                        If _opr Is Nothing Then Continue For
                        ListOfICSVFeatures.Add(_opr)

                    Case Else
                        ' Unsupported features only show a message and add nothing; processing
                        ' goes on with the next feature.
                        CustomMessageBox.Show($"Not yet supported: {VWFeature.ID}", ThisMethod, MessageBoxButton.OK, MessageBoxImage.Information)

                End Select

                '   Immer die UI (waehbrend Step_ Mod 25 = 0) etwas auslassen lassen,
                '   damit die Progress-Anzeige aktualisiert wird.
                If Step_ Mod 25 = 0 Then
                    Await Dispatcher.Yield(DispatcherPriority.Background)
                End If
            Next
            Return True
        Catch ex As OperationCanceledException
            ' A cancel raised in the first pass leaves here with a localized message and is caught
            ' by ShowVWMPsFromPPAsync, which shows it and returns False.
            Throw New OperationCanceledException(ViewModel.Services.MiscViewModelLocalization.GetString("Activity_OperationWasCancelled"))
        Catch ex As Exception
            CustomMessageBox.Show(ex.Message, ThisMethod, MessageBoxButton.OK, MessageBoxImage.Warning)
            Return False
        End Try
    End Function


#End Region

End Class
