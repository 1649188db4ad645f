Namespace ViewModel

    Partial Public Class ViewModel_Workspace

        ''' <summary>
        ''' The last import of the IXVIVAN inspection-plan files from the comments of the active
        ''' part program (set by ClsImportIXVIVANIppFileFromComment).
        ''' </summary>
        Public Property IXVIVANImportCVSFileFromComment As Global.Common.IXVIVANExportIpp.ClsImportIXVIVANIppCSVFileFromComment

    End Class

End Namespace
