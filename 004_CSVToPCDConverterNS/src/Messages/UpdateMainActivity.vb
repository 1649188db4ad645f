' Plain message objects that carry references between parts of the converter. Each class keeps its
' values in private fields behind read/write properties, and its constructor fills them. None of
' the classes act on the values they hold. Two constructors wrap their assignments in Try blocks
' and report any exception in a warning box instead of letting it propagate.
Imports System.Runtime.CompilerServices
Imports System.Windows
Imports System.Windows.Threading
Imports Common.BasisKlassen
Imports Common.WpfCustomControlLib
Imports CSVToPCDConverter_NS.ViewModel
Imports PCDLRN


Namespace Messages

  Public Class OpenXYZFolderTaskDialog

    Private _ExportToXYZFiles As ClsExportToXYZFiles
    Private _CSVFeaturesPresenter As ViewModel.ViewModel_CSVFeatures


    ''' <summary>
    ''' Each parameter has the same name as a field, so inside this constructor the bare name means
    ''' the parameter. Assigning through Me and the property is what stores the value in the field.
    ''' </summary>
    Public Sub New(_ExportToXYZFiles As ClsExportToXYZFiles, _CSVFeaturesPresenter As ViewModel.ViewModel_CSVFeatures)
      Dim _MethodBase As String = $"{NameOf(OpenBMWIppFileOrFolderTaskDialog)}" & " - Sub New()"
      Try
        Me.ExportToXYZFiles = _ExportToXYZFiles
        Me.CSVFeaturesPresenter = _CSVFeaturesPresenter
      Catch ex As Exception
        CustomMessageBox.Show(ex.Message, _MethodBase, MessageBoxButton.OK, MessageBoxImage.Warning)
      End Try
    End Sub

    Property ExportToXYZFiles As ClsExportToXYZFiles
      Get
        Return _ExportToXYZFiles
      End Get
      Set(value As ClsExportToXYZFiles)
        _ExportToXYZFiles = value
      End Set
    End Property
    Property CSVFeaturesPresenter As ViewModel.ViewModel_CSVFeatures
      Get
        Return _CSVFeaturesPresenter
      End Get
      Set(value As ViewModel.ViewModel_CSVFeatures)
        _CSVFeaturesPresenter = value
      End Set
    End Property

  End Class

  Public Class UpdateCollectionViewMessage

    Private _FeaturesAndOperationsView As ViewModel_FeaturesAndOperationsInExecutionOrder

    ''' <summary>
    ''' There is no validation, so Nothing is accepted and stored as is.
    ''' </summary>
    Public Sub New(_FeaturesAndOperationsView As ViewModel_FeaturesAndOperationsInExecutionOrder)
      Me.FeaturesAndOperationsView = _FeaturesAndOperationsView
    End Sub

    Property FeaturesAndOperationsView As ViewModel_FeaturesAndOperationsInExecutionOrder
      Get
        Return _FeaturesAndOperationsView
      End Get
      Set(value As ViewModel_FeaturesAndOperationsInExecutionOrder)
        _FeaturesAndOperationsView = value
      End Set
    End Property

  End Class

  Public Class UpdateMainActivity

    Private _Activity As String
    Private _PCDApp As PCDLRN.Application
    Private _TextProperty As String

    ''' <summary>
    ''' Any argument may be Nothing. The three values are stored independently through the
    ''' properties, in the order listed.
    ''' </summary>
    Public Sub New(_Activity As String, [_PCDApp] As PCDLRN.Application, _TextProperty As String)
      Try
        Me.Activity = _Activity
        Me.PCDApp = _PCDApp
        Me.TextProperty = _TextProperty
      Catch ex As Exception
        CustomMessageBox.Show(ex.Message, NameOf(UpdateMainActivity) & " - Sub New()",
                              MessageBoxButton.OK, MessageBoxImage.Warning)
      End Try
    End Sub

    Property [Activity] As String
      Get
        Return [_Activity]
      End Get
      Set(value As String)
        [_Activity] = value
      End Set
    End Property
    Property [PCDApp] As PCDLRN.Application
      Get
        Return [_PCDApp]
      End Get
      Set(value As PCDLRN.Application)
        [_PCDApp] = value
      End Set
    End Property
    Property [TextProperty] As String
      Get
        Return [_TextProperty]
      End Get
      Set(value As String)
        [_TextProperty] = value
      End Set
    End Property

  End Class

  Public Class UpdateStatusBarMessage
    Private _StatusBarInfo As ClsStatusBarInfo


    ''' <summary>
    ''' The parameter shadows the field of the same name, which is why the value goes through
    ''' Me.StatusBarInfo rather than being assigned directly.
    ''' </summary>
    Public Sub New([_StatusBarInfo] As ClsStatusBarInfo)
      Me.StatusBarInfo = [_StatusBarInfo]
    End Sub
    Property StatusBarInfo As ClsStatusBarInfo
      Get
        ' Outside the constructor, the bracketed name refers to the field again.
        Return [_StatusBarInfo]
      End Get
      Set(value As ClsStatusBarInfo)
        [_StatusBarInfo] = value
      End Set
    End Property

  End Class

  Public Class OpenWindowCSVFileHeader

    Private _CSVFeaturesPresenter As ViewModel_CSVFeatures
    ''' <summary>
    ''' Nullable, so Nothing can stand for no result yet.
    ''' </summary>
    Private _DialogResult As Boolean?
    Private _Window As Windows.Window


    ''' <summary>
    ''' Only the presenter is supplied here. DialogResult and Window stay Nothing until whoever
    ''' holds the message assigns them.
    ''' </summary>
    Public Sub New(_CSVFeaturesPresenter As ViewModel_CSVFeatures)
      Me.CSVFeaturesPresenter = _CSVFeaturesPresenter
    End Sub

    Property CSVFeaturesPresenter As ViewModel_CSVFeatures
      Get
        Return _CSVFeaturesPresenter
      End Get
      Set(value As ViewModel_CSVFeatures)
        _CSVFeaturesPresenter = value
      End Set
    End Property
    Property DialogResult As Boolean?
      Get
        Return _DialogResult
      End Get
      Set(value As Boolean?)
        _DialogResult = value
      End Set
    End Property
    Property Window As Windows.Window
      Get
        Return _Window
      End Get
      Set(value As Windows.Window)
        _Window = value
      End Set
    End Property

  End Class

End Namespace

''' <summary>
''' Has no fields and an empty constructor, so creating an instance has no effect beyond allocation.
''' </summary>
Public Class ClsImportPPT


  Public Sub New()

  End Sub
End Class
