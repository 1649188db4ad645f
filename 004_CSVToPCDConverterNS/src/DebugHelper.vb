Imports System.Windows

''' <summary>
''' Steuert globale Debugging- und Diagnose-Funktionen
''' </summary>
Public NotInheritable Class DebugHelper

    ''' <summary>
    ''' Konstruktor ist privat (verhindert Instanziierung)
    ''' </summary>
    Private Sub New()
    End Sub

#Region "💡 Altes Feature nur noch Reserve"

    ''' <summary>
    ''' Diagnose-Overlay anzeigen?
    ''' </summary>
    Public Shared ReadOnly Property DebugVisibility As Visibility
        Get
            ' Always Collapsed, so anything bound to this visibility stays hidden and takes no
            ' layout space.
            Return Visibility.Collapsed    ' Für Release
        End Get
    End Property

#End Region


End Class
