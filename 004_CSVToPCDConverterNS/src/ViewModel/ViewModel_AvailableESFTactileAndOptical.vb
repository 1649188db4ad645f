' Wraps one AvailableESF record as a bindable row that exposes its marks, availability flags, ID
' and a display type. It is built with the owning list view model and the file the marks are kept
' in. Each setter for IsMarked, IsMarkedTactile, IsMarkedOptical and MP writes into the record,
' then XML-serializes the owner's ESFOpticalAvailable to that file before raising PropertyChanged,
' so each edit is saved right away. Localize and SelectedLanguage read through the owner's
' CSVFeaturesPresenter, so they work only once that presenter is set.
Imports Common
Imports Common.ProcessINSFile
Imports Common.WpfCustomControlLib
Imports System.ComponentModel
Imports System.Runtime.CompilerServices
Imports System.Windows

Namespace ViewModel
<Common.Localization.CSVConverterView.Localize.LocDisplayname("DisplayName_WriteVWToolkitFeatures")>
Public Class ViewModel_AvailableESFTactileAndOptical
    Implements INotifyPropertyChanged

    ''' <summary>
    ''' The target file for the XML save done by the mark and MP setters; those setters read its
    ''' FullName, so it must be set before any of them runs.
    ''' </summary>
    Private i_FIAvailableESFs As IO.FileInfo


    ''' <summary>
    ''' The references are stored first, so the Type lookup can reach Localize through the owner.
    ''' Any exception goes to a warning box instead of being thrown, which can leave Type unset.
    ''' </summary>
    Sub New(_ViewModel_AvailableESFsTactileOptical As ViewModel_AvailableESFsTactileAndOptical,
            _AvailableESF As AvailableESF, _FileInfo As IO.FileInfo)
        Try
            _VM_AvailableESFsTactileOptical = _ViewModel_AvailableESFsTactileOptical
            _ESF = _AvailableESF
            i_FIAvailableESFs = _FileInfo
            ' Without a presenter, Localize cannot be reached, so Type falls back to the raw enum
            ' name, for example "HOLE".
            If VM_AvailableESFsTactileAndOptical.CSVFeaturesPresenter Is Nothing Then
                _Type = _AvailableESF.FeatureTyp.ToString
                Exit Sub
            End If
            ' Each listed feature type maps to its localized text. A value not covered here leaves
            ' Type as Nothing.
            Select Case _AvailableESF.FeatureTyp
                Case Common.ProcessINSFile.ENUM_AVAILABLE_ESFTYPE.UNKOWN
                    _Type = Localize.Enumeration.ENUM_ESFTYPE_UNKOWN
                Case Common.ProcessINSFile.ENUM_AVAILABLE_ESFTYPE.HOLE
                    _Type = Localize.Enumeration.ENUM_ESFTYPE_HOLE
                Case Common.ProcessINSFile.ENUM_AVAILABLE_ESFTYPE.CONTOURPOINT
                    _Type = Localize.Enumeration.ENUM_ESFTYPE_CONTOURPOINT
                Case Common.ProcessINSFile.ENUM_AVAILABLE_ESFTYPE.POINT
                    _Type = Localize.Enumeration.ENUM_ESFTYPE_POINT
                Case Common.ProcessINSFile.ENUM_AVAILABLE_ESFTYPE.STANDARDPART
                    _Type = Localize.Enumeration.ENUM_ESFTYPE_STANDARDPART
            End Select
        Catch ex As Exception
            CustomMessageBox.Show(ex.Message, "ViewModel_AvailableESFTactileAndOptical - Sub New()",
                                  MessageBoxButton.OK, MessageBoxImage.Warning)
        End Try
   End Sub

    <Browsable(False)>
    Public Property VM_AvailableESFsTactileAndOptical() As ViewModel_AvailableESFsTactileAndOptical
        Get
            Return _VM_AvailableESFsTactileOptical
        End Get
        Set(ByVal value As ViewModel_AvailableESFsTactileAndOptical)
            _VM_AvailableESFsTactileOptical = value
            OnPropertyChanged("VM_AvailableESFsTactileAndOptical")
        End Set
    End Property
    <DebuggerBrowsable(DebuggerBrowsableState.Never)>
    Protected _VM_AvailableESFsTactileOptical As ViewModel_AvailableESFsTactileAndOptical

    <Browsable(False)>
    Public Property ESF() As AvailableESF
        Get
            Return _ESF
        End Get
        Set(ByVal value As AvailableESF)
            _ESF = value
            OnPropertyChanged("ESF")
        End Set
    End Property
    <DebuggerBrowsable(DebuggerBrowsableState.Never)>
    Protected _ESF As AvailableESF

    ''' <summary>
    ''' This reads through the owner and its CSVFeaturesPresenter, so it fails when either one is
    ''' Nothing.
    ''' </summary>
    Public ReadOnly Property Localize As Common.Localization.CSVConverterView.ViewModel.LocalizeCSV
        Get
            Return VM_AvailableESFsTactileAndOptical.CSVFeaturesPresenter.Localize
        End Get
    End Property

    Public ReadOnly Property SelectedLanguage As String
        Get
            Return VM_AvailableESFsTactileAndOptical.CSVFeaturesPresenter.VM_CSVSettings.SelectedLanguage
        End Get
    End Property

    Public Property IsMarked As Boolean
        Get
            Return _ESF.IsMarked
        End Get
        Set(ByVal value As Boolean)
            _ESF.IsMarked = value
            ' The whole ESFOpticalAvailable of the owner is written out, not only this record, so
            ' the file always holds every row's current marks.
            VM_AvailableESFsTactileAndOptical.ESFOpticalAvailable.XMLSerialize(i_FIAvailableESFs.FullName)
            OnPropertyChanged("IsMarked")
        End Set
    End Property

    Public Property IsMarkedTactile As Boolean
        Get
            ' The getter masks the stored mark with availability. If IsAvailableTactile is False
            ' and IsMarkedTactile is stored as True, this still returns False. The setter,
            ' however, writes the flag whatever the availability is.
            If ESF.IsAvailableTactile = False Then Return False
            Return ESF.IsMarkedTactile
        End Get
        Set(ByVal value As Boolean)
            ESF.IsMarkedTactile = value
            VM_AvailableESFsTactileAndOptical.ESFOpticalAvailable.XMLSerialize(i_FIAvailableESFs.FullName)
            OnPropertyChanged("IsMarkedTactile")
        End Set
    End Property

    Public Property IsMarkedOptical As Boolean
        Get
            If ESF.IsAvailableOptical = False Then Return False
            Return ESF.IsMarkedOptical
        End Get
        Set(ByVal value As Boolean)
            ESF.IsMarkedOptical = value
            VM_AvailableESFsTactileAndOptical.ESFOpticalAvailable.XMLSerialize(i_FIAvailableESFs.FullName)
            OnPropertyChanged("IsMarkedOptical")
        End Set
    End Property

    ''' <summary>
    ''' Unlike the mark setters, the availability setters only change the record and notify; they do
    ''' not save to the file.
    ''' </summary>
    Public Property IsAvailableOptical As Boolean
        Get
            Return ESF.IsAvailableOptical
        End Get
        Set(ByVal value As Boolean)
            ESF.IsAvailableOptical = value
            OnPropertyChanged("IsAvailableOptical")
        End Set
    End Property

    Public Property IsAvailableTactile As Boolean
        Get
            Return ESF.IsAvailableTactile
        End Get
        Set(ByVal value As Boolean)
            ESF.IsAvailableTactile = value
            OnPropertyChanged("IsAvailableTactile")
        End Set
    End Property

    ''' <summary>
    ''' MP is the record's ID under another name, and editing it is saved to the file like the
    ''' marks.
    ''' </summary>
    Public Property MP As String
        Get
            Return _ESF.ID
        End Get
        Set(ByVal value As String)
            _ESF.ID = value
            VM_AvailableESFsTactileAndOptical.ESFOpticalAvailable.XMLSerialize(i_FIAvailableESFs.FullName)
            OnPropertyChanged("MP")
        End Set
    End Property

    ''' <summary>
    ''' Type is display text only. It is set in the constructor or by binding and is never saved.
    ''' </summary>
    Public Property Type As String
        Get
            Return _Type
        End Get
        Set(ByVal value As String)
            _Type = value
            OnPropertyChanged("Type")
        End Set
    End Property
    Protected _Type As String


    ''' <summary>
    ''' The ID is used as the text form, so lists and debug views show the feature identifier.
    ''' </summary>
    Public Overrides Function ToString() As String
        Return ESF.ID
    End Function

    Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged
    Protected Overridable Sub OnPropertyChanged(ByVal propertyName As String)
        RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(propertyName))
    End Sub

End Class
End Namespace
