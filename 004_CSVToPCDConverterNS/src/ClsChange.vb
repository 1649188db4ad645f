' Records one feature or operation change as plain properties copied from a view model, so that
' lists of changes can be stored as XML.
Imports Common.ProcessINSFile
Imports CSVToPCDConverter_NS.ViewModel

<Serializable>
Public Class ClsChange

    ''' <summary>
    ''' XmlSerializer needs this public parameterless constructor to rebuild instances when reading.
    ''' </summary>
    Public Sub New()

    End Sub

    Public Sub New(ByVal VM_FeatOrOPR As ViewModel_FeatureAndOperation)
        Try
            With VM_FeatOrOPR
                Name = .ID
                IsChangeFeature = .IsChangeFeature
                UpdateCase = .UpdateCase
            End With

        Catch ex As Exception
            ' A failed copy only shows an error dialog, leaving the object partly filled.
            ViewModel.Services.PresenterServices.DialogService.ShowError(ex.Message, "ClsChange - Sub New()")
        End Try
    End Sub

    Public Property Name As String
    Public Property IsChangeFeature As Boolean
    Public Property UpdateCase As ProcessINSFile.ENUM_UPDATE_CASE

End Class
