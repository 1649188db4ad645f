' Decides whether an element bound to a Vector3D is shown. Vectors whose Vektor3 length is below
' 0.5 collapse, and everything else stays Visible. The parameter selects how Nothing is handled:
' MainAxis, MainAxis2, OrientationView and MoveLinesPresenter collapse a Nothing value, while no
' parameter or an unknown one leaves it Visible. Because of Option Compare Text, the Select Case
' on the parameter ignores case.
Option Compare Text

Imports System.Windows
Imports System.Windows.Data
Imports IppDMSServiceLibraryNS.IppDmsNS
Imports Common.Math.WAI

Namespace Converter
    Public Class Converter_HasValidVector3D
        Implements IValueConverter

        Public Function Convert(value As Object, targetType As Type, parameter As Object, culture As Globalization.CultureInfo) As Object Implements IValueConverter.Convert
            Dim result As Object = Visibility.Visible

            Try
                Dim Name = String.Empty

                If parameter IsNot Nothing Then
                    ' CType throws if the parameter is not a string; the outer handler reports it
                    ' and Visible is returned.
                    Select Case CType(parameter, String)
                        Case "MainAxis", "MainAxis2", "OrientationView"
                            If value Is Nothing Then
                                Return Visibility.Collapsed
                            End If

                            ' In these modes, a value that is not a Vector3D leaves the Select.
                            ' The general check below ignores it, so it ends Visible.
                            If TypeOf value Is IppDMSServiceLibraryNS.IppDmsNS.Vector3D Then
                                Dim _vector3D As IppDMSServiceLibraryNS.IppDmsNS.Vector3D = DirectCast(value, IppDMSServiceLibraryNS.IppDmsNS.Vector3D)
                                Dim vektor As Vektor3 = New Vektor3(_vector3D.x, _vector3D.y, _vector3D.z)
                                ' A length of exactly 0.5 is not below the limit and stays
                                ' Visible, and so does any longer vector, such as (0, 0, 1).
                                If vektor.Lenght < 0.5 Then
                                    Return Visibility.Collapsed
                                End If

                                Return Visibility.Visible
                            End If

                        ' Only Nothing collapses here; a Vector3D still goes through the length
                        ' check below.
                        Case "MoveLinesPresenter"
                            If value Is Nothing Then
                                Return Visibility.Collapsed
                            End If
                    End Select
                End If

                ' This is the shared length check for MoveLinesPresenter, unknown parameters and
                ' no parameter.
                If TypeOf value Is IppDMSServiceLibraryNS.IppDmsNS.Vector3D Then
                    Dim _vector3D As IppDMSServiceLibraryNS.IppDmsNS.Vector3D = DirectCast(value, IppDMSServiceLibraryNS.IppDmsNS.Vector3D)
                    Dim vektor As Vektor3 = New Vektor3(_vector3D.x, _vector3D.y, _vector3D.z)
                    If vektor.Lenght < 0.5 Then
                        Return Visibility.Collapsed
                    End If
                End If

            Catch ex As Exception
                Common.WpfCustomControlLib.CustomMessageBox.Show(ex.Message, "Converter_HasValidVector3D - Convert()", MessageBoxButton.OK, MessageBoxImage.Warning)
            End Try
            ' A value that was not collapsed ends here, and so does the exception path. The
            ' prepared result sets the target to Visible.
            Return result
        End Function

        Public Function ConvertBack(value As Object, targetType As Type, parameter As Object, culture As Globalization.CultureInfo) As Object Implements IValueConverter.ConvertBack
            ' DoNothing leaves the source property untouched, because a Visibility cannot be
            ' mapped back to a vector.
            Return Binding.DoNothing
        End Function
    End Class
End Namespace
