' Holds the commands and backing state of one feature-and-operation row view model, a partial
' class that is also a drop target, a mapping item and an expandable item. Each command is built
' on the first read of its property and then cached in a private field, so every binding and every
' caller of Execute gets the same instance. The vector-point write commands read a "Flipped"
' parameter to mark the execution-order list's selected row for vector flipping. They then call
' MarkSelectedAndUnmarkFeaturesThatAreAlreadyPresentInMR and hand the write to another command or
' to a background writer. The async commands route through ActionHelper with a caption and a
' progress-bar constant. Several commands are enabled only while IsSingleFeatureSelected returns
' True.
Imports System.Collections.ObjectModel
Imports System.ComponentModel
Imports System.Windows
Imports System.Windows.Data
Imports Common
Imports Common.BasisKlassen.Interfaces
Imports Common.BasisKlassen.RelayCommand
Imports Common.CADAccessLibrary.ViewModel
Imports Common.Helper.UIBehaviours.ExpanderBehaviors
Imports Common.Presentation
Imports Common.Presentation.StatusBarViewModel
Imports Common.ProcessINSFile.ProcessINSFile
Imports Common.SerializableCommentClasses
Imports Common.SerializableCommentClasses.Interfaces
Imports Common.WpfCustomControlLib
Imports CSVConverter.Viewmodel.Base
Imports CSVConverter.Viewmodel.TransactionManager
Imports CSVToPCDConverter_NS.Model
Imports CSVToPCDConverter_NS.ViewModel
Imports CSVToPCDConverter_NS.ViewModel.Services
Imports GongSolutions.Wpf.DragDrop

Namespace ViewModel
Partial Public Class ViewModel_FeatureAndOperation
    Inherits ViewModelBase_Feature
    Implements IViewModel_CSVFeature,
        Interface_AlignmentStatus,
        IMappenItem,
        IDropTarget,
        IHasIsExpanded

#Region "Commands"

