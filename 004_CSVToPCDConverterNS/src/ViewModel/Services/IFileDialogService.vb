Option Strict On
Option Explicit On
Option Infer Off

Imports System.IO

Namespace ViewModel.Services

    ''' <summary>
    ''' Dateidialoge vereinheitlichen und Open-File sicher gegen doppelte Aufrufe machen.
    ''' </summary>
    Public Interface IFileDialogService

        ''' <summary>
        ''' Open, multi-open and save share FileDialogOptions; PickOpenFiles returns a read-only
        ''' list.
        ''' </summary>
        Function PickOpenFile(ByVal options As FileDialogOptions) As FileInfo

        Function PickOpenFiles(ByVal options As FileDialogOptions) As IReadOnlyList(Of FileInfo)

        Function PickSaveFile(ByVal options As FileDialogOptions) As FileInfo

    End Interface

End Namespace
