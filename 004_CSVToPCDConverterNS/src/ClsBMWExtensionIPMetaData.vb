''' <summary>
''' Carries IP-related metadata as ten independent string properties: two reference numbers, build
''' phase, symmetry, single part, a version comment, a general comment and three special-feature
''' values. It holds no logic of its own. Each property only stores and returns its value, so
''' callers may fill and read it in any order, and an unset property reads as Nothing.
''' </summary>
Public Class ClsBMWExtensionIPMetaData
    Private Const ConstClassName As String = "ClsBMWExtensionIPMetaData"

#Region "Public Properties"
    ''' <summary>
    ''' The getter and setter pass the value through unchanged. No trimming, validation or change
    ''' notification happens, so whatever string the caller assigns, including Nothing or an empty
    ''' string, is returned as is.
    ''' </summary>
    Public Property CpRefNumber As String
        Get
            Return _CpRefNumber
        End Get
        Set(value As String)
            _CpRefNumber = value
        End Set
    End Property
    ''' <summary>
    ''' The backing field can follow the property that uses it because member order in a Visual
    ''' Basic class does not affect visibility.
    ''' </summary>
    Private _CpRefNumber As String

    Public Property ReferenceNumber As String
        Get
            Return _ReferenceNumber
        End Get
        Set(value As String)
            _ReferenceNumber = value
        End Set
    End Property
    Private _ReferenceNumber As String

    Public Property BuildPhase As String
        Get
            Return _BuildPhase
        End Get
        Set(value As String)
            _BuildPhase = value
        End Set
    End Property
    Private _BuildPhase As String

    Public Property IpSymmetry As String
        Get
            Return _IpSymmetry
        End Get
        Set(value As String)
            _IpSymmetry = value
        End Set
    End Property
    Private _IpSymmetry As String

    Public Property SinglePart As String
        Get
            Return _SinglePart
        End Get
        Set(value As String)
            _SinglePart = value
        End Set
    End Property
    Private _SinglePart As String

    Public Property IpVersionComment As String
        Get
            Return _IpVersionComment
        End Get
        Set(value As String)
            _IpVersionComment = value
        End Set
    End Property
    Private _IpVersionComment As String

    Public Property Comment As String
        Get
            Return _Comment
        End Get
        Set(value As String)
            _Comment = value
        End Set
    End Property
    Private _Comment As String

    ''' <summary>
    ''' The three SpecialFeatures properties each have their own field. Setting one never changes
    ''' the other two.
    ''' </summary>
    Public Property SpecialFeaturesS As String
        Get
            Return _SpecialFeaturesS
        End Get
        Set(value As String)
            _SpecialFeaturesS = value
        End Set
    End Property
    Private _SpecialFeaturesS As String

    Public Property SpecialFeaturesL As String
        Get
            Return _SpecialFeaturesL
        End Get
        Set(value As String)
            _SpecialFeaturesL = value
        End Set
    End Property
    Private _SpecialFeaturesL As String

    Public Property SpecialFeaturesF As String
        Get
            Return _SpecialFeaturesF
        End Get
        Set(value As String)
            _SpecialFeaturesF = value
        End Set
    End Property
    Private _SpecialFeaturesF As String

#End Region


End Class
