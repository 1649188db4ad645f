' Turns one part-program command into a feature object for the CSV view models, with Option
' Compare Text making every string comparison here case-insensitive, including the Select Case on
' the VWMP code. The constructor keeps the CSV features view model and its settings view model;
' the settings supply the CSV settings that most feature classes are built with. Einlesen_VWMP is
' meant to be called once per command in execution order: it advances the caller's counter,
' records IDs already seen, registers the command, and in NACHARBEITEN mode marks the matching
' entry as present in the part program. It then reads the toolkit data "VWMP", chooses a feature
' class by its code, fills it from the command and appends it to four collections.
Option Compare Text

Imports System.Windows
Imports CSVToPCDConverter_NS.ViewModel

Imports Common

''' <summary>
''' Holds no state beyond the two view models, so one instance can read any number of commands.
''' </summary>
Public Class ClsEinlesenFeatures
    Private ReadOnly CSVFeaturesPresenter As ViewModel.ViewModel_CSVFeatures
    Private ReadOnly SettingsPresenter As ViewModel.ViewModel_Settings

    ''' <summary>
    ''' On failure a warning is shown and the fields stay Nothing, so later reads that need the
    ''' settings fail in Einlesen_VWMP's own handler.
    ''' </summary>
    Public Sub New(_CSVFeaturesPresenter As ViewModel.ViewModel_CSVFeatures)
        Dim strProcName As String = String.Format("{0} - Sub New()", NameOf(ClsEinlesenFeatures))
        Try
            CSVFeaturesPresenter = _CSVFeaturesPresenter
            SettingsPresenter = CSVFeaturesPresenter.VM_CSVSettings
        Catch ex As Exception
            Common.WpfCustomControlLib.CustomMessageBox.Show(ex.Message, strProcName, MessageBoxButton.OK, MessageBoxImage.Warning)
        End Try
    End Sub

    ''' <summary>
    ''' The counter is ByRef so the caller's running position advances even when reading fails
    ''' later; the return is False only if an exception is thrown.
    ''' </summary>
    Public Function Einlesen_VWMP(cmd As PCDLRN.Command, ByRef i_CounterFeatureAndOPRInPP As Integer, ByRef VM_CSVFeatures As ViewModel.ViewModel_CSVFeatures) As Boolean
        Dim blnResult As Boolean = False
        Dim StrProcName As String = String.Format("{0} - {1}", NameOf(ClsEinlesenFeatures), "Einlesen_VWMP")
        Try
            ' Incremented before anything else, so the first command read gets index 1.
            i_CounterFeatureAndOPRInPP = i_CounterFeatureAndOPRInPP + 1

            VM_CSVFeatures.VM_FeaturesAndOperationsInExecutionOrder.VWFeaturesInPP.FindByFeatureID(cmd.ID)

            'Feature found in the PP more than once!
            Dim existedCommand As PCDLRN.Command = VM_CSVFeatures.VM_FeaturesAndOperationsInExecutionOrder.VWFeaturesInPP.FindByFeatureID(cmd.ID)
            If existedCommand IsNot Nothing Then
                VM_CSVFeatures.FeaturesFoundMoreThanOnce.Add(existedCommand)
            End If

            VM_CSVFeatures.VM_FeaturesAndOperationsInExecutionOrder.VWFeaturesInPP.Add(cmd)

            Dim _FeatureID As String = cmd.ID
            ' In NACHARBEITEN mode, an existing entry with this ID is marked as found in the part
            ' program; IDs absent from the list are skipped.
            If Me.CSVFeaturesPresenter.Einlesemodus = Common.CommonEnumerations.ENUM_EINLESEMODUSVWMP.NACHARBEITEN Then
                Dim featAndOPR As ViewModel.ViewModel_FeatureAndOperation = VM_CSVFeatures.VM_FeaturesAndOperationsInExecutionOrder.FindByID(_FeatureID)
                If featAndOPR IsNot Nothing Then
                    featAndOPR.IsFoundInPPButNotPresentInCSVList = False
                End If
            End If

            ' VWMP is the code that picks the feature class below; with Option Compare Text,
            ' "vwba" matches "VWBA".
            Dim VWMP As String = CType(cmd.GetToolkitData("VWMP"), String)

            Select Case VWMP
                Case "VWBA", "VWBK", "VWBF", "VWBH", "VWBM", "VWBN", "VWBP", "VWBD"
                    '--------------------------
                    Dim vwPoint As New Common.ProcessINSFile.ProcessINSFile.VWContourPoint(VWMP, Nothing)
                    ' Position of the command in the part program, taken from the counter
                    ' incremented above.
                    vwPoint.IndexInPP = i_CounterFeatureAndOPRInPP

                    blnResult = vwPoint.Read_VWContourPoint_FromCommand(cmd, False)
                    'Daten werden in ein INSFileFeature überführt und in die Liste eingefügt
                    VM_CSVFeatures.UpdateCandidates.Add(vwPoint)
                    ' TryAdd keeps the first object for a repeated ID, while the lists keep every
                    ' object, so the dictionary can hold fewer entries than UpdateCandidates.
                    VM_CSVFeatures.UpdateCandidatesDictionary.TryAdd(vwPoint.ID, vwPoint)
                    VM_CSVFeatures.VWFeaturesForCSVExportToMTA.Add(vwPoint)
                    VM_CSVFeatures.VM_FeaturesAndOperationsInExecutionOrder.ListOfFeaturesAndOperationFoundInPP.Add(vwPoint)
                    '--------------------------
                    'Punkte Merkmal lesen (VWAA, VWAC)
                Case "VWAA", "VWAC"
                    '--------------------------
                    Dim vwPoint As New Common.ProcessINSFile.ProcessINSFile.VW_Point(Me.SettingsPresenter.CSVSettings)
                    vwPoint.IndexInPP = i_CounterFeatureAndOPRInPP

                    blnResult = vwPoint.Read_FromCommand_VWPointFeature(cmd, Nothing)
                    'Daten werden in ein INSFileFeature überführt und in die Liste eingefügt
                    VM_CSVFeatures.UpdateCandidates.Add(vwPoint)
                    VM_CSVFeatures.UpdateCandidatesDictionary.TryAdd(vwPoint.ID, vwPoint)
                    VM_CSVFeatures.VWFeaturesForCSVExportToMTA.Add(vwPoint)
                    VM_CSVFeatures.VM_FeaturesAndOperationsInExecutionOrder.ListOfFeaturesAndOperationFoundInPP.Add(vwPoint)
                    '--------------------------
                    'Kreisneigung/Kreis Ebene (VWCA, VWHA, VWHD,VWLE)
                Case "VWCA", "VWCD", "VWHA", "VWHD", "VWLE"
                    '--------------------------
                    Dim newCA As New Common.ProcessINSFile.ProcessINSFile.VW_CA(Me.SettingsPresenter.CSVSettings)
                    newCA.IndexInPP = i_CounterFeatureAndOPRInPP

                    blnResult = newCA.Read_FromCommand_VWHoleFeature(cmd, newCA, Nothing)
                    'Daten werden in ein INSFileFeature überführt und in die Liste eingefügt

                    VM_CSVFeatures.UpdateCandidates.Add(newCA)
                    VM_CSVFeatures.UpdateCandidatesDictionary.TryAdd(newCA.ID, newCA)
                    VM_CSVFeatures.VWFeaturesForCSVExportToMTA.Add(newCA)
                    VM_CSVFeatures.VM_FeaturesAndOperationsInExecutionOrder.ListOfFeaturesAndOperationFoundInPP.Add(newCA)
                    '--------------------------
                Case "VWCB", "VWHB"
                    Dim newCA As New Common.ProcessINSFile.ProcessINSFile.VW_CB(Me.SettingsPresenter.CSVSettings)
                    newCA.IndexInPP = i_CounterFeatureAndOPRInPP

                    blnResult = newCA.Read_FromCommand_VWHoleFeature(cmd, newCA, Nothing)
                    'Daten werden in ein INSFileFeature überführt und in die Liste eingefügt

                    VM_CSVFeatures.UpdateCandidates.Add(newCA)
                    VM_CSVFeatures.UpdateCandidatesDictionary.TryAdd(newCA.ID, newCA)
                    VM_CSVFeatures.VWFeaturesForCSVExportToMTA.Add(newCA)
                    VM_CSVFeatures.VM_FeaturesAndOperationsInExecutionOrder.ListOfFeaturesAndOperationFoundInPP.Add(newCA)
                    '--------------------------
                    'Messen Digitalisieren (Kontur - Sphere - Punktegruppe)
                Case "VWDG", "VWDH", "VWDI", "VWEG", "VWEH", "VWEI", "VWIG", "VWIH", "VWII"
                    '--------------------------
                    Dim newDG As New Common.ProcessINSFile.ProcessINSFile.VW_DG(Me.SettingsPresenter.CSVSettings)
                    ' In this branch and the next two, the result of the read call is not stored
                    ' in blnResult.
                    newDG.IndexInPP = i_CounterFeatureAndOPRInPP

                    newDG.Read_VWDGFeature(cmd, Nothing)
                    'Daten werden in ein INSFileFeature überführt und in die Liste eingefügt

                    VM_CSVFeatures.UpdateCandidates.Add(newDG)
                    VM_CSVFeatures.UpdateCandidatesDictionary.TryAdd(newDG.ID, newDG)
                    VM_CSVFeatures.VWFeaturesForCSVExportToMTA.Add(newDG)
                    VM_CSVFeatures.VM_FeaturesAndOperationsInExecutionOrder.ListOfFeaturesAndOperationFoundInPP.Add(newDG)
                    '--------------------------
                    'Nuten bzw Gewinde Konstruieren (VWGA, VWGB, VWGD)
                Case "VWGA", "VWGB", "VWGD"
                    '--------------------------
                    Dim newGA As New Common.ProcessINSFile.ProcessINSFile.VW_GA(Me.SettingsPresenter.CSVSettings)
                    newGA.IndexInPP = i_CounterFeatureAndOPRInPP

                    newGA.Read_VWGAFeature(cmd, Nothing)
                    'Daten werden in ein INSFileFeature überführt und in die Liste eingefügt
                    VM_CSVFeatures.UpdateCandidates.Add(newGA)
                    VM_CSVFeatures.UpdateCandidatesDictionary.TryAdd(newGA.ID, newGA)
                    VM_CSVFeatures.VWFeaturesForCSVExportToMTA.Add(newGA)
                    VM_CSVFeatures.VM_FeaturesAndOperationsInExecutionOrder.ListOfFeaturesAndOperationFoundInPP.Add(newGA)
                    '--------------------------
                    'Standardteile Konstruieren (VWL?)
                Case "VWLA", "VWLB", "VWLC", "VWLD", "VWLE", "VWLF", "VWLG"
                    '--------------------------
                    Dim newStandardPart As New Common.ProcessINSFile.ProcessINSFile.ClsVWStandardPart(Me.SettingsPresenter.CSVSettings)
                    newStandardPart.IndexInPP = i_CounterFeatureAndOPRInPP

                    newStandardPart.Read_VWStandardPartFeature(cmd, Nothing)
                    'Daten werden in ein INSFileFeature überführt und in die Liste eingefügt
                    VM_CSVFeatures.UpdateCandidates.Add(newStandardPart)
                    VM_CSVFeatures.UpdateCandidatesDictionary.TryAdd(newStandardPart.ID, newStandardPart)
                    VM_CSVFeatures.VWFeaturesForCSVExportToMTA.Add(newStandardPart)
                    VM_CSVFeatures.VM_FeaturesAndOperationsInExecutionOrder.ListOfFeaturesAndOperationFoundInPP.Add(newStandardPart)
                    '--------------------------
                Case Else
                    ' An unknown code only warns; the command is already counted and in
                    ' VWFeaturesInPP, but goes into none of the four feature collections.
                    Common.WpfCustomControlLib.CustomMessageBox.Show("Not set supported: " + VWMP + vbNewLine + vbNewLine + cmd.ID, StrProcName, MessageBoxButton.OK, MessageBoxImage.Warning)
            End Select

            ' Set after every branch, including an unsupported code, so the read results above do
            ' not reach the caller.
            blnResult = True
        Catch ex As Exception
            ' When an exception is caught the counter has already been advanced, and the command
            ' may already sit in some collections.
            Common.WpfCustomControlLib.CustomMessageBox.Show(ex.Message, StrProcName, MessageBoxButton.OK, MessageBoxImage.Warning)
        End Try
        Return blnResult
    End Function

End Class
