' Holds one shared constant, a string length of 15.
Imports System.Reflection

Module Module_Globals

#Region "Öffentliche Konstanten"

  Public Const STRING_LENGTH As Integer = 15

#End Region ' Öffentliche Konstanten

End Module