#Region "Commands where a Measurement.Command is called"

    Private _Command_RunCollisionDetection As RelayCommand
    Public ReadOnly Property Command_RunCollisionDetection() As RelayCommand
        Get
            If _Command_RunCollisionDetection Is Nothing Then
                _Command_RunCollisionDetection = New RelayCommand(
                    Sub()
                        Const CONST_Method_Name As String = "Command_RunCollisionDetection"
                        Dim message As String = $"{ConstClassName} - {CONST_Method_Name}"
                    End Sub,
                    Function() True)
            End If
            Return _Command_RunCollisionDetection
        End Get
    End Property

    Private _Command_SetExecutionBlock As RelayCommand
    Public ReadOnly Property Command_SetExecutionBlock() As RelayCommand
        Get
            ' Lazy creation, repeated for every command below: the command is built only when the
            ' field is still Nothing and is reused afterwards, so WPF bindings and code calling
            ' Execute share one instance.
            If _Command_SetExecutionBlock Is Nothing Then
                _Command_SetExecutionBlock = New RelayCommand(AddressOf Execute_SetExecutionBlock, AddressOf CanExecute_SetExecutionBlock)
            End If
            Return _Command_SetExecutionBlock
        End Get
    End Property

    Private _Command_RemoveFeatureFromPCD As RelayCommand
    Public ReadOnly Property Command_RemoveFeatureFromPCD() As RelayCommand
        Get
            If _Command_RemoveFeatureFromPCD Is Nothing Then
                ' Both delegates are instance methods bound with AddressOf, so the cached command
                ' keeps a reference to this view model for as long as the command lives.
                _Command_RemoveFeatureFromPCD = New RelayCommand(AddressOf OnClickExecute_Command_RemoveFeatureFromPCD, AddressOf OnCanExecute_Command_RemoveFeatureFromPCD)
            End If
            Return _Command_RemoveFeatureFromPCD
        End Get
    End Property

    Private _Command_VectorPointToPCD As RelayCommand
    Public ReadOnly Property Command_VectorPointToPCD() As RelayCommand
        Get
            If _Command_VectorPointToPCD Is Nothing Then
                ' The CanExecute delegate ignores the parameter, so the command is enabled exactly
                ' when IsSingleFeatureSelected returns True, whether or not Flipped is passed.
                _Command_VectorPointToPCD = New RelayCommand(
                    Sub(obj As Object)
                        Dim message As String = $"{ConstClassName} - {NameOf(Command_VectorPointToPCD)}"
                        Try
                            ' The parameter is compared by its string form, so both the enum value
                            ' and the plain text "Flipped" from XAML match. Any other value,
                            ' including Nothing, leaves the flip flag as it was.
                            If obj IsNot Nothing AndAlso obj.ToString() = ENUM_CMDBUTTONMODES.Flipped.ToString() Then
                                ' The flag is set on the execution-order list's current selection,
                                ' not on this instance. With no selection this line throws, and
                                ' the Catch below shows the error.
                                VM_CSVFeatures.VM_FeaturesAndOperationsInExecutionOrder.SelectedItem.IsMarkedForFlipVector = True
                            End If
                            ' Runs before the write, so the marks it sets are already in place
                            ' when Command_WritePOVectorPoints executes.
                            MarkSelectedAndUnmarkFeaturesThatAreAlreadyPresentInMR()
                            ' Nothing is passed as the parameter, so this command's argument does
                            ' not reach the write command. Only the marks set above carry over.
                            VM_CSVFeatures.VM_Commands.Command_WritePOVectorPoints.Execute(Nothing)
                        Catch ex As Exception
                            ' Any failure in the steps above ends in a warning box whose caption
                            ' combines class and command name, for example
                            ' "ViewModel_FeatureAndOperation - Command_VectorPointToPCD".
                            CustomMessageBox.Show(ex.Message, message, MessageBoxButton.OK, MessageBoxImage.Warning)
                            Return
                        End Try
                    End Sub,
                    Function() IsSingleFeatureSelected())
            End If
            Return _Command_VectorPointToPCD
        End Get
    End Property

    Private _Command_VWMPToPCD As RelayCommand
    Public ReadOnly Property Command_VWMPToPCD() As RelayCommand
        Get
            If _Command_VWMPToPCD Is Nothing Then
                _Command_VWMPToPCD = New RelayCommand(
                    Sub(obj As Object)
                        Dim message As String = $"{ConstClassName} - {NameOf(Command_VWMPToPCD)}"
                        Try
                            If obj IsNot Nothing AndAlso obj.ToString() = ENUM_CMDBUTTONMODES.Flipped.ToString() Then
                                VM_CSVFeatures.VM_FeaturesAndOperationsInExecutionOrder.SelectedItem.IsMarkedForFlipVector = True
                            End If
                            MarkSelectedAndUnmarkFeaturesThatAreAlreadyPresentInMR()
                            ' The writer is built from this instance's CSVFeaturesPresenter field
                            ' rather than from the selected row.
                            Dim clsWriteVect As New ClsWritePCDCommands(CSVFeaturesPresenter)
                            ' Task.Run starts the asynchronous write on the thread pool and the
                            ' command returns without waiting. The Catch therefore covers only the
                            ' flagging and marking steps and the start of the task, while the UI
                            ' thread stays free during the write.
                            Task.Run(AddressOf clsWriteVect.WriteSelectedPOPointsInPCDAsync)
                        Catch ex As Exception
                            CustomMessageBox.Show(ex.Message, message, MessageBoxButton.OK, MessageBoxImage.Warning)
                            Return
                        End Try
                    End Sub,
                    Function(obj As Object)
                        ' Flipped mode is refused when this row's IppDmsFeatureView has an
                        ' IPESingleView with LCVCalculationNominalElementsView set. For example,
                        ' parameter "Flipped" with that view present gives False even with one
                        ' feature selected. A Nothing at any level of that chain, or any other
                        ' parameter, falls through to IsSingleFeatureSelected.
                        If obj IsNot Nothing AndAlso obj.ToString() = ENUM_CMDBUTTONMODES.Flipped.ToString() AndAlso IppDmsFeatureView IsNot Nothing AndAlso IppDmsFeatureView.IPESingleView IsNot Nothing AndAlso IppDmsFeatureView.IPESingleView.LCVCalculationNominalElementsView IsNot Nothing Then
                            Return False
                        Else
                            Return IsSingleFeatureSelected()
                        End If
                    End Function)
            End If
            Return _Command_VWMPToPCD
        End Get
    End Property

    Private _Command_CreateFeatureCoordinateSystem As RelayCommand
    Public ReadOnly Property Command_CreateFeatureCoordinateSystem() As RelayCommand
        Get
            If _Command_CreateFeatureCoordinateSystem Is Nothing Then
                _Command_CreateFeatureCoordinateSystem = New RelayCommand(AddressOf OnClickExecute_Command_CreateFeatureCoordinateSystem, Function() IsSingleFeatureSelected())
            End If
            Return _Command_CreateFeatureCoordinateSystem
        End Get
    End Property

    Private _Command_CreateHitPattern As RelayCommand
    Public ReadOnly Property Command_CreateHitPattern() As RelayCommand
        Get
            If _Command_CreateHitPattern Is Nothing Then
                _Command_CreateHitPattern = New RelayCommand(AddressOf OnClickExecute_Command_CreateHitPattern, Function() IsSingleFeatureSelected())
            End If
            Return _Command_CreateHitPattern
        End Get
    End Property

    ''' <summary>
    ''' Puts the status bar into an indeterminate busy state with the given text as the main
    ''' activity. The null-conditional chain turns the call into a no-op when the features view,
    ''' main window, status bar or its second progress bar is missing.
    ''' </summary>
    Private Sub ShowProgressBarTwo(text As String)
        Dim StatusBarViewModel As ClsStatusBarPresenter = VM_CSVFeatures?.VM_MainWindow?.VM_StatusBar
        If StatusBarViewModel IsNot Nothing AndAlso StatusBarViewModel.ProgressBarTwo IsNot Nothing Then
            StatusBarViewModel.Hauptaktivität.Text = text
            StatusBarViewModel.ProgressBarTwo.IsIndeterminate = True
            StatusBarViewModel.ProgressBarTwo.Visibility = Visibility.Visible
        End If
    End Sub

    ''' <summary>
    ''' Counterpart of ShowProgressBarTwo: it clears both the main-activity text and the bar's own
    ''' text. Hidden keeps the bar's layout space, whereas Collapsed would release it.
    ''' </summary>
    Private Sub HideProgressBarTwo()
        Dim StatusBarViewModel As ClsStatusBarPresenter = VM_CSVFeatures?.VM_MainWindow?.VM_StatusBar
        If StatusBarViewModel IsNot Nothing AndAlso StatusBarViewModel.ProgressBarTwo IsNot Nothing Then
            StatusBarViewModel.Hauptaktivität.Text = String.Empty
            StatusBarViewModel.ProgressBarTwo.Text = String.Empty
            StatusBarViewModel.ProgressBarTwo.IsIndeterminate = False
            StatusBarViewModel.ProgressBarTwo.Visibility = Visibility.Hidden
        End If
    End Sub

    Private _Command_CreateHitPatternFlipped As RelayCommand
    Public ReadOnly Property Command_CreateHitPatternFlipped() As RelayCommand
        Get
            If _Command_CreateHitPatternFlipped Is Nothing Then
                _Command_CreateHitPatternFlipped = New RelayCommand(
                    Sub(obj As Object)
                        Dim message As String = $"{ConstClassName} - {NameOf(Command_CreateHitPatternFlipped)}"
                        Try
                            ' Stop halts only when a debugger is attached and no parameter came
                            ' in. Without a debugger, execution continues and the null check below
                            ' throws.
                            If obj Is Nothing AndAlso Debugger.IsAttached Then Stop
                            ' TryCast yields Nothing for a parameter of any other type, and the
                            ' next line turns that into an exception.
                            Dim FeatureAndOprView As ViewModel_FeatureAndOperation = TryCast(obj, ViewModel_FeatureAndOperation)
                            ' ThrowIfNull covers both a missing row and a row without a
                            ' CSVFeature. The ArgumentNullException carries the given string as
                            ' its parameter name and lands in the Catch, which shows it to the
                            ' user.
                            ArgumentNullException.ThrowIfNull(FeatureAndOprView?.CSVFeature, "FeatureAndOprView?.CSVFeature")
                            ' The flip flag goes on the row passed in, which need not be this
                            ' instance. It is set before delegating, so Command_CreateHitPattern
                            ' runs with the flag already true.
                            FeatureAndOprView.IsMarkedForFlipVector = True
                            Command_CreateHitPattern.Execute(FeatureAndOprView)
                        Catch ex As Exception
                            ' The cursor is reset and events are pumped before the message box
                            ' opens, so the box appears with an arrow cursor. Finally then repeats
                            ' the reset.
                            VM_CSVFeatures.VM_MainWindow.Cursor = System.Windows.Input.Cursors.Arrow
                            PresenterServices.PumpEvents()
                            CustomMessageBox.Show(ex.Message, message, MessageBoxButton.OK, MessageBoxImage.Warning)
                        Finally
                            ' Runs on success and on failure, so the arrow cursor is restored
                            ' whichever path the handler took.
                            VM_CSVFeatures.VM_MainWindow.Cursor = System.Windows.Input.Cursors.Arrow
                            PresenterServices.PumpEvents()
                        End Try
                    End Sub,
                    Function() IsSingleFeatureSelected())
            End If
            Return _Command_CreateHitPatternFlipped
        End Get
    End Property

    Private _Command_ReplacePOPoint As AsyncRelayCommand(Of ViewModel_FeatureAndOperation)
    Public ReadOnly Property Command_ReplacePOPoint() As AsyncRelayCommand(Of ViewModel_FeatureAndOperation)
        Get
            If _Command_ReplacePOPoint Is Nothing Then
                ' Typed async command: the execute delegate is an Async Function that takes the
                ' row as ViewModel_FeatureAndOperation and awaits the helper.
                _Command_ReplacePOPoint = New AsyncRelayCommand(Of ViewModel_FeatureAndOperation)(
                    Async Function(SelectedFeatAndOprView As ViewModel_FeatureAndOperation)
                        Const CONST_Method_Name = NameOf(Command_ReplacePOPoint)
                        Dim message As String = $"{ConstClassName} - {CONST_Method_Name}"

                        ' ActionHelper receives the caption, the ReplacePOPoint progress-bar
                        ' constant and the parameter. The lambda it calls passes this instance,
                        ' the row handed back by the helper and the original parameter on to
                        ' ActionHelper.ReplacePOPoint.
                        Await ActionHelper.ExecuteActionOnSelectedFeatureAsync(Of ViewModel_FeatureAndOperation)(
                            message,
                            CONST_ProgressBarEreignis_ReplacePOPoint,
                            SelectedFeatAndOprView,
                            Function(selectedFeatAndOpr As ViewModel_FeatureAndOperation) ActionHelper.ReplacePOPoint(Me, selectedFeatAndOpr, SelectedFeatAndOprView))
                    End Function,
                    Function() IsSingleFeatureSelected())
            End If
            Return _Command_ReplacePOPoint
        End Get
    End Property

    Private _Command_UpdateFeature As AsyncRelayCommand(Of ViewModel_FeatureAndOperation)
    Public ReadOnly Property Command_UpdateFeature() As AsyncRelayCommand(Of ViewModel_FeatureAndOperation)
        Get
            If _Command_UpdateFeature Is Nothing Then
                _Command_UpdateFeature = New AsyncRelayCommand(Of ViewModel_FeatureAndOperation)(
                    Async Function(featAndOpr As ViewModel_FeatureAndOperation)
                        Const CONST_Method_Name As String = "Command_UpdateFeature"
                        Dim message As String = $"{ConstClassName} - {CONST_Method_Name}"

                        ' Same flow as Command_ReplacePOPoint, but with the update progress
                        ' constant and ActionHelper.UpdateCSVFeature.
                        Await ActionHelper.ExecuteActionOnSelectedFeatureAsync(Of ViewModel_FeatureAndOperation)(
                            message,
                            CONST_ProgressBarEreignis_Update_CSVFeature,
                            featAndOpr,
                            Function(selectedFeatAndOpr As ViewModel_FeatureAndOperation) ActionHelper.UpdateCSVFeature(Me, selectedFeatAndOpr, featAndOpr))
                    End Function,
                    Function(featAndOpr As ViewModel_FeatureAndOperation)
                        ' Nothing gives False. Otherwise the parameter's own IsChangeFeature
                        ' decides, not this instance's, so a context menu on another row enables
                        ' or disables according to that row.
                        If featAndOpr Is Nothing Then Return False
                        Return featAndOpr.IsChangeFeature
                    End Function)
            End If
            Return _Command_UpdateFeature
        End Get
    End Property

#End Region ' Measure Commands

    Private _Command_CADInfo As RelayCommand
    Public ReadOnly Property Command_CADInfo() As RelayCommand
        Get
            ' This local is captured by both lambdas only when the command is first built. Later
            ' reads of the property declare a fresh local that no lambda uses.
            Dim featAndOprView As ViewModel_FeatureAndOperation = Nothing
            If _Command_CADInfo Is Nothing Then
                _Command_CADInfo = New RelayCommand(
                    Sub(obj As Object)
                        Const CONST_Method_Name As String = "Command_CADInfo"
                        Dim message As String = $"{ConstClassName} - {CONST_Method_Name}"

                        ' Implicit conversion from Object to the row type. It is assigned here
                        ' again instead of relying on the value left by CanExecute, and CanExecute
                        ' lets only rows through.
                        featAndOprView = obj
                        ActionHelper.CreateCADInfo(Me, featAndOprView)
                    End Sub,
                    Function(obj As Object)
                        ' Enabled for any parameter that is a ViewModel_FeatureAndOperation,
                        ' whichever row it is, and disabled for Nothing or other types.
                        featAndOprView = TryCast(obj, ViewModel_FeatureAndOperation)
                        Return featAndOprView IsNot Nothing
                    End Function)
            End If
            Return _Command_CADInfo
        End Get
    End Property

    Private _Command_CADInfoPlungedHoles As RelayCommand
    Public ReadOnly Property Command_CADInfoPlungedHoles() As RelayCommand
        Get
            ' Same shape as Command_CADInfo: the captured local is shared by both lambdas of the
            ' first-built command.
            Dim featAndOprView As ViewModel_FeatureAndOperation = Nothing
            If _Command_CADInfoPlungedHoles Is Nothing Then
                _Command_CADInfoPlungedHoles = New RelayCommand(
                    Sub(obj As Object)
                        Const CONST_Method_Name As String = "Command_CADInfoPlungedHoles"
                        Dim message As String = $"{ConstClassName} - {CONST_Method_Name}"

                        featAndOprView = obj
                        ' The row is handed with this instance to
                        ' ActionHelper.CreateCADInfoPlungedHoles.
                        ActionHelper.CreateCADInfoPlungedHoles(Me, featAndOprView)
                    End Sub,
                    Function(obj As Object)
                        featAndOprView = TryCast(obj, ViewModel_FeatureAndOperation)
                        If featAndOprView Is Nothing Then Return False
                        Return True
                    End Function)
            End If
            Return _Command_CADInfoPlungedHoles
        End Get
    End Property

    Private _Command_CADInfoHoles As RelayCommand
    Public ReadOnly Property Command_CADInfoHoles() As RelayCommand
        Get
            Dim featAndOprView As ViewModel_FeatureAndOperation = Nothing
            If _Command_CADInfoHoles Is Nothing Then
                _Command_CADInfoHoles = New RelayCommand(
                    Sub(obj As Object)
                        Const CONST_Method_Name As String = "Command_CADInfoHoles"
                        Dim message As String = $"{ConstClassName} - {CONST_Method_Name}"

                        featAndOprView = obj
                        ' The row is handed with this instance to ActionHelper.CreateCADInfoHole.
                        ActionHelper.CreateCADInfoHole(Me, featAndOprView)
                    End Sub,
                    Function(obj As Object)
                        featAndOprView = TryCast(obj, ViewModel_FeatureAndOperation)
                        If featAndOprView Is Nothing Then Return False
                        Return True
                    End Function)
            End If
            Return _Command_CADInfoHoles
        End Get
    End Property

    ''' <summary>
    ''' Written by Command_Test's CanExecute on every check, so it holds the last parameter tested,
    ''' as a row or as Nothing.
    ''' </summary>
    Private TestFeatureAndOprView As ViewModel_FeatureAndOperation

    Private _Command_Test As RelayCommand
    Public ReadOnly Property Command_Test() As RelayCommand
        Get
            If _Command_Test Is Nothing Then
                _Command_Test = New RelayCommand(
                    Sub(obj As Object)
                        Const CONST_Method_Name As String = "Command_CADInfo"
                        Dim message As String = $"{ConstClassName} - {CONST_Method_Name}"
                    End Sub,
                    Function(obj As Object)
                        TestFeatureAndOprView = TryCast(obj, ViewModel_FeatureAndOperation)
                        If TestFeatureAndOprView Is Nothing Then Return False
                        ' Besides non-row parameters, rows whose IsIncompletlyDefined is True are
                        ' also refused.
                        If TestFeatureAndOprView IsNot Nothing AndAlso TestFeatureAndOprView.IsIncompletlyDefined Then Return False
                        Return True
                    End Function)

            End If
            Return _Command_Test
        End Get
    End Property

    Private _Command_ShowHideColumns As RelayCommand
    Public ReadOnly Property Command_ShowHideColumns() As RelayCommand
        Get
            If _Command_ShowHideColumns Is Nothing Then
                _Command_ShowHideColumns = New RelayCommand(
                    Sub(obj As Object)
                        Const CONST_Method_Name As String = "Command_ShowHideColumns"
                        Dim message As String = $"{ConstClassName} - {CONST_Method_Name}"
                    End Sub,
                    Function(obj As Object)
                        Return True
                    End Function)
            End If
            Return _Command_ShowHideColumns
        End Get
    End Property

    Protected _Command_UndoMappen As RelayCommand
    Public ReadOnly Property Command_UndoMappen() As RelayCommand
        Get
            If _Command_UndoMappen Is Nothing Then
                ' Always enabled. The undo logic itself lives in
                ' OnClickExecute_Command_UndoMappen.
                _Command_UndoMappen = New RelayCommand(AddressOf OnClickExecute_Command_UndoMappen, Function() True)
            End If
            Return _Command_UndoMappen
        End Get
    End Property

#End Region ' Commands

#Region "Command_F9 & other Mappens Commands"

    Protected _Command_F9Neu As RelayCommand
    Public ReadOnly Property Command_F9Neu() As RelayCommand
        Get
            If _Command_F9Neu Is Nothing Then
                _Command_F9Neu = New RelayCommand(
                    Sub(obj As Object)
                        Const CONST_Method_Name As String = "Command_F9Neu"
                        Dim message As String = $"{ConstClassName} - {CONST_Method_Name}"

                        Dim VM_FeatureAndOperation As IViewModel_CSVFeature = TryCast(obj, IViewModel_CSVFeature)
                        ' Breaks into the debugger only when one is attached and the parameter
                        ' implements IViewModel_CSVFeature. Otherwise the handler returns without
                        ' effect.
                        If VM_FeatureAndOperation IsNot Nothing AndAlso Debugger.IsAttached Then
                            Debugger.Break()
                        End If
                    End Sub,
                    Function(obj As Object)
                        Dim VM_FeatureAndOperation As IViewModel_CSVFeature = TryCast(obj, IViewModel_CSVFeature)
                        Return True
                    End Function)
            End If
            Return _Command_F9Neu
        End Get
    End Property

    ''' <summary>
    ''' Protected like _Command_F9Neu, so derived view models reach the same cached command.
    ''' </summary>
    Protected _Comand_F9 As RelayCommand
    ''' <summary>
    ''' IsReadyForMappingProcess decides whether F9 is enabled.
    ''' </summary>
    Public ReadOnly Property Command_F9() As RelayCommand
        Get
            If _Comand_F9 Is Nothing Then
                _Comand_F9 = New RelayCommand(
                    AddressOf MarkAsReadyForMapping_or_StartMapping,
                    AddressOf IsReadyForMappingProcess)
            End If
            Return _Comand_F9
        End Get
    End Property

#End Region 'Command_F9 & other Mappens Commands

#Region "Propertys"

#Region "Status bar: StatusPoint in work and FeatureView; Mouse over Document Window -> Status bar: Document window name and line and char position"

    Private _StatusEinstellpunktView As ViewModel_StatusEinstellpunkt
    Private _StatusAlignmentFeatureView As ViewModel_StatusAlignmentFeature

#End Region ' Status bar: StatusPoint in work and FeatureView; Mouse over Document Window -> Status bar: Document window name and line and char position

#Region "Ausrichtkommentar"

    Private _IsSelectedToCreateAnAlignment As Boolean

    Private _AusrichtKommentarAufPOPunkt As String

    Private _AusrichtKommentarAufT1 As String

#End Region ' Ausrichtkommentar

#Region "CSV Feature Properties"

#Region "FilterOff"

    <DebuggerBrowsable(DebuggerBrowsableState.Never)>
    Private _IsSymmetrical As Boolean

    Private _Filter_TELRILIN_Messprinzip As String

#End Region ' FilterOff

    Private _FilterOff As String ' kommt aus der ExportToExcel Datei, in jeder Zeile steht es

#Region "TriggerSide_IDInVectorPoint"

#Region "Execution - IsOneSideForExecution"

    Protected _IndexInList As Integer

#End Region ' Execution - IsOneSideForExecution

    Private _ID As String
    <DebuggerBrowsable(DebuggerBrowsableState.Never)>
    Protected _ID_InVectorBestFit As String

#End Region

#Region "CSV Feature part from table into one view model"

    ''' <summary>
    ''' Interface-typed CSV feature kept beside the concrete ClsCSVFeature field below; the two are
    ''' separate fields and nothing here keeps them equal.
    ''' </summary>
    Private _ICSVFeatureItem As Common.ProcessINSFile.ProcessINSFile.ICSVFeature

    ''' <summary>
    ''' Complete information about the view model CSV file and its associated raw data from the file columns.
    ''' </summary>
    ''' <remarks>Hier steht alles aus dem originalen CSV Datei mit allen Spalten</remarks>
    Private _CSVFeature As Common.ProcessINSFile.ProcessINSFile.ClsCSVFeature

    Private _OPR As CSV_OPR

#End Region

#Region "Set or indicate this feature as POPunkt feature"

    ''' <summary>
    ''' A second ClsCSVFeature beside _CSVFeature, so one row can carry its own CSV data and a PO
    ''' point feature at the same time. It is Protected, unlike _CSVFeature.
    ''' </summary>
    <DebuggerBrowsable(DebuggerBrowsableState.Never)>
    Protected _CSVFeaturePOPunkt As Common.ProcessINSFile.ProcessINSFile.ClsCSVFeature

#End Region ' Set or indicate this feature as POPunkt feature

#Region "General Properties"

    'Holds the Instance of the view model of this view model for more comfort
    <DebuggerBrowsable(DebuggerBrowsableState.Never)>
    Protected _VM As IViewModel_CSVFeature      'Hölt eine Instanz des ViewModel CSVFeature

#Region "View Model Features in Execution Order of inspection plan (MainWindow.ShowFeaturesInExecutionOrder bereich)"

    Private _VM_FeaturesAndOperationsInExecutionOrder As ViewModel_FeaturesAndOperationsInExecutionOrder

#End Region ' View Model Features in Execution Order of inspection plan

#Region "Basis- und BZW- und Special-Merkmal"

#End Region ' Basis- und BZW- und Special-Merkmal

#End Region ' General Properties

#Region "Feature Label"

    Private _FeatureLabel As Common.PCDWrapper.SharedClasses.ClsFeatureLabel

    Private _ListCSVFeatureInAlignmentView As List(Of ViewModel_CSVFeature)

#End Region ' Feature Label

#Region "PCDCmd and POPoint Command and References"

    'Hole alle CMDs die auf Basis von diesem Feature gemacht wurden -> MCAS
    Private _ReferencedFeatAndOpr As List(Of ViewModel_FeatureAndOperation)

    Private _SchreibeVonView As ClsSchreibeInsMessprogramm

    ''' <summary>
    ''' Two separate command wrappers, one for the PO point command and one for the feature command,
    ''' so each can be set or cleared on its own.
    ''' </summary>
    Private _POPunktWrapped As Common.PCDWrapper.ClsCommandWrapper
    Private _FeatureCommandWrapped As Common.PCDWrapper.ClsCommandWrapper

#Region "View Model POPunkt CMD and Vector Point features in _PP.VBInterface.ActiveRoutine.Commands"

    ''' <summary>
    ''' Unique ID of the storred CSVFeature in _PP.VBInterface.ActiveRoutine.Commands
    ''' </summary>
    Private _uidPOVektorPunkt As Common.PCDWrapper.ClsUID

