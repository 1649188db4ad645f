' Gives services one shared place for the application directory, which is read-only, and the
' workspace view model, which callers may replace.
Option Strict On
Option Explicit On
Option Infer Off

Imports System.IO

Namespace ViewModel.Services

    Public Interface IApplicationContext

        ' -------------------- Shared App Data -------------------- 
        ReadOnly Property ApplicationDirectory As DirectoryInfo

        ''' <summary>
        ''' Kernstück -> MVVM-Wurzel
        ''' </summary>
        ''' <returns></returns>
        Property WorkspaceView As ViewModel_Workspace

    End Interface

End Namespace
