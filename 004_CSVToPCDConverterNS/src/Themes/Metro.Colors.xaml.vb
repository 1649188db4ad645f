Imports System.Windows

Namespace Themes

  ''' <summary>
  ''' Implements all colors used by the theme Metro for the configuration of the app.
  ''' </summary>
  Public NotInheritable Class MetroColors

#Region "Properties"

    ''' <summary>
    ''' The owning type is part of the key, so the same id in another colour class does not collide.
    ''' </summary>
    Public Shared ReadOnly MainBackColor As New ComponentResourceKey(GetType(MetroColors), "MainBackColor")

    Public Shared ReadOnly MainForeColor As New ComponentResourceKey(GetType(MetroColors), "MainForeColor")

#End Region ' Properties

#Region "Constructors"

    ''' <summary>
    ''' Declare the constructor as private to avoid, that someone can create
    ''' an instance of this class.
    ''' </summary>
    Private Sub New()

    End Sub

#End Region ' Constructors

  End Class ' MetroColors

End Namespace ' CSVToPCDConverter_NS.Themes
