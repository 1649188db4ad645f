' View models for a CSV-to-PCD converter UI. One builds a tree node that collects each distinct
' CSV feature from a mixed list of features and operations. One wraps a file and links it to the
' feature view models. One loads or creates an XML defaults file for flat-image export and writes
' it back when changed. One is a collection that keeps its owner's marked-items flag in step with
' its count. Option Compare Text makes the string Select Case tests on type names and extensions
' case-insensitive.
Option Compare Text

Imports System.ComponentModel
Imports System.IO
Imports System.Windows
Imports Common.MTObservableCollection
Imports Common.ProcessINSFile.ProcessINSFile
Imports Common.WpfCustomControlLib
Imports Common.Localization.CSVConverterView.ViewModel
Imports CSVConverter.Viewmodel.Base


Namespace ViewModel
''' <summary>
''' Entaltet ienen Eintrag in einer TreeView
''' </summary>
''' <remarks></remarks>
Public Class ViewModel_FeaturesInList
    Inherits ViewModelBase_TreeView
    ''' <summary>
    ''' Walks the list once: a plain feature is taken as it is, and an operation contributes its
    ''' features in execution order. Features already recorded in Test (List.IndexOf equality) are
    ''' skipped, so a feature listed directly and again inside an operation appears once. For
    ''' example, A, then an operation with A and B, yields A and B. Each kept feature gets one new
    ''' view model in CSVFeatures and a separate new one in _children.
    ''' </summary>
    Sub New(ByRef FeaturesAndOperations As ICSVFeatures)
        MyBase.New(Nothing, False)
        Test = New List(Of ICSVFeature)
        Try
            For Each item In FeaturesAndOperations
                Dim index As Integer = FeaturesAndOperations.IndexOf(item)
                Dim it As String = item.GetType.FullName
                ' Dispatch is by the runtime type's full name, so only these two exact types are
                ' handled and every other item is ignored.
                Select Case it
                    Case "Common.ProcessINSFile.ProcessINSFile.ClsCSVFeature"
                        Dim Feature As ClsCSVFeature = CType(item, ClsCSVFeature)
                        If Test.IndexOf(Feature) = -1 Then
                            Test.Add(Feature)
                            Me.CSVFeatures.Add(New ViewModel_CSVFeature(Feature))
                            Me._children.Add(New ViewModel_CSVFeature(Feature))
                        End If
                    Case "Common.ProcessINSFile.ProcessINSFile.CSV_OPR"
                        Dim Operation As CSV_OPR = CType(item, CSV_OPR)
                        For Each Feature As ClsCSVFeature In Operation.FeatureInExecutionOrder
                            If Test.IndexOf(Feature) = -1 Then
                                Test.Add(Feature)
                                Me.CSVFeatures.Add(New ViewModel_CSVFeature(Feature))
                                Me._children.Add(New ViewModel_CSVFeature(Feature))
                            End If
                        Next
                End Select
            Next

        Catch ex As Exception
            ' An exception ends the loop, but features gathered before it stay in both
            ' collections.
            CustomMessageBox.Show(ex.Message, "ViewModel_FeaturesInList - Sub New()", MessageBoxButton.OK, MessageBoxImage.Warning)
        End Try
    End Sub
    ''' <summary>
    ''' Holds the features already added, for the duplicate check in the constructor.
    ''' </summary>
    Dim Test As List(Of ICSVFeature)
    Private _CSVFeatures As New MTObservableCollection(Of ViewModel_CSVFeature)
    Public Property CSVFeatures As MTObservableCollection(Of ViewModel_CSVFeature)
        Get
            Return _CSVFeatures
        End Get
        Set(ByVal value As MTObservableCollection(Of ViewModel_CSVFeature))
            _CSVFeatures = value
            OnPropertyChanged(NameOf(CSVFeatures))
        End Set
    End Property
End Class