#End Region ' View Model POPunkt CMD and Vector Point features

#Region "View Model FEATURE CMD Feature -> FEAT/... in _PP.VBInterface.ActiveRoutine.Commands"

    ''' <summary>
    ''' Unique ID of the storred PCD-CMD - Alignment or others.
    ''' <para>that was created based on current CSV-Feature.</para>
    ''' </summary>
    Private _uidPCDCmd As Common.PCDWrapper.ClsUID

#End Region ' View Model FEATURE CMD Feature

#End Region ' PCDCmd and POPoint Command and References

#Region "Mappen - Variables, Propertys, Commands and Methods"

    ''' <summary>
    ''' Mapping flags. DebuggerBrowsable(Never) keeps these fields out of the debugger's variable
    ''' windows, and they are Protected for derived view models.
    ''' </summary>
    <DebuggerBrowsable(DebuggerBrowsableState.Never)>
    Protected _IsMarkedForMapping As Boolean
    <DebuggerBrowsable(DebuggerBrowsableState.Never)>
    Protected _IsSelectedForMapping As Boolean
    <DebuggerBrowsable(DebuggerBrowsableState.Never)>
    Protected _IsMappedFully As Boolean
    <DebuggerBrowsable(DebuggerBrowsableState.Never)>
    Protected _IsAlreadyUsedForMapping As Boolean
    <DebuggerBrowsable(DebuggerBrowsableState.Never)>
    Protected _IsToolkitFeature As Boolean
    <DebuggerBrowsable(DebuggerBrowsableState.Never)>
    Protected _IsMarkedForXYZUpdate As Boolean

