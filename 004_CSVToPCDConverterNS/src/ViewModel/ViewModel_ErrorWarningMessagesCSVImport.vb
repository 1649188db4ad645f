' Builds the error and warning summary pane for the last CSV import. The constructor walks the
' import status list once. Only entries with status ERROR and type
' SelectedFileDoesNotMatchGenericSpecifications become items in Errors, while Warnings and
' Messages start empty. Count adds up all three lists. Each list setter moves SeletedIndex to the
' first non-empty list, in the order Errors, Warnings, Messages. Every setter that notifies raises
' PropertyChanged by name, and the IAvalonPane members let the docking layout host this view model
' as a pane.
Imports System.ComponentModel
Imports System.Windows
Imports AvalonDock.Presentation.ViewModel
Imports CSVToPCDConverter_NS.ViewModel
Imports Common.Localization.CSVConverterView.ViewModel
Imports Common.WpfCustomControlLib
Imports Common.ProcessINSFile.ProcessINSFile

Namespace ViewModel

    ''' <summary>
    ''' Gives an error and warning summary for the current csv file which is imported last
    ''' </summary>
    Public Class ViewModel_ErrorWarningMessagesCSVImport
        Implements INotifyPropertyChanged
        Implements IAvalonPane

        Private _CSVFeatures As ClsCSVFeatures
        Private _VM_CSVFeatures As ViewModel_CSVFeatures

        Public Property VM_CSVFeatures() As ViewModel_CSVFeatures
            Get
                Return _VM_CSVFeatures
            End Get
            Set(ByVal value As ViewModel_CSVFeatures)
                _VM_CSVFeatures = value
            End Set
        End Property

        Public Sub New(ByRef allCSVFeatures As ClsCSVFeatures, ByRef _VM_CSVFeatures As ViewModel_CSVFeatures)
            Try
                _CSVFeatures = allCSVFeatures
                ' The parameter has the same name as the field and hides it inside this method, so
                ' the assignment must go through the property. Writing to _VM_CSVFeatures here
                ' would only reassign the parameter.
                VM_CSVFeatures = _VM_CSVFeatures
                ' The lists are assigned through their fields, so the setters' index logic and
                ' notifications do not run here. SeletedIndex keeps its default of 0. All three
                ' lists must exist before Count or any list setter reads them.
                _Errors = New ViewModel_ErrorWarningMessageList(VM_CSVFeatures)
                _Warnings = New ViewModel_ErrorWarningMessageList(VM_CSVFeatures)
                _Messages = New ViewModel_ErrorWarningMessageList(VM_CSVFeatures)
                ' This is Nothing when the resource is missing or is not a LocalizeCSV. In that
                ' case the status description is used as the message text.
                Dim app As LocalizeCSV = TryCast(Windows.Application.Current.TryFindResource("AppLocalize"), LocalizeCSV)
                ' This reads VM_CSVFeatures.Localize, so a null view model throws at this point.
                ' The Catch below then reports it before any status is processed.
                _Title = VM_CSVFeatures.Localize.Title.ErrorAndWarnings

                For Each statusCSVIMP In allCSVFeatures.StatusCSVImport
                    Dim csvFeatureW As ClsCSVFeature = statusCSVIMP.CSVFeature
                    Dim statusW As ENUM_STATUS = statusCSVIMP.Status
                    Dim statusTypeW As ENUM_STATUS_TYPE = statusCSVIMP.Type

                    ' Every status other than ERROR, and every ERROR type other than the one
                    ' matched below, is skipped without producing an entry.
                    Select Case statusW
                        Case ENUM_STATUS.ERROR
                            Select Case statusTypeW
                                Case ENUM_STATUS_TYPE.SelectedFileDoesNotMatchGenericSpecifications
                                    ' The status description is the fallback text. The localized
                                    ' message replaces it when the localization resource was
                                    ' found.
                                    Dim csvFetureErrorMessage As String = statusCSVIMP.Description

                                    If Not app Is Nothing Then
                                        csvFetureErrorMessage = app.MessageBoxLocalize.SelectedFileDoesNotMatchGenericSpecifications.Message
                                    End If

                                    ' The entry keeps the feature name, line number, file name and
                                    ' raw input line, so the message can point back to its source
                                    ' row in the CSV file.
                                    Dim _WarningMessage As New clsErrorWarningMessage(csvFeatureW.CSVFeatureName, csvFeatureW.LineNumberInCSVFile, csvFetureErrorMessage, statusCSVIMP.Type, csvFeatureW.CSVFileName, csvFeatureW.CSVInputLine)
                                    Dim _VM_ErrorWarningMessage As New ViewModel_ErrorWarningMessage(_WarningMessage, csvFeatureW, VM_CSVFeatures)
                                    Errors.Add(_VM_ErrorWarningMessage)
                            End Select
                    End Select
                Next

            Catch ex As Exception
                ' On any exception the message is shown and construction still finishes, possibly
                ' with only some errors added.
                CustomMessageBox.Show(ex.Message, "ViewModel_ErrorsWarningsMessages - Sub New()", MessageBoxButton.OK, MessageBoxImage.Warning)
            End Try
        End Sub

        ' #### the Type:
        ' SelectedFileDoesNotMatchGenericSpecifications 13
        ' CSVFileDoesNotContainMeasuredFeatureOrDimension 14
        ' InvalidBonus 15
        ' InvalidRefSys 16

        Public ReadOnly Property Count() As Integer
            Get
                ' For example, 2 errors, 0 warnings and 1 message give 3.
                Return Errors.Count + Messages.Count + Warnings.Count
            End Get
        End Property

        ''' <summary>
        ''' 0 selects Errors, 1 selects Warnings and 2 selects Messages, following the list setters
        ''' below.
        ''' </summary>
        Protected _SeletedIndex As Integer = 0
        Public Property SeletedIndex() As Integer
            Get
                Return _SeletedIndex
            End Get
            Set(ByVal value As Integer)
                _SeletedIndex = value
                OnPropertyChanged("SeletedIndex")
            End Set
        End Property


        Private _Errors As ViewModel_ErrorWarningMessageList
        Public Property Errors() As ViewModel_ErrorWarningMessageList
            Get
                Return _Errors
            End Get
            Set(ByVal value As ViewModel_ErrorWarningMessageList)
                _Errors = value

                ' Errors take priority, then Warnings, then Messages. For example, 0 errors and 3
                ' warnings give 1. When all three lists are empty the index is left unchanged.
                If Errors.Count > 0 Then
                    SeletedIndex = 0
                ElseIf Warnings.Count > 0 Then
                    SeletedIndex = 1
                ElseIf Messages.Count > 0 Then
                    SeletedIndex = 2
                End If

                OnPropertyChanged("Errors")
            End Set
        End Property

        Private _Warnings As ViewModel_ErrorWarningMessageList
        Public Property Warnings() As ViewModel_ErrorWarningMessageList
            Get
                Return _Warnings
            End Get
            Set(ByVal value As ViewModel_ErrorWarningMessageList)
                _Warnings = value

                ' This is the same priority rule as in the Errors setter, and the three copies
                ' must be kept in agreement. It reads Errors, so _Errors must already be set.
                If Errors.Count > 0 Then
                    SeletedIndex = 0
                ElseIf Warnings.Count > 0 Then
                    SeletedIndex = 1
                ElseIf Messages.Count > 0 Then
                    SeletedIndex = 2
                End If

                OnPropertyChanged("Warnings")
            End Set
        End Property

        Private _Messages As ViewModel_ErrorWarningMessageList
        Public Property Messages() As ViewModel_ErrorWarningMessageList
            Get
                Return _Messages
            End Get
            Set(ByVal value As ViewModel_ErrorWarningMessageList)
                _Messages = value

                ' This is the same priority rule again. Assigning an empty Messages list while the
                ' others are also empty leaves SeletedIndex as it was.
                If Errors.Count > 0 Then
                    SeletedIndex = 0
                ElseIf Warnings.Count > 0 Then
                    SeletedIndex = 1
                ElseIf Messages.Count > 0 Then
                    SeletedIndex = 2
                End If

                OnPropertyChanged("Messages")
            End Set
        End Property

        Public Event PropertyChanged(ByVal sender As Object, ByVal e As System.ComponentModel.PropertyChangedEventArgs) Implements System.ComponentModel.INotifyPropertyChanged.PropertyChanged
        ''' <summary>
        ''' Each notifying setter passes its own property name as a string. The name must match the
        ''' property exactly, or bindings will not refresh.
        ''' </summary>
        Protected Overridable Sub OnPropertyChanged(ByVal propertyName As String)
            RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(propertyName))
        End Sub

#Region "IAvalonDockPane"
        ''' <summary>
        ''' ID which is connected with the window layout to find the right window
        ''' </summary>
        Public Property ContentId As String Implements IAvalonPane.ContentId

        Public Property IconSource As System.Windows.Media.ImageSource Implements IAvalonPane.IconSource

        Private _IsSelected As Boolean
        Public Property IsSelected As Boolean Implements IAvalonPane.IsSelected
            Get
                Return _IsSelected
            End Get
            Set
                _IsSelected = Value
                OnPropertyChanged("IsSelected")
            End Set
        End Property

        Private _IsActive As Boolean
        Public Property IsActive As Boolean Implements IAvalonPane.IsActive
            Get
                Return _IsActive
            End Get
            Set
                _IsActive = Value
                OnPropertyChanged("IsActive")
            End Set
        End Property

        Private _Title As String
        Public Property Title As String Implements IAvalonPane.Title
            Get
                Return _Title
            End Get
            Set
                _Title = Value
                OnPropertyChanged("Title")
            End Set
        End Property

        ''' <summary>
        ''' It defaults to False, so the pane cannot be closed unless this is set.
        ''' </summary>
        Protected _CanClose As Boolean = False
        Public Property CanClose As Boolean Implements IAvalonPane.CanClose
            Get
                Return _CanClose
            End Get
            Set
                _CanClose = Value
                OnPropertyChanged("CanClose")
            End Set
        End Property

        ''' <summary>
        ''' It defaults to False, so the pane starts hidden until a caller sets it to True.
        ''' </summary>
        Protected _IsVisible As Boolean = False
        Public Property IsVisible As Boolean Implements IAvalonPane.IsVisible
            Get
                Return _IsVisible
            End Get
            Set
                _IsVisible = Value
                OnPropertyChanged("IsVisible")
            End Set
        End Property
#End Region

    End Class

End Namespace