Public Class ViewModel_FileInfo
    Implements INotifyPropertyChanged

    Private Const ConstClassName As String = NameOf(ViewModel_FileInfo)
    Sub New()

    End Sub
    ''' <summary>
    ''' The presenter field is set before Localize is read through the CSVFeaturesPresenter
    ''' property. If the presenter is Nothing, the resulting exception is shown in a message box and
    ''' FI stays set.
    ''' </summary>
    Sub New(ByVal _FileName As String, ByVal _CSVFeaturesPresenter As ViewModel_CSVFeatures)
        Dim ConstMethodName As String = String.Format("{0} - {1}", ConstClassName, "Sub New(1)")
        Try
            FI = New FileInfo(_FileName)
            Me._CSVFeaturesPresenter = _CSVFeaturesPresenter
            Localize = CSVFeaturesPresenter.Localize
        Catch ex As Exception
            CustomMessageBox.Show(ex.Message, ConstMethodName, MessageBoxButton.OK, MessageBoxImage.Warning)
        End Try
    End Sub

    ''' <summary>
    ''' Files ending in .bfc or .prg are marked binary through the backing field, so no
    ''' PropertyChanged is raised. The optional program view may remain Nothing.
    ''' </summary>
    Sub New(ByVal _FileInfo As FileInfo, ByVal _ViewModel_FeaturesAndOperationsInExecutionOrder As ViewModel_FeaturesAndOperationsInExecutionOrder, Optional MessprogrammView As Common.PCDConnect.ViewModel.ClsMessprogrammView = Nothing)
        Dim ConstMethodName As String = String.Format("{0} - {1}", ConstClassName, "Sub New(2)")
        Try
            FI = _FileInfo
            Localize = _ViewModel_FeaturesAndOperationsInExecutionOrder.Localize
            _VM_FeaturesAndOperationsInExecutionOrder = _ViewModel_FeaturesAndOperationsInExecutionOrder
            PCDConnectMessprogrammView = MessprogrammView
            Localize = _ViewModel_FeaturesAndOperationsInExecutionOrder.Localize
            Select Case _FileInfo.Extension.ToLower
                Case ".bfc", ".prg"
                    _IsFileBinary = True
            End Select
        Catch ex As Exception
            CustomMessageBox.Show(ex.Message, ConstMethodName, MessageBoxButton.OK, MessageBoxImage.Warning)
        End Try
    End Sub
    ''' <summary>
    ''' Assigning to the property name inside Get sets its return value. When the execution-order
    ''' view model exists but has no feature view model, the default Nothing is returned, and the
    ''' presenter is never consulted.
    ''' </summary>
    Public ReadOnly Property CSVFeaturesView As ViewModel_CSVFeatures
        Get
            If VM_FeaturesAndOperationsInExecutionOrder IsNot Nothing Then
                If VM_FeaturesAndOperationsInExecutionOrder.VM_CSVFeatures IsNot Nothing Then
                    CSVFeaturesView = VM_FeaturesAndOperationsInExecutionOrder.VM_CSVFeatures
                End If
            Else
                CSVFeaturesView = Nothing
            End If
        End Get

    End Property
    Public ReadOnly Property CSVFeaturesPresenter As ViewModel_CSVFeatures
        Get
            Return _CSVFeaturesPresenter
        End Get
    End Property
    Dim _CSVFeaturesPresenter As ViewModel_CSVFeatures
    Dim _Localize As LocalizeCSV
    Public Property Localize As LocalizeCSV
        Get
            Return _Localize
        End Get
        Set(ByVal value As LocalizeCSV)
            _Localize = value
        End Set
    End Property

    Dim _PCDConnectMessprogrammView As Common.PCDConnect.ViewModel.ClsMessprogrammView
    Property PCDConnectMessprogrammView As Common.PCDConnect.ViewModel.ClsMessprogrammView
        Get
            Return _PCDConnectMessprogrammView
        End Get
        Set(value As Common.PCDConnect.ViewModel.ClsMessprogrammView)
            _PCDConnectMessprogrammView = value
        End Set
    End Property
    Public Property FI As IO.FileInfo

    Public ReadOnly Property FileName As String
        Get
            Return FI.Name
        End Get
    End Property
    Public ReadOnly Property FullName As String
        Get
            Return FI.FullName
        End Get
    End Property
    Public ReadOnly Property NameWithoutExtension As String
        Get
            ' Removes every occurrence of the extension text, not only the trailing one;
            ' "part.prg" gives "part". String.Replace is case-sensitive regardless of Option
            ' Compare.
            Return FI.Name.Replace(_FI.Extension, "")
        End Get
    End Property

    Protected _IsFileBinary As Boolean = False
    Property IsFileBinary As Boolean
        Get
            Return _IsFileBinary
        End Get
        Set(value As Boolean)
            _IsFileBinary = value
            OnPropertyChanged(NameOf(IsFileBinary))
        End Set
    End Property

    Protected _VM_FeaturesAndOperationsInExecutionOrder As ViewModel_FeaturesAndOperationsInExecutionOrder
    Property VM_FeaturesAndOperationsInExecutionOrder As ViewModel_FeaturesAndOperationsInExecutionOrder
        Get
            Return _VM_FeaturesAndOperationsInExecutionOrder
        End Get
        Set(value As ViewModel_FeaturesAndOperationsInExecutionOrder)
            _VM_FeaturesAndOperationsInExecutionOrder = value
            OnPropertyChanged(NameOf(VM_FeaturesAndOperationsInExecutionOrder))
        End Set
    End Property
    ''' <summary>
    ''' Resolution order: the execution-order view model's feature view model if that owner is set,
    ''' otherwise the presenter, otherwise Nothing. A set owner with no feature view model gives
    ''' Nothing without falling back to the presenter.
    ''' </summary>
    Public ReadOnly Property VM_CSVFeatures As ViewModel_CSVFeatures
        Get
            If VM_FeaturesAndOperationsInExecutionOrder IsNot Nothing Then
                VM_CSVFeatures = VM_FeaturesAndOperationsInExecutionOrder.VM_CSVFeatures
            Else
                If CSVFeaturesPresenter IsNot Nothing Then
                    VM_CSVFeatures = CSVFeaturesPresenter
                Else
                    VM_CSVFeatures = Nothing
                End If
            End If


        End Get

    End Property

    Protected Overridable Sub OnPropertyChanged(ByVal propertyName As String)
        RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(propertyName))
    End Sub

    Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged
End Class

''' <summary>
''' Enthält Eigenschaften die den Export in ein Flachbild beeinflussen. Zur Zeit sind die Eigenschaften LOC und LOCATION rechts relevant.
''' Für den Datenexport nach PCDLRN wird der Wert in Info[x] gespeichert.
''' </summary>
''' <remarks></remarks>
<Common.Localization.CSVConverterView.Localize.LocDisplayname("Displayname_IPExport_Defaults")>
Public Class ViewModel_IPExport_Defaults
    Implements INotifyPropertyChanged
    ''' <summary>
    ''' Per-user folder under ApplicationData named by the WinForms company and product names.
    ''' Nothing here creates it.
    ''' </summary>
    Dim DI As IO.DirectoryInfo = New IO.DirectoryInfo(Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData) & "\" & System.Windows.Forms.Application.CompanyName & "\" & System.Windows.Forms.Application.ProductName)
    ''' <summary>
    ''' A missing settings file is created with LocationDimensionID "LOC". A file that deserializes
    ''' to Nothing is deleted and recreated the same way. If an exception occurs before _Settings is
    ''' assigned, it stays Nothing and LocationDimensionID will throw on access.
    ''' </summary>
    Sub New(ByRef parent As ViewModel_CSVFeatures)
        Try
            _VM_CSVFeatures = parent

            FISettings = New FileInfo(DI.FullName & "\DefaultIPExportSettings.xml")
            If Not FISettings.Exists Then
                _Settings = New Common.ProcessINSFile.Class_IPExport_Defaults
                _Settings.LocationDimensionID = "LOC"
                _Settings.XMLSerialize(FISettings.FullName)
            Else
                _Settings = Common.ProcessINSFile.Class_IPExport_Defaults.XmlDeserialize(FISettings.FullName)
                If _Settings Is Nothing Then
                    FISettings.Delete()
                    _Settings = New Common.ProcessINSFile.Class_IPExport_Defaults
                    _Settings.LocationDimensionID = "LOC"
                    _Settings.XMLSerialize(FISettings.FullName)
                End If
            End If
        Catch ex As Exception
            CustomMessageBox.Show(ex.Message, "ViewModel_IPExport_Defaults - New()", MessageBoxButton.OK, MessageBoxImage.Warning)
        End Try
    End Sub

    Dim _Settings As Common.ProcessINSFile.Class_IPExport_Defaults
    Public Property Settings As Common.ProcessINSFile.Class_IPExport_Defaults
        Get
            Return _Settings
        End Get
        Set(value As Common.ProcessINSFile.Class_IPExport_Defaults)
            ' Replacing the settings object neither saves it nor raises a change for
            ' LocationDimensionID.
            _Settings = value
            OnPropertyChanged("Settings")
        End Set
    End Property
    Dim _VM_CSVFeatures As ViewModel_CSVFeatures

    Private FISettings As FileInfo
    Public Property LocationDimensionID As String
        Get
            Return _Settings.LocationDimensionID
        End Get
        Set(value As String)
            ' The value is kept in memory first. It is written to disk only when the settings file
            ' exists, and write errors are swallowed, so the change notification is raised even if
            ' saving failed.
            _Settings.LocationDimensionID = value
            Try
                If FISettings.Exists Then
                    _Settings.XMLSerialize(FISettings.FullName)
                End If
            Catch ex As Exception

            End Try
            OnPropertyChanged("LocationDimensionID")
        End Set
    End Property

    Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged
    Protected Overridable Sub OnPropertyChanged(ByVal propertyName As String)
        RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(propertyName))
    End Sub
End Class


''' <summary>
''' Collection of marked feature/operation view models. Every insert or removal updates
''' HasMarkedItems on the owning execution-order view model.
''' </summary>
<System.ComponentModel.BrowsableAttribute(True)>
<System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Always)>
<System.ComponentModel.BindableAttribute(True)>
Public Class ViewModel_MarkedItems
    Inherits MTObservableCollection(Of ViewModel_FeatureAndOperation)

    ''' <summary>
    ''' The execution-order view model is read once here. If the owner later gets a different one,
    ''' this collection keeps updating the old instance. If the owner is Nothing, the exception is
    ''' shown and both fields stay Nothing.
    ''' </summary>
    Sub New(ByRef VM_CSVFeatures As ViewModel_CSVFeatures)
        Try
            i_VM_CSVFeatures = VM_CSVFeatures
            i_VM_FeaturesAndOperations = VM_CSVFeatures.VM_FeaturesAndOperationsInExecutionOrder

        Catch ex As Exception
            CustomMessageBox.Show(ex.Message, "ViewModel_MarkedItems - New()", MessageBoxButton.OK, MessageBoxImage.Warning)
        End Try
    End Sub
    Protected i_VM_CSVFeatures As ViewModel_CSVFeatures
    Protected i_VM_FeaturesAndOperations As ViewModel_FeaturesAndOperationsInExecutionOrder

    Private Const ConstClassName As String = NameOf(ViewModel_MarkedItems)

    Protected Overrides Sub InsertItem(index As Integer, item As ViewModel_FeatureAndOperation)
        Try
            MyBase.InsertItem(index, item)
            ' The base insert has already run, so Count is at least one here and the flag is set
            ' to True. If the execution-order view model is Nothing, the item is still inserted
            ' and only the flag update fails.
            If Me.Count > 0 Then
                i_VM_FeaturesAndOperations.HasMarkedItems = True
            Else
                i_VM_FeaturesAndOperations.HasMarkedItems = False
            End If
        Catch ex As Exception
            Dim ConstMethodName As String = String.Format("{0} - {1}", ConstClassName, NameOf(InsertItem))
            CustomMessageBox.Show(ex.Message, ConstMethodName, MessageBoxButton.OK, MessageBoxImage.Warning)
        End Try
    End Sub

    Protected Overrides Sub RemoveItem(index As Integer)
        Try
            MyBase.RemoveItem(index)
            ' Evaluated after the base removal, so removing the last item, with Count going from 1
            ' to 0, clears the flag.
            If Me.Count > 0 Then
                i_VM_FeaturesAndOperations.HasMarkedItems = True
            Else
                i_VM_FeaturesAndOperations.HasMarkedItems = False
            End If
        Catch ex As Exception
            Dim ConstMethodName As String = String.Format("{0} - {1}", ConstClassName, NameOf(RemoveItem))
            CustomMessageBox.Show(ex.Message, ConstMethodName, MessageBoxButton.OK, MessageBoxImage.Warning)
        End Try
    End Sub
End Class
End Namespace
