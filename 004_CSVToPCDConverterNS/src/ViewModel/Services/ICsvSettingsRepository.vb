Option Strict On
Option Explicit On
Option Infer Off

Imports System.IO
Imports Common.ProcessINSFile.ProcessINSFile

Namespace ViewModel.Services

    ''' <summary>
    ''' Einstellung der CSV-Felder in INS-Datei persistent speichern.
    ''' </summary>
    Public Interface ICsvSettingsRepository

        ''' <summary>
        ''' Load and Save take the INS file explicitly, so settings are tied to that file.
        ''' </summary>
        Function Load(ByVal file As FileInfo) As oCSVSettings

        Sub Save(ByVal file As FileInfo, ByVal settings As oCSVSettings)

    End Interface

End Namespace
