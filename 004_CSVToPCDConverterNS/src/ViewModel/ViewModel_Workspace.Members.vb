Namespace ViewModel

    Partial Public Class ViewModel_Workspace

        ''' <summary>The folder of the ESF files and of the general analysis program they go with (ClsPPExchange.Cgeneral_LRN_Datei).</summary>
        Friend _ESFFilesFolder As String = String.Empty

    End Class

End Namespace
