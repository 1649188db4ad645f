' Presents two read-only attribute strings of one ClsCSVFeature. They are read from its
' TorlaRiaIDAttributes on each access rather than copied. The feature comes in through the
' constructor, which reports any error in a warning box instead of throwing.
Imports System.Windows
Imports Common.ProcessINSFile.ProcessINSFile
Imports Common.WpfCustomControlLib.CustomMessageBox

Namespace ViewModel

Public Class ClsGMAttributesPresenter

#Region "Fields"

    Const ConstClassName As String = NameOf(ClsGMAttributesPresenter)
    Private ReadOnly CSVFeature As ClsCSVFeature

#End Region 'Fields

#Region "Constructor"


    ''' <summary>
    ''' Leaves CSVFeature Nothing, so reading either property afterwards raises a
    ''' NullReferenceException.
    ''' </summary>
    Public Sub New()
    End Sub

    Public Sub New(_CSVFeature As ClsCSVFeature)

        Dim strMethode As String = String.Format("{0} - Sub New()", ConstClassName)

        Try

            CSVFeature = _CSVFeature

            If CSVFeature.CSVSettings IsNot Nothing Then
                With CSVFeature.CSVSettings
                    Dim i = .Firma
                End With
            End If


        Catch ex As Exception
            ' The exception is swallowed, so the object is still created, and CSVFeature keeps
            ' whatever was assigned before the failure.
            Show(ex.Message, strMethode, MessageBoxButton.OK, MessageBoxImage.Warning)
        End Try

    End Sub


#End Region 'Constructor

#Region "Properties"

    ''' <summary>
    ''' Values pass straight through from TorlaRiaIDAttributes; SideOfBody returns
    ''' FeatureLRCLetter.
    ''' </summary>
    Public ReadOnly Property DirectionOfCheck As String
        Get
            Return CSVFeature.TorlaRiaIDAttributes.DirectionOfCheck
        End Get
    End Property
    Public ReadOnly Property SideOfBody As String
        Get
            Return CSVFeature.TorlaRiaIDAttributes.FeatureLRCLetter
        End Get
    End Property

#End Region 'Properties

End Class

End Namespace
