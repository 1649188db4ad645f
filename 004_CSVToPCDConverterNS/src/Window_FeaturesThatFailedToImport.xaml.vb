Imports System.Windows
Imports CSVToPCDConverter_NS.ViewModel

''' <summary>
''' Lists the CSV features a file operation could not handle. The caller sets the list as
''' DataContext and shows the window modally.
''' </summary>
Public Class Window_FeaturesThatFailedToImport

    ''' <summary>The file operation whose failed features are listed; it decides the header.</summary>
    Public Enum ENUM_FILEOPERATION
        IPEXPORT
    End Enum

    ''' <summary>The hub of the program; kept for the window's bindings.</summary>
    Private ReadOnly CSVFeaturesPresenter As ViewModel_CSVFeatures

    Public Sub New(_CSVFeaturesPresenter As ViewModel_CSVFeatures, _FileOperation As ENUM_FILEOPERATION)
        InitializeComponent()
        CSVFeaturesPresenter = _CSVFeaturesPresenter
        Select Case _FileOperation
            Case ENUM_FILEOPERATION.IPEXPORT
                Title = "Features that could not be exported"
                TextBlock_Header.Text = "The following features could not be exported and are missing in the exported file:"
        End Select
    End Sub

    Private Sub Btn_OK_Click(sender As Object, e As RoutedEventArgs) Handles Btn_OK.Click
        Me.Close()
    End Sub

End Class
