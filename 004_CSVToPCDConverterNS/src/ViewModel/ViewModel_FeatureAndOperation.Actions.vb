Imports System.Windows
Imports Common.CADAccessLibrary.ViewModel
Imports Common.CommonEnumerations
Imports Common.ProcessINSFile
Imports Common.ProcessINSFile.ProcessINSFile
Imports Common.WpfCustomControlLib
Imports CSVToPCDConverter_NS.ViewModel.Services

Namespace ViewModel

    ''' <summary>
    ''' The actions of the per-row commands (Command_ReplacePOPoint, Command_UpdateFeature and the
    ''' CAD information commands) and the row values the lists filter and sort by.
    ''' </summary>
    Partial Public Class ViewModel_FeatureAndOperation

        ''' <summary>Status bar texts while a row action runs.</summary>
        Private Const CONST_ProgressBarEreignis_ReplacePOPoint As String = "Replacing the PO point ..."
        Private Const CONST_ProgressBarEreignis_Update_CSVFeature As String = "Updating the feature ..."

        ''' <summary>The line of the row's feature or operation in its CSV file; the list position for rows without one.</summary>
        Public ReadOnly Property CSVFeatureIndex As Integer
            Get
                Dim opr = TryCast(FeatureOrOperation, CSV_OPR)
                If opr IsNot Nothing Then Return opr.LineNumberInCSVFile
                Dim feature = If(TryCast(FeatureOrOperation, ClsCSVFeature), CSVFeature)
                If feature IsNot Nothing Then Return feature.LineNumberInCSVFile
                Return IndexInList
            End Get
        End Property

        ''' <summary>
        ''' The last row before this one in execution order whose feature is in the part program: the
        ''' row's write button (Command_WriteCSVFeatureToPCD) writes the feature behind its command.
        ''' </summary>
        Public ReadOnly Property PrecedingRowInPP As ViewModel_FeatureAndOperation
            Get
                Dim rows = VM_FeaturesAndOperationsInExecutionOrder
                If rows Is Nothing Then Return Nothing
                For n As Integer = rows.IndexOf(Me) - 1 To 0 Step -1
                    If rows(n).IsAlreadyPresentInPP Then Return rows(n)
                Next
                Return Nothing
            End Get
        End Property

        Private _IsSelectedPGFeature As Boolean
        ''' <summary>Whether the row is the one chosen for the property grid; such a row is listed with the marked ones.</summary>
        Public Property IsSelectedPGFeature As Boolean
            Get
                Return _IsSelectedPGFeature
            End Get
            Set(value As Boolean)
                _IsSelectedPGFeature = value
                OnPropertyChanged(NameOf(IsSelectedPGFeature))
            End Set
        End Property

        ''' <summary>The uuid of the row's element of the I++ DMS plan; Nothing for a row without one.</summary>
        Public ReadOnly Property IppDMSSystemID As String
            Get
                Return IppDmsFeatureView?.SystemID
            End Get
        End Property

        ''' <summary>
        ''' Runs the actions of the row commands. Nested, so it can use the row's status bar and
        ''' marking members.
        ''' </summary>
        Private NotInheritable Class ActionHelper

            Private Sub New()
            End Sub

            ''' <summary>
            ''' Runs the action on the row given as command parameter, with the status text and a
            ''' busy cursor; without a row nothing happens. Errors are shown under the caption.
            ''' </summary>
            Public Shared Async Function ExecuteActionOnSelectedFeatureAsync(Of T As ViewModel_FeatureAndOperation)(_Caption As String, _ProgressText As String, _FeatAndOpr As T, _Action As Func(Of T, Task)) As Task
                If _FeatAndOpr Is Nothing OrElse _Action Is Nothing Then Return
                Dim mainWindow = _FeatAndOpr.VM_CSVFeatures?.VM_MainWindow
                Try
                    _FeatAndOpr.ShowProgressBarTwo(_ProgressText)
                    If mainWindow IsNot Nothing Then mainWindow.Cursor = Input.Cursors.Wait
                    PresenterServices.PumpEvents()
                    Await _Action(_FeatAndOpr)
                Catch ex As Exception
                    CustomMessageBox.Show(ex.Message, _Caption, MessageBoxButton.OK, MessageBoxImage.Warning)
                Finally
                    _FeatAndOpr.HideProgressBarTwo()
                    If mainWindow IsNot Nothing Then mainWindow.Cursor = Input.Cursors.Arrow
                End Try
            End Function

            ''' <summary>
            ''' Replaces the PO vector point of the selected row by its feature: the row becomes the
            ''' only marked one and the replace of marked PO points runs on it.
            ''' </summary>
            Public Shared Function ReplacePOPoint(_Owner As ViewModel_FeatureAndOperation, _Selected As ViewModel_FeatureAndOperation, _Parameter As ViewModel_FeatureAndOperation) As Task
                Dim presenter = _Owner.VM_CSVFeatures
                If presenter Is Nothing OrElse _Selected Is Nothing Then Return Task.CompletedTask
                Dim marked = _Owner.VM_FeaturesAndOperationsInExecutionOrder?.MarkedItems
                If marked IsNot Nothing Then
                    For Each markedRow As ViewModel_FeatureAndOperation In marked.ToList()
                        If markedRow IsNot _Selected Then markedRow.IsMarkedForWriteIt = False
                    Next
                End If
                _Selected.IsMarkedForWriteIt = True
                Return presenter.ReplacePOVectorPoints.ReplacePOFeaturesAsync(presenter, ENUM_OPERATION.Add2IsFictius, False, Nothing)
            End Function

            ''' <summary>Updates the part program with the pending change of the selected row alone.</summary>
            Public Shared Function UpdateCSVFeature(_Owner As ViewModel_FeatureAndOperation, _Selected As ViewModel_FeatureAndOperation, _Parameter As ViewModel_FeatureAndOperation) As Task
                Dim presenter = _Owner.VM_CSVFeatures
                If presenter Is Nothing OrElse _Selected Is Nothing Then Return Task.CompletedTask
                Return presenter.ChangeManagerUpdate.ChangeManagerUpdate_Async(presenter, _Selected)
            End Function

            ''' <summary>Compares the row's feature in the active program with CAD (CADAccessView).</summary>
            Public Shared Sub CreateCADInfo(_Owner As ViewModel_FeatureAndOperation, _FeatAndOprView As ViewModel_FeatureAndOperation)
                Dim caption = $"{ConstClassName} - {NameOf(CreateCADInfo)}"
                Try
                    Dim settings = CADSettings(_Owner)
                    Dim pp = _Owner.VM_CSVFeatures?.VM_PCD?.PCD?.ActivePartProgram
                    If _FeatAndOprView Is Nothing OrElse settings Is Nothing OrElse pp Is Nothing Then Return
                    _FeatAndOprView.CADAccessView = New Common.CADAccessLibrary.ViewModel.CadAccessViewModel(settings, pp)
                    _FeatAndOprView.CADAccessView.Command_ReadESFFeature.Execute(_FeatAndOprView.ID)
                Catch ex As Exception
                    CustomMessageBox.Show(ex.Message, caption, MessageBoxButton.OK, MessageBoxImage.Warning)
                End Try
            End Sub

            ''' <summary>As CreateCADInfo, for a plunged hole (CADAccessPlungedHolesView).</summary>
            Public Shared Sub CreateCADInfoPlungedHoles(_Owner As ViewModel_FeatureAndOperation, _FeatAndOprView As ViewModel_FeatureAndOperation)
                Dim caption = $"{ConstClassName} - {NameOf(CreateCADInfoPlungedHoles)}"
                Try
                    Dim settings = CADSettings(_Owner)
                    Dim pp = _Owner.VM_CSVFeatures?.VM_PCD?.PCD?.ActivePartProgram
                    If _FeatAndOprView Is Nothing OrElse settings Is Nothing OrElse pp Is Nothing Then Return
                    _FeatAndOprView.CADAccessPlungedHolesView = New CadAccessPlungedHoleViewModel(settings, pp)
                    _FeatAndOprView.CADAccessPlungedHolesView.Command_ReadESFFeature.Execute(_FeatAndOprView.ID)
                Catch ex As Exception
                    CustomMessageBox.Show(ex.Message, caption, MessageBoxButton.OK, MessageBoxImage.Warning)
                End Try
            End Sub

            ''' <summary>Builds the hit pattern of the row's hole and shows its CAD information in the row.</summary>
            Public Shared Sub CreateCADInfoHole(_Owner As ViewModel_FeatureAndOperation, _FeatAndOprView As ViewModel_FeatureAndOperation)
                Dim caption = $"{ConstClassName} - {NameOf(CreateCADInfoHole)}"
                Try
                    If _FeatAndOprView?.CSVFeature Is Nothing Then Return
                    _FeatAndOprView.CSVFeature.Hitpattern = New VWLochmessung.ClsHitPattern(_FeatAndOprView.CSVFeature)
                    _FeatAndOprView.IsCADInfoHoleVisible = True
                Catch ex As Exception
                    CustomMessageBox.Show(ex.Message, caption, MessageBoxButton.OK, MessageBoxImage.Warning)
                End Try
            End Sub

            ''' <summary>The CAD search limits of the settings, as the list's CAD information reads them.</summary>
            Private Shared Function CADSettings(_Owner As ViewModel_FeatureAndOperation) As CadAccessSettingsViewModel
                Dim vmSettings = _Owner.VM_CSVFeatures?.VM_CSVSettings
                If vmSettings Is Nothing Then Return Nothing
                Dim settingsView As New SettingsESFMatchCADView(vmSettings)
                Return New CadAccessSettingsViewModel(settingsView.NumberOfHits, settingsView.MaxSearchLength, settingsView.MaxDistanceESFToCAD, settingsView.OpenESFDialog)
            End Function

        End Class

    End Class

End Namespace
