' Inverts a Boolean binding: True becomes False, and False or any non-Boolean value becomes True.
Namespace Converter.Boolean
    Public NotInheritable Class BooleanNotConverter
        Inherits BooleanConverter(Of Boolean)

        Public Sub New()
            MyBase.New(False, True)
        End Sub

    End Class
End Namespace
