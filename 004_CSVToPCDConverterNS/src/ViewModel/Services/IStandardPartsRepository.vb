' Declares a load and save pair for a Normteile collection tied to a FileInfo, so callers name
' only the file.
Option Strict On
Option Explicit On
Option Infer Off

Imports System.IO
Imports Common.ProcessINSFile.ProcessINSFile

Namespace ViewModel.Services

    ''' <summary>
    ''' Normteile persistieren und laden. 
    ''' </summary>
    Public Interface IStandardPartsRepository

        Function Load(ByVal file As FileInfo) As Normteile

        Sub Save(ByVal file As FileInfo, ByVal parts As Normteile)

    End Interface

End Namespace
