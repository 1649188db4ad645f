Imports System.Windows

Namespace Themes

  ''' <summary>
  ''' Implements all colors used by the theme VS2010.
  ''' </summary>
  Public NotInheritable Class VS2010Colors

#Region "Properties"

    ''' <summary>
    ''' ComponentResourceKey ties the id to this type, so XAML can refer to the resource by type and
    ''' id.
    ''' </summary>
    Public Shared ReadOnly MainBackColor As New ComponentResourceKey(GetType(VS2010Colors), "MainBackColor")

#End Region ' Properties

#Region "Constructors"

    ''' <summary>
    ''' Declare the constructor as private to avoid, that someone can create an instance of this class.
    ''' </summary>
    Private Sub New()

    End Sub

#End Region ' Constructors

  End Class ' VS2010Colors

End Namespace ' CSVToPCDConverter_NS.Themes
