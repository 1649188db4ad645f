' Wraps one error, warning or information message from INS file processing so it can be shown in a
' WPF list, and links it to the matching entry in the features-and-operations tree. The main
' constructor stores the message, its CSV feature and the CSV features view model. It then picks
' an icon from the message's status or type, and looks up the tree entry by feature or operation
' name. Most text properties read and write straight through to the wrapped message and raise
' PropertyChanged. The lazily built select command later makes the stored tree entry the single
' selection in the features pane, showing a wait cursor and switching deferred scrolling off while
' it works.
Imports System.ComponentModel
Imports System.Windows.Input
Imports System.Windows
Imports System.Windows.Media.Imaging


Imports Common.ProcessINSFile
Imports Common.PCDInfo
Imports Common.Helper.nRelayCommand
Imports CSVConverter.Viewmodel.Base


Namespace ViewModel

Public Class ViewModel_ErrorWarningMessage
    Implements INotifyPropertyChanged
    ''' <summary>
    ''' Used as the caption prefix of the message boxes shown when a constructor fails.
    ''' </summary>
    Private Const ConstClassName As String = "ViewModel_ErrorWarningMessage"

    ''' <summary>
    ''' Holds the wrapped message; ID, Description, AdditionalInformation, Line, Type and File all
    ''' read and write through it, so they need a message that is not Nothing.
    ''' </summary>
    Private _ErrorWarningMessage As Common.ProcessINSFile.ProcessINSFile.clsErrorWarningMessage
    ''' <summary>
    ''' Copied from the message's StatusFeature in the main constructor; when it is set, its Status
    ''' rather than the message Type decides the icon.
    ''' </summary>
    Private _StatusFeature As Common.ProcessINSFile.ProcessINSFile.ClsStatusFeature

    <DebuggerBrowsable(DebuggerBrowsableState.Never)>
    Protected _CSVFeature As Common.ProcessINSFile.ProcessINSFile.ClsCSVFeature

    ''' <summary>
    ''' Supplies the execution-order tree, the main window cursor and the data grid settings used by
    ''' the select command; while it is Nothing the command is disabled.
    ''' </summary>
    Private _VM_CSVFeatures As ViewModel_CSVFeatures

    ''' <summary>
    ''' The tree entry found by name in the constructor; it is Nothing when no CSV features view
    ''' model was given or no entry matched.
    ''' </summary>
    Private _VM_FeatureAndOperation As ViewModel_FeatureAndOperation

    <DebuggerBrowsable(DebuggerBrowsableState.Never)>
    Protected _IsSelectedItem As Boolean
    <DebuggerBrowsable(DebuggerBrowsableState.Never)>
    Protected _IsSelected As Boolean
    <DebuggerBrowsable(DebuggerBrowsableState.Never)>
    Protected _Image As BitmapSource

    ''' <summary>
    ''' Created on the first read of Command_SelectItemInFeaturesPane and reused after that.
    ''' </summary>
    Protected _Command_SelectItemInFeaturesPane As RelayCommand

    Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged

    ''' <summary>
    ''' Leaves every field Nothing, so the properties that pass through to the message throw until
    ''' ErrorWarningMessage is assigned.
    ''' </summary>
    Public Sub New()
        Try


        Catch ex As Exception
            Common.WpfCustomControlLib.CustomMessageBox.Show(ex.Message, ConstClassName + " - Sub New", MessageBoxButton.OK, MessageBoxImage.Warning)
        End Try
    End Sub

    Public Sub New(ByRef _ErrorWarningMessage As Common.ProcessINSFile.ProcessINSFile.clsErrorWarningMessage, ByRef _CSV As Common.ProcessINSFile.ProcessINSFile.ClsCSVFeature, _VM_CSVFeatures As ViewModel_CSVFeatures)
        Try
            Me.ErrorWarningMessage = _ErrorWarningMessage

            ' Assigns the field directly and bypasses the CSVFeature setter, so no PropertyChanged
            ' is raised during construction.
            _CSVFeature = _CSV
            Me.VM_CSVFeatures = _VM_CSVFeatures

            ' Reads through the property that was just set; if the message itself is Nothing, this
            ' throws and the catch shows the error in a message box.
            Me.StatusFeature = ErrorWarningMessage.StatusFeature

            Dim iType As Common.ProcessINSFile.ProcessINSFile.ENUM_STATUS_TYPE
            iType = Me.ErrorWarningMessage.Type

            Dim bitmap As System.Drawing.Bitmap

            ' A StatusFeature that is present takes precedence: its Status alone selects the icon,
            ' and the message Type is used only when StatusFeature is Nothing.
            If Not Me.StatusFeature Is Nothing Then
                Select Case ErrorWarningMessage.StatusFeature.Status
                    Case Common.ProcessINSFile.ProcessINSFile.ENUM_STATUS.ERR
                        bitmap = My.Resources.ErrorNew
                    Case Common.ProcessINSFile.ProcessINSFile.ENUM_STATUS.WAR
                        bitmap = My.Resources.WarningImage
                    Case Common.ProcessINSFile.ProcessINSFile.ENUM_STATUS.INF
                        bitmap = My.Resources.Information_3
                    Case Else
                        Common.WpfCustomControlLib.CustomMessageBox.Show(String.Format("{0} - {1}", ConstClassName, "Sun New(1)"), "Unsupported case", MessageBoxButton.OK, MessageBoxImage.Warning)
                End Select
            Else
                ' Without a StatusFeature, the Type is grouped. For example,
                ' Warning_CSV_Feature_not_found_in_INS gives the warning icon,
                ' Error_Alignment_needs_to_exist gives the error icon, and any type not listed
                ' falls through to the information icon.
                Select Case iType
                    Case Common.ProcessINSFile.ProcessINSFile.ENUM_STATUS_TYPE.Error_ACAM_BATCH_IS_NOT_ACTIVE, _
                    Common.ProcessINSFile.ProcessINSFile.ENUM_STATUS_TYPE.Error_Not_known_in_CADNominals, _
                    Common.ProcessINSFile.ProcessINSFile.ENUM_STATUS_TYPE.Error_Syntax_Error_in_NTE_Field_Uncommented, _
                    Common.ProcessINSFile.ProcessINSFile.ENUM_STATUS_TYPE.Error_Alignment_type_is_unknown, _
                    Common.ProcessINSFile.ProcessINSFile.ENUM_STATUS_TYPE.Error_Alignment_needs_to_exist, _
                    Common.ProcessINSFile.ProcessINSFile.ENUM_STATUS_TYPE.Error_only_RPM_based_alignment_commands_are_allowed
                        bitmap = My.Resources.ErrorNew
                    Case Common.ProcessINSFile.ProcessINSFile.ENUM_STATUS_TYPE.Warning_Feature_not_found_in_CSV, _
                    Common.ProcessINSFile.ProcessINSFile.ENUM_STATUS_TYPE.Warning_CSV_Feature_not_found_in_INS, _
                    Common.ProcessINSFile.ProcessINSFile.ENUM_STATUS_TYPE.Warning_Feature_is_using_the_same_PP_Command_number_more_than_one_time, _
                    Common.ProcessINSFile.ProcessINSFile.ENUM_STATUS_TYPE.Warning_Feature_is_using_the_same_PP_Command_Text_more_than_one_time
                        bitmap = My.Resources.WarningImage
                    Case Else
                        bitmap = My.Resources.Information_3
                End Select
            End If

            ' This turns the bitmap into a WPF BitmapSource. The Image setter raises no
            ' change notification, so the icon has to be assigned here, before any binding reads
            ' it.
            Me.Image = Converter.Converter_ErrorWarningMessageTypeToImage.CreateSourceFromBitmap(bitmap)

            ' The CSV feature's name is the default key for finding the tree entry; if no CSV
            ' feature was passed, this throws, the catch reports it, and the lookup below does not
            ' run.
            Dim FeatureOrPartProgramName As String = CSVFeature.CSVFeatureName

            ' For the two operation-related error types, the key becomes the name of the operation
            ' on the StatusFeature, so the lookup finds that operation's entry rather than a
            ' feature's.
            Select Case iType
                Case Common.ProcessINSFile.ProcessINSFile.ENUM_STATUS_TYPE.Error_Operation_is_not_defined_with_IPP_Command, _
                Common.ProcessINSFile.ProcessINSFile.ENUM_STATUS_TYPE.Error_Operation_length_exceeds_available_lines_in_IPP_file
                    FeatureOrPartProgramName = Me.ErrorWarningMessage.StatusFeature.OPR.Name
            End Select

            If Not VM_CSVFeatures Is Nothing Then
                ' Searches the execution-order tree by name; a miss leaves VM_FeatureAndOperation
                ' as Nothing.
                _VM_FeatureAndOperation = VM_CSVFeatures.VM_FeaturesAndOperationsInExecutionOrder.Find_VM_FeatOrOPR_ByID(FeatureOrPartProgramName)

                ' Fills the tree entry's base-class Image from its ImageSource only while that
                ' Image is still empty, so an image that is already set is kept. The cast to
                ' BitmapImage throws if ImageSource is another kind of image, and the catch
                ' reports that.
                If Not _VM_FeatureAndOperation Is Nothing AndAlso
                    CType(_VM_FeatureAndOperation, ViewModelBase_TreeView).Image Is Nothing AndAlso
                    Not _VM_FeatureAndOperation.ImageSource Is Nothing Then

                    CType(_VM_FeatureAndOperation, ViewModelBase_TreeView).Image = CType(_VM_FeatureAndOperation.ImageSource, BitmapImage)
                End If
            End If
        Catch ex As Exception
            Common.WpfCustomControlLib.CustomMessageBox.Show(ex.Message, ConstClassName + " - Sub New", MessageBoxButton.OK, MessageBoxImage.Warning)
        End Try
    End Sub

