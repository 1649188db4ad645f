' Wraps a ClsCSVFeature so that views can bind to it and to the feature status in its
' TorlaRiaIDAttributes, which is read anew on every access.
Imports System.Windows
Imports Common.ProcessINSFile.ProcessINSFile
Imports Common.WpfCustomControlLib.CustomMessageBox

Namespace ViewModel

#Region "TorlaRia Attribute"

    Public Class ViewModel_AttributesTorlaRia

#Region "Konstruktor"

        Public Sub New(ByRef CurCSVFeature As ClsCSVFeature)

            Try

                _CSVFeature = CurCSVFeature

            Catch ex As Exception
                ' The caption is a fixed string, and the message adds the feature name after a
                ' blank line.
                Show(ex.Message + vbCrLf + vbCrLf + _CSVFeature.CSVFeatureName, "ViewModel_LanromexAttribute - Sub New()", MessageBoxButton.OK, MessageBoxImage.Warning)
            End Try
        End Sub

#End Region 'Konstruktor

#Region "Properties"

        Protected _CSVFeature As ClsCSVFeature

        ''' <summary>
        ''' Replacing the feature raises no change notice, since the class does not implement
        ''' INotifyPropertyChanged, so bound views keep the old FeatureStatus until they read it
        ''' again.
        ''' </summary>
        Public Property CSVFeature As ClsCSVFeature
            Get
                Return _CSVFeature
            End Get
            Set(value As ClsCSVFeature)
                _CSVFeature = value
            End Set
        End Property
        ''' <summary>
        ''' Throws while CSVFeature or its TorlaRiaIDAttributes is Nothing.
        ''' </summary>
        Public ReadOnly Property FeatureStatus As oTorlaRiaIDAttributes.ENUM_GM_FEATURESTATUS
            Get
                Return CSVFeature.TorlaRiaIDAttributes.FeatureStatus
            End Get
        End Property

#End Region 'Properties

#Region "Methodes"

#Region "Validierung"


#End Region 'Validierung

#End Region 'Methodes

    End Class

#End Region 'TorlaRia Attribute

End Namespace
