' Stand-in for the PowerPoint interop assembly (Microsoft.Office.Interop.PowerPoint). PowerPoint is a
' host program that is not here, so this is a plain in-memory model of what the program touches: an
' Application with its open Presentations (1-based) and active window, a Presentation with its
' FullName and document windows, a window whose View shows a Slide, and the Slide with its number.

Namespace Microsoft.Office.Interop.PowerPoint

    Public Class Application

        Public ReadOnly Property Presentations As New Presentations()

        ''' <summary>The window activated last, Nothing before any.</summary>
        Public Property ActiveWindow As DocumentWindow

    End Class

    Public Class Presentations

        Private ReadOnly _items As New List(Of Presentation)

        Public ReadOnly Property Count As Integer
            Get
                Return _items.Count
            End Get
        End Property

        ''' <summary>1-based.</summary>
        Default Public ReadOnly Property Item(index As Object) As Presentation
            Get
                Return _items(CInt(index) - 1)
            End Get
        End Property

        Friend Sub Add(presentation As Presentation)
            _items.Add(presentation)
        End Sub

    End Class

    Public Class Presentation

        ''' <summary>Opens a presentation in the application.</summary>
        Public Sub New(application As Application, fullName As String)
            If application Is Nothing Then Throw New ArgumentNullException(NameOf(application))
            Me.Application = application
            Me.FullName = fullName
            application.Presentations.Add(Me)
        End Sub

        Public ReadOnly Property Application As Application
        Public ReadOnly Property FullName As String
        Public ReadOnly Property Windows As New DocumentWindows()

        ''' <summary>Opens a further window on the presentation and activates it.</summary>
        Public Function NewWindow() As DocumentWindow
            Dim window As New DocumentWindow(Me)
            Windows.Add(window)
            window.Activate()
            Return window
        End Function

    End Class

    Public Class DocumentWindows

        Private ReadOnly _items As New List(Of DocumentWindow)

        Public ReadOnly Property Count As Integer
            Get
                Return _items.Count
            End Get
        End Property

        ''' <summary>1-based.</summary>
        Default Public ReadOnly Property Item(index As Integer) As DocumentWindow
            Get
                Return _items(index - 1)
            End Get
        End Property

        Friend Sub Add(window As DocumentWindow)
            _items.Add(window)
        End Sub

    End Class

    Public Class DocumentWindow

        Private ReadOnly _presentation As Presentation

        Friend Sub New(presentation As Presentation)
            _presentation = presentation
        End Sub

        Public ReadOnly Property View As New DocumentWindowView()

        ''' <summary>Makes this the application's active window.</summary>
        Public Sub Activate()
            _presentation.Application.ActiveWindow = Me
        End Sub

    End Class

    Public Class DocumentWindowView
        ''' <summary>The slide the window shows.</summary>
        Public Property Slide As Object
    End Class

    Public Class Slide

        Public Sub New(presentation As Presentation, slideNumber As Integer)
            If presentation Is Nothing Then Throw New ArgumentNullException(NameOf(presentation))
            Parent = presentation
            Me.SlideNumber = slideNumber
        End Sub

        Public ReadOnly Property SlideNumber As Integer

        ''' <summary>The presentation.</summary>
        Public ReadOnly Property Parent As Object

        Public ReadOnly Property Application As Application
            Get
                Return DirectCast(Parent, Presentation).Application
            End Get
        End Property

    End Class

End Namespace
