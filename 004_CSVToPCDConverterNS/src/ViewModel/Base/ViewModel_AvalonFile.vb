Imports System.IO
Imports AvalonDock.Presentation.ViewModel

Namespace ViewModel

    ''' <summary>A text file shown as a document pane; setting FilePath reads the file.</summary>
    Public Class ViewModel_AvalonFile
        Inherits PaneViewModel

        Private _FilePath As String
        Public Property FilePath As String
            Get
                Return _FilePath
            End Get
            Set(value As String)
                ' The whole setter runs only for a different path. Assigning the same path again
                ' neither re-reads the file nor resets IsDirty.
                If _FilePath <> value Then
                    _FilePath = value
                    OnPropertyChanged(NameOf(FilePath))
                    ' FileName is derived from FilePath and has no setter of its own, so its
                    ' change is announced together with the path.
                    OnPropertyChanged(NameOf(FileName))
                    Title = FileName
                    ' The full path serves as the document's content id, while the title shows
                    ' only the file name.
                    ContentId = value
                    ' When the file does not exist, the previous text and dirty state are kept.
                    ' The order below matters: assigning TextContent sets IsDirty to True, and
                    ' only the following line clears it again.
                    If File.Exists(value) Then
                        TextContent = File.ReadAllText(value)
                        IsDirty = False
                    End If
                End If
            End Set
        End Property

        Public ReadOnly Property FileName As String
            Get
                ' A path ending in a directory separator yields an empty name from
                ' Path.GetFileName; "Noname" appears only while FilePath is Nothing.
                Return If(FilePath Is Nothing, "Noname", Path.GetFileName(FilePath))
            End Get
        End Property

        Private _TextContent As String = String.Empty
        Public Property TextContent As String
            Get
                Return _TextContent
            End Get
            Set(value As String)
                ' Assigning identical text changes nothing, so the document is not marked dirty.
                ' Any real change marks it dirty until FilePath reloads the file or IsDirty is
                ' cleared from outside.
                If _TextContent <> value Then
                    _TextContent = value
                    OnPropertyChanged(NameOf(TextContent))
                    IsDirty = True
                End If
            End Set
        End Property

        Private _IsDirty As Boolean
        ''' <summary>True once TextContent was changed after it was read or saved.</summary>
        Public Property IsDirty As Boolean
            Get
                Return _IsDirty
            End Get
            Set(value As Boolean)
                ' The property only notifies on a real change.
                If _IsDirty <> value Then
                    _IsDirty = value
                    OnPropertyChanged(NameOf(IsDirty))
                End If
            End Set
        End Property

    End Class

    ''' <summary>The file statistics tool pane of the workspace.</summary>
    Public Class ViewModel_AvalonFileStats
        Inherits ToolViewModel

        ''' <summary>
        ''' Title and ContentId are fixed at construction; ContentId is the class name, so each
        ''' instance carries the same id.
        ''' </summary>
        Public Sub New()
            Title = "File Stats"
            ContentId = NameOf(ViewModel_AvalonFileStats)
        End Sub

    End Class

    ''' <summary>The pane of the sets window; the workspace only holds it (VM_SetsWindow).</summary>
    Public Class ViewModel_SetsWindow
        Inherits ToolViewModel
    End Class

End Namespace