#Region "Vergleiche uidMappen aus Mappen.ini und CMD-UID aus PCDDMIS"

#End Region

    ''' <summary>
    ''' The two mapping partners have different types, ViewModel_FeatureToMap and
    ''' ViewModel_CSVFeature. _IndexSelectedMappedFeature is a plain Integer with no range enforced
    ''' by these declarations.
    ''' </summary>
    <DebuggerBrowsable(DebuggerBrowsableState.Never)>
    Protected _VM_MappedFeature As ViewModel_FeatureToMap
    <DebuggerBrowsable(DebuggerBrowsableState.Never)>
    Protected _VM_FeatureToMap As ViewModel_CSVFeature
    Protected _IndexSelectedMappedFeature As Integer

#End Region ' Mappen - Variables, Propertys, Commands and Methods

#Region "Local-CAD Alignment"
    Private _SectionCutPlaneID As String
#End Region

#Region "Properties to check/compare"

#Region "Point arrangement - POVector-Point is already present in PP?"

    Protected _IsVectorPointAlreadyPresentInPP As Boolean

#End Region ' Point arrangement - POVector-Point is already present in PP?

#Region "Create DMIS-ExportToExcel of *.INS.xml and Auswertung.xml File before comparing"

    ''' <summary>
    ''' Measurement Routine File and Import CSV File information.
    ''' </summary>
    ''' <remarks>From *.INS.xml file created from Measurement Routine.
    ''' <para>From *.xml file created from CSV converter export command.</para></remarks>
    Protected _VM_FileInfo_MeasurementRoutine As ViewModel_FileInfo
    Protected _VM_FileInfo_ImportCSV As ViewModel_FileInfo
