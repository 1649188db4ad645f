Imports Common.CommonEnumerations
Imports Common.ProcessINSFile.ProcessINSFile

Namespace ViewModel

    ' Row states that the filtered views of ViewModel_FeaturesAndOperationsInExecutionOrder read;
    ' they say what the filter functions there test.

    Partial Public Class ViewModel_FeatureAndOperation

        ''' <summary>The change manager found the kind of update (UpdateCase is not Undefiniert).</summary>
        Public ReadOnly Property IsRecognized As Boolean
            Get
                Return UpdateCase <> ENUM_UPDATE_CASE.Undefiniert
            End Get
        End Property

        ''' <summary>Changed and marked for writing.</summary>
        Public ReadOnly Property IsMarkedToUpdate As Boolean
            Get
                Return IsChangeFeature AndAlso IsMarkedForWriteIt
            End Get
        End Property

        ''' <summary>Changed, so the feature in the part program needs an update.</summary>
        Public ReadOnly Property IsMerkmalUpdatePflichtigInPCD As Boolean
            Get
                Return IsChangeFeature
            End Get
        End Property

    End Class

    Partial Public Class ViewModel_CSVFeature

        Private _VM_IXVIVANIppProperties As ViewModel_IXVIVANIppProperties
        ''' <summary>The I++ properties of a feature imported for IXVIVAN; made on first read, Nothing for other companies.</summary>
        Public ReadOnly Property VM_IXVIVANIppProperties As ViewModel_IXVIVANIppProperties
            Get
                If _VM_IXVIVANIppProperties Is Nothing AndAlso CSVFeature IsNot Nothing AndAlso CSVFeature.CSVSettings.Firma = ENUM_COMPANIES.IXVIVAN Then
                    _VM_IXVIVANIppProperties = New ViewModel_IXVIVANIppProperties(CSVFeature, Me)
                End If
                Return _VM_IXVIVANIppProperties
            End Get
        End Property

        Private _IsChangeOn_IXVIVANIpp_MissingFeatureLabel As Boolean
        Public Property IsChangeOn_IXVIVANIpp_MissingFeatureLabel As Boolean
            Get
                Return _IsChangeOn_IXVIVANIpp_MissingFeatureLabel
            End Get
            Set(value As Boolean)
                _IsChangeOn_IXVIVANIpp_MissingFeatureLabel = value
                OnPropertyChanged(NameOf(IsChangeOn_IXVIVANIpp_MissingFeatureLabel))
            End Set
        End Property

    End Class

End Namespace
