Option Strict On
Option Explicit On
Option Infer Off

Namespace ViewModel.Services

    ''' <summary>
    ''' ResourceDictionaries (für MainControls.CommonResources beispielsweise) zur Application hinzufügen.
    ''' </summary>
    Public Interface IApplicationResourceService

        ''' <summary>
        ''' The URI must name a ResourceDictionary to merge into the application-wide resources.
        ''' </summary>
        Sub AddMergedDictionary(resourceUri As System.Uri)

    End Interface

End Namespace