#End Region

#End Region ' Properties to check/compare

#Region "GON"

#End Region

#Region "VERIFY Command"

    Private _IsVerified As Boolean

#End Region

#Region "PCDCMD are Skipped"

    Private _IsFeatureCouldNotBeWritten As Boolean

#End Region ' PCDCMD are Skipped

#Region "Change-Management"

    Protected _IsSkippedForChangeManagement As Boolean

    Protected _IsNotChangeManagementSupported As Boolean

#End Region ' Change-Management

#Region "Normteil"

#End Region ' Normteil

#Region "ESF File Updating or Checking Process"

    Protected _IsPCDAutoFeatureByUser As Boolean

    Protected _IsCmdIsDCCFeature As Boolean

#Region "ESF File Updating or Checking Process - TTPos ist gleich dem information im EinstellPunkt"

    Protected _IsMarkedForCADMatch As Boolean

#End Region ' ESF File Updating or Checking Process - TTPos.

#Region "ESF File Updating or Checking Process - Change-Management"

    Protected _IsESFUpdateFromCADPossible As Boolean

    Protected _IsReadyForESFMatchCADUdate As Boolean

#End Region ' ESF File Updating or Checking Process - Change-Management

#End Region

#Region "IsReadyForESFMatchCADUpdate"

    ''' <summary>
    ''' Separate CAD access views for general features and for plunged holes, matching the separate
    ''' CADInfo commands above.
    ''' </summary>
    Protected _CADAccessView As CadAccessViewModel

    Protected _CADAccessPlungedHolesView As CadAccessPlungedHoleViewModel