#Region "Properties"

    ''' <summary>
    ''' Setting this raises no PropertyChanged and does not recompute StatusFeature, Image or the
    ''' tree entry, because those are derived only in the constructor.
    ''' </summary>
    Public Property ErrorWarningMessage() As Common.ProcessINSFile.ProcessINSFile.clsErrorWarningMessage
        Get
            Return Me._ErrorWarningMessage
        End Get
        Set(ByVal value As Common.ProcessINSFile.ProcessINSFile.clsErrorWarningMessage)
            Me._ErrorWarningMessage = value
        End Set
    End Property


    Public Property StatusFeature() As Common.ProcessINSFile.ProcessINSFile.ClsStatusFeature
        Get
            Return Me._StatusFeature
        End Get
        Set(ByVal value As Common.ProcessINSFile.ProcessINSFile.ClsStatusFeature)
            Me._StatusFeature = value
        End Set
    End Property

    ''' <summary>
    ''' Returns NONE when no message is wrapped or the message has no StatusFeature. Otherwise it
    ''' reads StatusFeature.Status.
    ''' </summary>
    Public ReadOnly Property ErrorWarningMessageStatus() As Common.ProcessINSFile.ProcessINSFile.ENUM_STATUS
        Get
            Dim _Status As Common.ProcessINSFile.ProcessINSFile.ENUM_STATUS = Common.ProcessINSFile.ProcessINSFile.ENUM_STATUS.NONE
            If Not Me.ErrorWarningMessage Is Nothing AndAlso Not Me.ErrorWarningMessage.StatusFeature Is Nothing Then
                Return Me.ErrorWarningMessage.StatusFeature.Status
            End If
            Return _Status
        End Get
    End Property

    ''' <summary>
    ''' Only this setter notifies; the constructor writes the field directly.
    ''' </summary>
    Public Property CSVFeature() As Common.ProcessINSFile.ProcessINSFile.ClsCSVFeature
        Get
            Return Me._CSVFeature
        End Get
        Set(ByVal value As Common.ProcessINSFile.ProcessINSFile.ClsCSVFeature)
            Me._CSVFeature = value
            OnPropertyChanged("CSVFeature")
        End Set
    End Property

    Public Property VM_CSVFeatures() As ViewModel_CSVFeatures
        Get
            Return Me._VM_CSVFeatures
        End Get
        Set(ByVal value As ViewModel_CSVFeatures)
            Me._VM_CSVFeatures = value
        End Set
    End Property

    Public ReadOnly Property VM_FeatureAndOperation() As ViewModel_FeatureAndOperation
        Get
            Return Me._VM_FeatureAndOperation
        End Get
    End Property

    ''' <summary>
    ''' Returns Nothing when there is no CSV features view model; the select command's CanExecute
    ''' depends on this.
    ''' </summary>
    Public ReadOnly Property FeaturesAndOperationsView() As ViewModel_FeaturesAndOperationsInExecutionOrder
        Get
            If Not Me.VM_CSVFeatures Is Nothing Then
                Return Me.VM_CSVFeatures.VM_FeaturesAndOperationsInExecutionOrder
            End If
            Return Nothing
        End Get
    End Property
    ''' <summary>
    ''' IsSelectedItem and IsSelected are separate flags, and each one raises change notification
    ''' under its own name.
    ''' </summary>
    Public Property IsSelectedItem As Boolean
        Get
            Return _IsSelectedItem
        End Get
        Set(ByVal value As Boolean)
            _IsSelectedItem = value
            OnPropertyChanged("IsSelectedItem")
        End Set
    End Property

    Public Property IsSelected As Boolean
        Get
            Return _IsSelected
        End Get
        Set(ByVal value As Boolean)
            _IsSelected = value
            OnPropertyChanged("IsSelected")
        End Set
    End Property


    Public Property Image As BitmapSource
        Get
            Return _Image
        End Get
        Set(ByVal value As BitmapSource)
            _Image = value
        End Set
    End Property
#End Region

    Public Property ID() As String
        Get
            Return _ErrorWarningMessage.ID
        End Get
        Set(ByVal value As String)
            _ErrorWarningMessage.ID = value
            OnPropertyChanged("ID")
        End Set
    End Property

    Public Property Description() As String
        Get
            Return _ErrorWarningMessage.Description
        End Get
        Set(ByVal value As String)
            _ErrorWarningMessage.Description = value
            OnPropertyChanged("Description")
        End Set
    End Property

    Public Property AdditionalInformation() As String
        Get
            Return _ErrorWarningMessage.AdditionalInformation
        End Get
        Set(ByVal value As String)
            _ErrorWarningMessage.AdditionalInformation = value
            OnPropertyChanged("AdditionalInformation")
        End Set
    End Property

    Public Property Line() As Integer
        Get
            Return _ErrorWarningMessage.Line
        End Get
        Set(ByVal value As Integer)
            _ErrorWarningMessage.Line = value
            OnPropertyChanged("Line")
        End Set
    End Property

    ''' <summary>
    ''' Exposed as an Integer, although the constructor reads the same value as ENUM_STATUS_TYPE;
    ''' writing it does not update the icon.
    ''' </summary>
    Public Property Type() As Integer
        Get
            Return _ErrorWarningMessage.Type
        End Get
        Set(ByVal value As Integer)
            _ErrorWarningMessage.Type = value
            OnPropertyChanged("Type")
        End Set
    End Property

    Public Property File() As String
        Get
            Return _ErrorWarningMessage.File
        End Get
        Set(ByVal value As String)
            _ErrorWarningMessage.File = value
            OnPropertyChanged("File")
        End Set
    End Property

#Region "Command_SelectItemInFeaturesPane"

    ''' <summary>
    ''' Built once on first read, with a lambda for execution and
    ''' CanExecute_Command_SelectItemInFeaturesPane as the check that enables it.
    ''' </summary>
    Public ReadOnly Property Command_SelectItemInFeaturesPane() As RelayCommand
        Get
            If _Command_SelectItemInFeaturesPane Is Nothing Then
                _Command_SelectItemInFeaturesPane = New RelayCommand(Sub()
                                                                         OnClickExecute_Command_SelectItemInFeaturesPane()
                                                                     End Sub,
                                                                     AddressOf CanExecute_Command_SelectItemInFeaturesPane)

            End If
            Return _Command_SelectItemInFeaturesPane
        End Get
    End Property

    ''' <summary>
    ''' Makes the tree entry linked to this message the only selected item in the features pane.
    ''' </summary>
    Private Sub OnClickExecute_Command_SelectItemInFeaturesPane()
        Dim FuncName As String = String.Format("{0} - {1}", ConstClassName, "OnClickExecute_Command_SelectItemInFeaturesPane")

        Try
            Trace.WriteLine(FuncName)
            ' The wait cursor is set and PumpEvents is called before any selection change begins.
            VM_CSVFeatures.VM_MainWindow.Cursor = Cursors.Wait
            ViewModel.Services.PresenterServices.PumpEvents()


            ' Deferred scrolling stays off while the selection is being changed and is turned back
            ' on at the end of the method.
            VM_CSVFeatures.DatagridSettingsView.IsDeferredScrollingEnabled = False

            ' Always deselect the previous selected item
            FeaturesAndOperationsView.SelectedFeatAndOPR.Clear()
            ' Clearing and then adding makes the linked entry the single selection, matching the
            ' SelectedItem that is set next.
            FeaturesAndOperationsView.SelectedFeatAndOPR.Add(VM_FeatureAndOperation)
            FeaturesAndOperationsView.SelectedItem = VM_FeatureAndOperation
            FeaturesAndOperationsView.IsSelected = True

            VM_CSVFeatures.VM_MainWindow.Cursor = Cursors.Arrow
            ViewModel.Services.PresenterServices.PumpEvents()

            ' After the cursor reset and a second PumpEvents, the same single selection and
            ' SelectedItem are applied again, this time without setting IsSelected.
            FeaturesAndOperationsView.SelectedFeatAndOPR.Clear()
            FeaturesAndOperationsView.SelectedFeatAndOPR.Add(VM_FeatureAndOperation)
            FeaturesAndOperationsView.SelectedItem = VM_FeatureAndOperation


            VM_CSVFeatures.DatagridSettingsView.IsDeferredScrollingEnabled = True
        Catch ex As Exception
            Common.WpfCustomControlLib.CustomMessageBox.Show(ex.Message, FuncName, MessageBoxButton.OK, MessageBoxImage.Warning)
        Finally
            ' Also runs after an exception, so deferred scrolling and the arrow cursor are always restored.
            VM_CSVFeatures.DatagridSettingsView.IsDeferredScrollingEnabled = True
            VM_CSVFeatures.VM_MainWindow.Cursor = Cursors.Arrow
        End Try

    End Sub
#End Region

    ''' <summary>
    ''' Raises PropertyChanged with the given property name; subclasses may override it.
    ''' </summary>
    Protected Overridable Sub OnPropertyChanged(ByVal propertyName As String)
        RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(propertyName))
    End Sub

    ''' <summary>
    ''' New for PC DMIS Plug-In
    ''' </summary>
    Private Function CanExecute_Command_SelectItemInFeaturesPane() As Boolean
        ' Enabled only when both the CSV features view model and its execution-order view exist;
        ' it does not check whether a tree entry was found.
        If Not Me.VM_CSVFeatures Is Nothing AndAlso
            Not Me.FeaturesAndOperationsView Is Nothing Then
            Return True
        End If
        Return False
    End Function

End Class
End Namespace
