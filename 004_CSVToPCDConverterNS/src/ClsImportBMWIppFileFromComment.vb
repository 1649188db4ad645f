Imports System.Windows
Imports Common.BMWExportIpp

''' <summary>
''' Reads the BMW IPP CSV file that is kept in a comment of the active part program (behind the
''' label BMWIppExport.BMWImbeddedIppCSVFileLabel) into ViewModel_Workspace.BMWImportCVSFileFromComment.
''' ClsImportCSV then takes the file name and the lines from there.
''' </summary>
Public Class ClsImportBMWIppFileFromComment

    Private i_VM_Workspace As ViewModel.ViewModel_Workspace

    Public Sub New(ByVal _workSpacePresenter As ViewModel.ViewModel_Workspace)
        i_VM_Workspace = _workSpacePresenter
    End Sub

    ''' <summary>
    ''' Without a running measuring software, an active part program, the label or the comment,
    ''' the workspace gets an empty result (FullFileName Nothing), so no file of an earlier
    ''' program is imported again.
    ''' </summary>
    Public Sub Sub_ImportBMWIppFileFromComment(ByRef _ViewModel_AvalonWorkspace As ViewModel.ViewModel_Workspace)
        Dim mainWindow As ViewModel.ViewModel_MainWindow = Nothing
        Try
            i_VM_Workspace = _ViewModel_AvalonWorkspace
            mainWindow = i_VM_Workspace.VM_CSVFeatures?.VM_MainWindow
            ViewModel.Services.PresenterServices.SetCursorBusy(mainWindow)

            Dim pcd As PCDLRN.Application = i_VM_Workspace.VM_PCD?.PCD
            Dim activePartProgram As PCDLRN.PartProgram = If(pcd Is Nothing, Nothing, pcd.ActivePartProgram)
            i_VM_Workspace.BMWImportCVSFileFromComment = New ClsImportBMWIppCSVFileFromComment(activePartProgram)

        Catch ex As Exception
            Common.WpfCustomControlLib.CustomMessageBox.Show(ex.Message, "Sub_ImportBMWIppFileFromComment()", MessageBoxButton.OK, MessageBoxImage.Warning)
        Finally
            ViewModel.Services.PresenterServices.SetCursorDefault(mainWindow)
        End Try
    End Sub

End Class