#End Region ' IsReadyForESFMatchCADUpdate

    Private _VM_BitOnLayer As ViewModel_BitOnLayer

#End Region ' CSV Feature Properties

#Region "Inhalt des Views ViewModel_FeatureAndOperationToolTip"

    'für Aktualisieren das Feature ist gerade:
    Protected _ToolTipAufFeatureID As String
    Protected _ToolTipAufCMType As String     'welcher CMTyp (Alignment, Measurem, usw.) bei Change-Management schon an diesem Feature alles angelegt worden ist.
    Protected _ToolTipPCDAutoFeature As String

#Region "IppDMS Feature CMD"

    ''' <summary>
    ''' Hält den REF=Name des PCDFeatures auf Bassis von diesem CSVFeature das in dem PP existiert. 
    ''' </summary>
    Private _NamePCDFeature As String

#End Region

#Region "IppDMS PCDCmd wo als REF-Argument der Name des aktuellen PCD-Features (aktuelle CSVFeature)"

#End Region ' IppDMS PCDCmd wo als REF-Argument der Name des aktuellen PCD-Features (aktuelle CSVFeature)

#End Region ' Inhalt des Views ViewModel_FeatureAndOperationToolTip

#Region "IPPDmsFeatureView"

    Protected _IppDmsFeatureView As ClsIppDMSFeaturePresenter
    Protected _IppDMSQCGroupView As ClsIppDMSQCGroupPresenter
    Protected _IppDmsGroupFeatureView As ClsIppDMSGroupFeaturePresenter

#End Region

#Region "Widend Feature View"

#End Region

#Region "IsSelected also wenn Features ausgewählt not auf oberflächen (auf datagridRows) - sondern in anderen Listen oder Auswahlliste"

    <DebuggerBrowsable(DebuggerBrowsableState.Never)>
    Protected _IsSelected As Boolean

    <DebuggerBrowsable(DebuggerBrowsableState.Never)>
    Protected _IsVWMPFeatureInSettingsTab As Boolean

#End Region ' IsSelected also wenn Features ausgewählt not auf oberflächen (auf datagridRows) - sondern in anderen Listen oder Auswahlliste

#Region "IsSelectedItems Binding from View"

#End Region ' IsSelectedItems Binding from View

#Region "ESF File Updating or Checking Process with Collision detection"

    Private _ImageSource As System.Windows.Media.Imaging.BitmapSource

#End Region

#Region "IsSelectedItems"

    <DebuggerBrowsable(DebuggerBrowsableState.Never)>
    Protected _Localize As Common.Localization.CSVConverterView.ViewModel.LocalizeCSV

#Region "Feature Ar-t1.ins"

    <DebuggerBrowsable(DebuggerBrowsableState.Never)>
    Protected _VWFeature As ClsVWFeature

#End Region

#End Region

#Region "Feature IDs aus der PCDDMIS und CSV-Feature aus CSV-Datei mit Mappen.ini vergleichen (UID_Mappen aus PCD aus _PP und INI-Datei)"

    ''' <summary>
    ''' Declared with Implements, so handlers added through an IViewModel_CSVFeature reference
    ''' attach to this same event.
    ''' </summary>
    Public Event IsChangeOnICSVFeaturePresenterEvent As EventHandler(Of IsChangeCSVFeaturePresenterEventArgs) Implements IViewModel_CSVFeature.IsChangeOnICSVFeaturePresenterEvent

#End Region

#End Region ' Propertys

#Region "Functions - suchen in Nominal_XYZIJK nach ID abhängig ind welchem Spalte von CSV-Datei sie zu finden ist"

    ''' <summary>
    ''' ReadOnly, so unlike _OPR it can only be assigned in a constructor of this class.
    ''' </summary>
    Private ReadOnly _IOPR As CSV_OPR

