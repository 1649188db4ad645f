Imports System.Windows

Namespace Themes

  ''' <summary>
  ''' Implements all colors used by the theme Aero for the configuration of the app.
  ''' </summary>
  Public NotInheritable Class AeroColors

#Region "Properties"

    ''' <summary>
    ''' The key is tied to AeroColors and its id, so it must match the key used in the theme
    ''' dictionary.
    ''' </summary>
    Public Shared ReadOnly MainBackColor As New ComponentResourceKey(GetType(AeroColors), "MainBackColor")

#End Region ' Properties

#Region "Constructors"

    ''' <summary>
    '''  Declare the constructor as private to avoid, that someone can create an instance of this class.
    ''' </summary>
    Private Sub New()

    End Sub

#End Region ' Constructors

  End Class ' AeroColors

End Namespace ' CSVToPCDConverter_NS.Themes
