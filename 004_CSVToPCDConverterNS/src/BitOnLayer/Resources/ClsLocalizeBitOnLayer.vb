#Region "Imports directives"

Option Compare Binary
Option Explicit On
Option Infer Off
Option Strict On

#End Region

Namespace BitOnLayer.Resources

#Region "ClsLocalizeBitOnLayer"

    ''' <summary>
    ''' Instance properties, not Shared ones, so that XAML can bind to an object of this class. Each
    ''' property reads the same entry as the property of the same name on BitOnLayerResource.
    ''' </summary>
    Public Class ClsLocalizeBitOnLayer
#Region "Construction and Initialization"
        Private Const ConstClassName As String = "ClsLocalizeBitOnLayer"

#End Region 'Construction and Initialization

#Region "public property"

        ''' <summary>
        ''' Tooltip des BitOnLayer-Buttons zum Anzeigen der Bits
        ''' </summary>
        Public ReadOnly Property BitsShow() As String
            Get
                ' Reads the resource on every call instead of caching it, so a later change to
                ' BitOnLayerResource.Culture takes effect on the next read. If Culture is Nothing,
                ' the ResourceManager uses the thread's CurrentUICulture.
                Return BitOnLayerResource.ResourceManager.GetString("BitsShow", BitOnLayerResource.Culture)
            End Get
        End Property

        ''' <summary>
        ''' Tooltip des BitOnLayer-Buttons zum Ausblenden der Bits
        ''' </summary>
        Public ReadOnly Property BitsHide() As String
            Get
                ' The key string must match the resource name exactly. GetString returns Nothing
                ' for an unknown key instead of throwing.
                Return BitOnLayerResource.ResourceManager.GetString("BitsHide", BitOnLayerResource.Culture)
            End Get
        End Property

        ''' <summary>
        ''' Anzeigetext für den BitWert True
        ''' </summary>
        Public ReadOnly Property BoolValueTrue() As String
            Get
                Return BitOnLayerResource.ResourceManager.GetString("BoolValueTrue", BitOnLayerResource.Culture)
            End Get
        End Property

        ''' <summary>
        ''' Anzeigetext für den BitWert False
        ''' </summary>
        Public ReadOnly Property BoolValueFalse() As String
            Get
                Return BitOnLayerResource.ResourceManager.GetString("BoolValueFalse", BitOnLayerResource.Culture)
            End Get
        End Property

        ''' <summary>
        ''' Expander Header Title Filterordner
        ''' </summary>
        Public ReadOnly Property ExpanderHeaderFilterFolder() As String
            Get
                Return BitOnLayerResource.ResourceManager.GetString("ExpanderHeaderFilterFolder", BitOnLayerResource.Culture)
            End Get
        End Property

        ''' <summary>
        ''' Expander Header Title aktiver Filter
        ''' </summary>
        Public ReadOnly Property ExpanderHeaderAktiverFilter() As String
            Get
                Return BitOnLayerResource.ResourceManager.GetString("ExpanderHeaderAktiverFilter", BitOnLayerResource.Culture)
            End Get
        End Property

        ''' <summary>
        ''' Expander Header Title Filterdefinition
        ''' </summary>
        Public ReadOnly Property ExpanderHeaderFilterDefinition() As String
            Get
                Return BitOnLayerResource.ResourceManager.GetString("ExpanderHeaderFilterDefinition", BitOnLayerResource.Culture)
            End Get
        End Property

#End Region 'public property

    End Class

#End Region 'ClsLocalizeBitOnLayer
End Namespace
