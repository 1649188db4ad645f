' Shows a dialog for features that failed during a CSV import or an IP export, with wording chosen
' by the operation passed to the constructor. The constructor only stores that operation. The
' Loaded handler then sets the title, the description text and both button captions from the
' Localized_ properties and records a tag in i_sFeaturesThatFailed. INotifyPropertyChanged is
' implemented through LocPropertyChanged.
Imports System.Windows

Public Class Window_FeaturesThatFailedToImport
    Inherits Window
    Implements System.ComponentModel.INotifyPropertyChanged

    Public Enum ENUM_FILEOPERATION
        IPEXPORT
        CSVIMPORT
    End Enum
    ''' <summary>
    ''' Defaults to CSVIMPORT, but the only constructor always overwrites it.
    ''' </summary>
    Private _FILEOPERATION As ENUM_FILEOPERATION = ENUM_FILEOPERATION.CSVIMPORT

#Region "Property Changed"
    Public Event PropertyChanged As System.ComponentModel.PropertyChangedEventHandler Implements System.ComponentModel.INotifyPropertyChanged.PropertyChanged
    Protected Overridable Sub LocPropertyChanged(ByVal propertyName As String)
        RaiseEvent PropertyChanged(Me, New System.ComponentModel.PropertyChangedEventArgs(propertyName))
    End Sub

#End Region

    Public Sub New(FILEOPERATION As ENUM_FILEOPERATION)

        ' Dieser Aufruf ist für den Designer erforderlich.
        InitializeComponent()

        ' Fügen Sie Initialisierungen nach dem InitializeComponent()-Aufruf hinzu.
        _FILEOPERATION = FILEOPERATION

    End Sub
    Private Sub Window_FeaturesThatFailedToImport_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded
        Try

            ' There is no Case Else, so a value outside the two members leaves the title and
            ' description unset while the buttons still get their captions.
            Select Case _FILEOPERATION
                Case ENUM_FILEOPERATION.IPEXPORT

                    Title = Localized_Title_FailedToIPExport
                    TextBlock_TheseFeaturesDidnt.Text = Localized_TextBlock_TheseFeaturesDidntExportToIP_Text
                    i_sFeaturesThatFailed = "FailedToIPExport"

                Case ENUM_FILEOPERATION.CSVIMPORT

                    Title = Localized_Title_FailedToImport
                    TextBlock_TheseFeaturesDidnt.Text = Localized_TextBlock_TheseFeaturesDidntImportFromCSV_Text
                    i_sFeaturesThatFailed = "FailedToImport"

            End Select

            Button_PrintList.Content = Localized_Button_PrintList_Content
            Button_Close.Content = Localized_Button_Close_Content

        Catch ex As Exception
            MessageBox.Show(ex.Message, "Window_FeaturesThatFailedToImport - Loaded()", MessageBoxButton.OK, MessageBoxImage.Exclamation)
        End Try
    End Sub
    ''' <summary>
    ''' Holds "FailedToIPExport" or "FailedToImport" once Loaded has run, and Nothing before then.
    ''' </summary>
    Private i_sFeaturesThatFailed As String

    ''' <summary>
    ''' Each Localized_ property returns a fixed English string typed as Object; the import title
    ''' and the import description return the same text.
    ''' </summary>
    Public ReadOnly Property Localized_Title_FailedToImport As Object
        Get
            Return "CSV Features that didn't Import"
        End Get
    End Property
    Public ReadOnly Property Localized_Title_FailedToIPExport As Object
        Get
            Return "CSV Features that didn't Export to DMCV"
        End Get
    End Property
    Public ReadOnly Property Localized_TextBlock_TheseFeaturesDidntImportFromCSV_Text As Object
        Get
            Return "CSV Features that didn't Import"
        End Get
    End Property
    Public ReadOnly Property Localized_TextBlock_TheseFeaturesDidntExportToIP_Text As Object
        Get
            Return "These Features didn't Export to the DMCV File"
        End Get
    End Property
    Public ReadOnly Property Localized_Button_Close_Content As Object
        Get
            Return "Close"
        End Get
    End Property
    Public ReadOnly Property Localized_Button_PrintList_Content As Object
        Get
            Return "Print List"
        End Get
    End Property

    ''' <summary>
    ''' Wired to Button_Close through Handles, whatever the method's name suggests.
    ''' </summary>
    Private Sub Btn_OK_Click(sender As Object, e As RoutedEventArgs) Handles Button_Close.Click
        Try

            Me.Close()

        Catch ex As Exception
            MessageBox.Show(ex.Message, "Btn_OK_Click", MessageBoxButton.OK, MessageBoxImage.Exclamation)
        End Try
    End Sub

End Class