#End Region ' Functions - suchen in Nominal_XYZIJK nach ID abhängig ind welchem Spalte von CSV-Datei sie zu finden ist

#Region "PP Functions with more Parameters"

    ''' <summary>
    ''' Only this class raises these events. The execution-order list handles the two public ones.
    ''' </summary>
    Public Event EventTrackIsAlreadyPresent As EventTrackIsAlreadyPresentEventHandler

    ''' <summary>
    ''' Private, so only code inside this class can attach handlers, unlike the two public events
    ''' beside it.
    ''' </summary>
    Private Event EventPOPointWasAdded As EventPOPointWasAddedEventHandler

    Public Event EventIsSelectedHasChanged As EventIsSelectedHasChangedEventHandler

#End Region ' Added To PP

#Region "ESF File Updating or Checking Process with Collision detection"

    ''' <summary>
    ''' A public field rather than a property, so assigning it raises no property-change
    ''' notification.
    ''' </summary>
    Public VM_ESF As ViewModel_ESF

#End Region

#Region "Mapping Alpha Version im sinne von Haben wir so viele Toolkit Merkmal, so können wir sie zufallmäßig mappen"

    ''' <summary>
    ''' Prefix of every error caption built by the commands, for example
    ''' "ViewModel_FeatureAndOperation - Command_CADInfo".
    ''' </summary>
    Private Const ConstClassName As String = "ViewModel_FeatureAndOperation"

    ''' <summary>
    ''' Passed to ClsWritePCDCommands by Command_VWMPToPCD when the PO points are written.
    ''' </summary>
    Private CSVFeaturesPresenter As ViewModel_CSVFeatures

    <DebuggerBrowsable(DebuggerBrowsableState.Never)>
    Protected _DebugSettingsPresenter As DebugSettingsPresenter

