' Declares two program-wide shared values: a Boolean flag and a ClsCSVFeatures instance.
Imports Common.ProcessINSFile.ProcessINSFile

Module Module_GlobalDeclarations

    Public IsPPTLoaded As Boolean

    Public m_AllCSVFeatures As New ClsCSVFeatures

End Module
