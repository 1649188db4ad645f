Namespace Global.Common.Resources

    ''' <summary>
    ''' Pack URIs of the status and feature images in the Images folder of the CSVToPCDConverter
    ''' assembly, for view models that set an image in code (New BitmapImage(GlobalImageSourceUriClass.remove)).
    ''' The URIs are built on each read, since the pack scheme exists only once WPF has started.
    ''' </summary>
    Public NotInheritable Class GlobalImageSourceUriClass

        Private Sub New()
        End Sub

        Private Const ImagesBase As String = "pack://application:,,,/CSVToPCDConverter;component/Images/"

        ''' <summary>Mapping removed / not mapped.</summary>
        Public Shared ReadOnly Property remove As Uri
            Get
                Return New Uri(ImagesBase & "remove.png", UriKind.Absolute)
            End Get
        End Property

        ''' <summary>Marked for mapping.</summary>
        Public Shared ReadOnly Property mappen As Uri
            Get
                Return New Uri(ImagesBase & "Mappen.png", UriKind.Absolute)
            End Get
        End Property

        Public Shared ReadOnly Property auto_vector_feature As Uri
            Get
                Return New Uri(ImagesBase & "auto_vector_feature.png", UriKind.Absolute)
            End Get
        End Property

        Public Shared ReadOnly Property const_point As Uri
            Get
                Return New Uri(ImagesBase & "const_point.png", UriKind.Absolute)
            End Get
        End Property

        Public Shared ReadOnly Property auto_circle_feature As Uri
            Get
                Return New Uri(ImagesBase & "auto_circle_feature.png", UriKind.Absolute)
            End Get
        End Property

    End Class

End Namespace