#End Region ' Mapping Alpha Version im sinne von Haben wir so viele Toolkit Merkmal, so können wir sie zufallmäßig mappen

#Region "Mapping: Haben wir so viele Toolkit Merkmal, so können wir sie zufallmäßig mappen"

#End Region ' Mapping: Haben wir so viele Toolkit Merkmal, so können wir sie zufallmäßig mappen

#Region "Mappen Werkzeug von CSV mit denen von PP und DMIS Programm - increment Code - Philosphie (inc, dec or unverändert)"

    ''' <summary>
    ''' Shared, so a single value serves every instance. ReadOnly, so it can only be assigned at
    ''' declaration or in a Shared constructor.
    ''' </summary>
    Public Shared ReadOnly INDEX_Int32MaxValue As Integer = Integer.MaxValue
    Protected _IsMarkedForWriteIt As Boolean

    ''' <summary>
    ''' Set to True through IsMarkedForFlipVector by the Flipped branches of the vector-point and
    ''' hit-pattern commands, either on the selected row or on the row passed in.
    ''' </summary>
    Protected _IsMarkedForFlipVector As Boolean
    Private _IsAlreadyPresentInPP As Boolean
#End Region ' Mappen Werkzeug von CSV mit denen von PP und DMIS Programm - increment Code (inc or dec)

End Class
End Namespace
