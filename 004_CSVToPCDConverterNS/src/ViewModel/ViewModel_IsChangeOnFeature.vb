Imports System.ComponentModel
Imports System.Windows
Imports Common.WpfCustomControlLib
Imports Common.ProcessINSFile
Imports Common.ProcessINSFile.ProcessINSFile

Namespace ViewModel
''' <summary>
''' Tracks, for each imported value of one feature, whether the user changed it and why. Each
''' tracked value has one ViewModel_IsChangeOnProperty entry, keyed exactly as in the feature's
''' ImportDictionary. Every named property below reads and writes the entry under one fixed key.
''' </summary>
Public Class ViewModel_IsChangeOnFeature
    Implements INotifyPropertyChanged
    ''' <summary>
    ''' Backing value for the summary flag. It starts False for every new instance and is not
    ''' derived from the entries. After IsChangeOn_X is set True and then False, this field still
    ''' holds True.
    ''' </summary>
    Protected _IsChangeOn_AnyProperty As Boolean = False
    ''' <summary>
    ''' Backing store for the per-value entries, keyed by import key strings such as "IPE.Origin.X"
    ''' or "TolCharacteristic3.UpperToleranceValue". It stays Nothing until the constructor assigns
    ''' it. Every named flag and reason property reads through it.
    ''' </summary>
    Protected _VM_IsChangeDictionary As Dictionary(Of String, ViewModel_IsChangeOnProperty)
    ''' <summary>
    ''' The feature whose ImportDictionary supplied the keys. Only the constructor loop reads it,
    ''' through the CSVFeature property. The flag and reason properties never consult it.
    ''' </summary>
    Protected _CSVFeature As Common.ProcessINSFile.ProcessINSFile.ClsCSVFeature

#Region "Sub New Definition"
    ''' <summary>
    ''' Only the CSVFeature member of the argument is used. For example, an ImportDictionary holding
    ''' just "IPE.Origin.X" and "IPE.Comment.Text" yields two entries, so IsChangeOn_X and
    ''' IsChangeOn_Comment work while IsChangeOn_Y throws. A Nothing argument fails on the first
    ''' statement and leaves both fields Nothing.
    ''' </summary>
    Public Sub New(_ViewModel_CSVFeature As ViewModel_CSVFeature)
        Try

            ' This must run before the loop. The loop reads the feature through the CSVFeature
            ' property, which returns this field.
            _CSVFeature = _ViewModel_CSVFeature.CSVFeature

            ' Created before the loop because Add goes through the VM_IsChangeDictionary property,
            ' which returns this field.
            _VM_IsChangeDictionary = New Dictionary(Of String, ViewModel_IsChangeOnProperty)

            ' Entries mirror the import keys only at construction time. Keys added to
            ' ImportDictionary later get no entry. A named property whose key was never imported
            ' throws KeyNotFoundException on get and on set. Keys are compared case-sensitively,
            ' so the literals below must match the import keys character for character.
            For Each _Data As KeyValuePair(Of String, String) In CSVFeature.ImportDictionary
                ' The source keys are already unique dictionary keys, so Add never meets a
                ' duplicate here. Each entry starts as a newly constructed
                ' ViewModel_IsChangeOnProperty.
                VM_IsChangeDictionary.Add(_Data.Key, New ViewModel_IsChangeOnProperty)
            Next
        Catch ex As Exception
            ' A failure is only reported, and the constructor still returns an object. Depending
            ' on where it failed, the dictionary may be Nothing, empty or hold only some keys, and
            ' later property access then throws.
            CustomMessageBox.Show(ex.Message, "ViewModel_IsChangeOnFeature - Sub New()", MessageBoxButton.OK, MessageBoxImage.Warning)
        End Try
    End Sub
#End Region

#Region "IsChangeOn Property Explanation"
    ''' <summary>
    ''' This property returns true as soon as any property is changed by the user.
    ''' </summary>
    Public Property IsChangeOn_AnyProperty As Boolean
        Get
            ' The summary is read straight from the field and is not recomputed from the entries.
            ' It can therefore be True while every individual flag is False.
            Return _IsChangeOn_AnyProperty
        End Get
        Set(value As Boolean)
            ' PropertyChanged is raised on every assignment, even when the value does not change.
            _IsChangeOn_AnyProperty = value
            ' Each flag setter that receives True assigns True here. Setting three flags True in a
            ' row therefore raises this notification three times, although the value is already
            ' True after the first.
            OnPropertyChanged("IsChangeOn_AnyProperty")
        End Set
    End Property
#End Region

#Region "IsChangeOn Property Definition"
    ''' <summary>
    ''' Every flag property follows the same steps: write the entry, notify under its own name, then
    ''' raise the summary flag when the new value is True.
    ''' </summary>
    Public Property IsChangeOn_X As Boolean
        Get
            ' Item throws KeyNotFoundException for a missing key instead of returning False, so a
            ' view bound here gets an exception when the import lacked "IPE.Origin.X". The same
            ' key literal appears in the setter and in IsChangeOn_X_Reason, and all three must
            ' change together.
            Return VM_IsChangeDictionary.Item("IPE.Origin.X").IsChangeOn_Property
        End Get
        Set(value As Boolean)
            ' The flag is written into the existing entry. The entry itself stays in place, so
            ' IsChangeOn_X_Reason, which reads the same entry, keeps its text.
            VM_IsChangeDictionary.Item("IPE.Origin.X").IsChangeOn_Property = value
            ' The specific flag is notified before IsChangeOn_AnyProperty changes. A handler for
            ' this flag therefore still sees the previous summary value.
            OnPropertyChanged("IsChangeOn_X")

            ' IsChangeOn_AnyProperty only ever moves to True here. Setting a flag back to False
            ' never clears it; only a direct assignment to IsChangeOn_AnyProperty does. Reason
            ' setters never touch it.
            If value = True Then
                ' The summary is assigned through its property, not its field, so a second
                ' notification, "IsChangeOn_AnyProperty", follows "IsChangeOn_X". Assigning True
                ' when the summary is already True still raises it again.
                IsChangeOn_AnyProperty = True
            End If

        End Set
    End Property
    ''' <summary>
    ''' Y repeats the X pattern against "IPE.Origin.Y": write the entry, notify "IsChangeOn_Y", then
    ''' raise the summary when the value is True.
    ''' </summary>
    Public Property IsChangeOn_Y As Boolean
        Get
            Return VM_IsChangeDictionary.Item("IPE.Origin.Y").IsChangeOn_Property
        End Get
        Set(value As Boolean)
            ' Setting False writes False to the entry and notifies, but leaves the summary
            ' untouched. Only the True branch below reaches IsChangeOn_AnyProperty.
            VM_IsChangeDictionary.Item("IPE.Origin.Y").IsChangeOn_Property = value
            OnPropertyChanged("IsChangeOn_Y")

            ' Worked sequence: with the summary False, setting Y False leaves it False. Setting Y
            ' True then makes it True. Setting Y False again leaves it True.
            If value = True Then
                IsChangeOn_AnyProperty = True
            End If

        End Set
    End Property
    ''' <summary>
    ''' Z is backed by "IPE.Origin.Z" and shares that entry with IsChangeOn_Z_Reason.
    ''' </summary>
    Public Property IsChangeOn_Z As Boolean
        Get
            Return VM_IsChangeDictionary.Item("IPE.Origin.Z").IsChangeOn_Property
        End Get
        Set(value As Boolean)
            ' Like every flag setter, this writes before notifying. A handler that reads
            ' IsChangeOn_Z inside its PropertyChanged callback therefore already sees the new
            ' value.
            VM_IsChangeDictionary.Item("IPE.Origin.Z").IsChangeOn_Property = value
            OnPropertyChanged("IsChangeOn_Z")

            If value = True Then
                IsChangeOn_AnyProperty = True
            End If

        End Set
    End Property

    ''' <summary>
    ''' A reason lives in the same entry as its flag but is independent of it. Setting a reason does
    ''' not set the flag or IsChangeOn_AnyProperty. Clearing the flag leaves the reason in place.
    ''' </summary>
    Public Property IsChangeOn_X_Reason As String
        Get
            ' The reason text is returned exactly as stored in the entry. This class applies no
            ' default, trimming or formatting to it.
            Return VM_IsChangeDictionary.Item("IPE.Origin.X").IsChangeOn_Property_Reason
        End Get
        Set(value As String)
            ' Any string, including Nothing or an empty string, is stored as given. Nothing here
            ' checks the text against the flag's state.
            VM_IsChangeDictionary.Item("IPE.Origin.X").IsChangeOn_Property_Reason = value
            OnPropertyChanged("IsChangeOn_X_Reason")
        End Set
    End Property
    ''' <summary>
    ''' Reads and writes the reason of the "IPE.Origin.Y" entry, the same entry that backs
    ''' IsChangeOn_Y.
    ''' </summary>
    Public Property IsChangeOn_Y_Reason As String
        Get
            Return VM_IsChangeDictionary.Item("IPE.Origin.Y").IsChangeOn_Property_Reason
        End Get
        Set(value As String)
            VM_IsChangeDictionary.Item("IPE.Origin.Y").IsChangeOn_Property_Reason = value
            OnPropertyChanged("IsChangeOn_Y_Reason")
        End Set
    End Property
    ''' <summary>
    ''' Reads and writes the reason of the "IPE.Origin.Z" entry, the same entry that backs
    ''' IsChangeOn_Z.
    ''' </summary>
    Public Property IsChangeOn_Z_Reason As String
        Get
            Return VM_IsChangeDictionary.Item("IPE.Origin.Z").IsChangeOn_Property_Reason
        End Get
        Set(value As String)
            VM_IsChangeDictionary.Item("IPE.Origin.Z").IsChangeOn_Property_Reason = value
            OnPropertyChanged("IsChangeOn_Z_Reason")
        End Set
    End Property

    ''' <summary>
    ''' I, J and K are backed by the MainAxis X, Y and Z entries, not by the Origin entries used for
    ''' X, Y and Z.
    ''' </summary>
    Public Property IsChangeOn_I As Boolean
        Get
            Return VM_IsChangeDictionary.Item("IPE.MainAxis.X").IsChangeOn_Property
        End Get
        Set(value As Boolean)
            ' The notification name is "IsChangeOn_I", with nothing in it naming MainAxis. A view
            ' must bind to this property name to refresh.
            VM_IsChangeDictionary.Item("IPE.MainAxis.X").IsChangeOn_Property = value
            OnPropertyChanged("IsChangeOn_I")

            If value = True Then
                IsChangeOn_AnyProperty = True
            End If

        End Set
    End Property
    ''' <summary>
    ''' J uses "IPE.MainAxis.Y" with the same write, notify and summary sequence as I.
    ''' </summary>
    Public Property IsChangeOn_J As Boolean
        Get
            Return VM_IsChangeDictionary.Item("IPE.MainAxis.Y").IsChangeOn_Property
        End Get
        Set(value As Boolean)
            VM_IsChangeDictionary.Item("IPE.MainAxis.Y").IsChangeOn_Property = value
            OnPropertyChanged("IsChangeOn_J")

            If value = True Then
                IsChangeOn_AnyProperty = True
            End If

        End Set
    End Property
    Public Property IsChangeOn_K As Boolean
        Get
            Return VM_IsChangeDictionary.Item("IPE.MainAxis.Z").IsChangeOn_Property
        End Get
        Set(value As Boolean)
            VM_IsChangeDictionary.Item("IPE.MainAxis.Z").IsChangeOn_Property = value
            OnPropertyChanged("IsChangeOn_K")

            If value = True Then
                IsChangeOn_AnyProperty = True
            End If

        End Set
    End Property

    Public Property IsChangeOn_I_Reason As String
        Get
            Return VM_IsChangeDictionary.Item("IPE.MainAxis.X").IsChangeOn_Property_Reason
        End Get
        Set(value As String)
            ' Only "IsChangeOn_I_Reason" is notified here. IsChangeOn_I and the summary keep their
            ' values.
            VM_IsChangeDictionary.Item("IPE.MainAxis.X").IsChangeOn_Property_Reason = value
            OnPropertyChanged("IsChangeOn_I_Reason")
        End Set
    End Property
    Public Property IsChangeOn_J_Reason As String
        Get
            Return VM_IsChangeDictionary.Item("IPE.MainAxis.Y").IsChangeOn_Property_Reason
        End Get
        Set(value As String)
            VM_IsChangeDictionary.Item("IPE.MainAxis.Y").IsChangeOn_Property_Reason = value
            OnPropertyChanged("IsChangeOn_J_Reason")
        End Set
    End Property
    ''' <summary>
    ''' The K reason is stored on the "IPE.MainAxis.Z" entry alongside IsChangeOn_K.
    ''' </summary>
    Public Property IsChangeOn_K_Reason As String
        Get
            Return VM_IsChangeDictionary.Item("IPE.MainAxis.Z").IsChangeOn_Property_Reason
        End Get
        Set(value As String)
            VM_IsChangeDictionary.Item("IPE.MainAxis.Z").IsChangeOn_Property_Reason = value
            OnPropertyChanged("IsChangeOn_K_Reason")
        End Set
    End Property

    ''' <summary>
    ''' I1, J1 and K1 are backed by the AdditionalAxis entries 1, 2 and 3, in that order.
    ''' </summary>
    Public Property IsChangeOn_I1 As Boolean
        Get
            ' I1 reads "IPE.AdditionalAxis.1". The numbers in these keys run 1 to 3, while the
            ' property names reuse the letters I, J and K with a trailing 1.
            Return VM_IsChangeDictionary.Item("IPE.AdditionalAxis.1").IsChangeOn_Property
        End Get
        Set(value As Boolean)
            ' Writes entry 1 only. The MainAxis entry behind IsChangeOn_I is not touched.
            VM_IsChangeDictionary.Item("IPE.AdditionalAxis.1").IsChangeOn_Property = value
            OnPropertyChanged("IsChangeOn_I1")

            If value = True Then
                IsChangeOn_AnyProperty = True
            End If

        End Set
    End Property
    ''' <summary>
    ''' J1 maps to "IPE.AdditionalAxis.2". The key number follows the letter's position, not the
    ''' suffix 1 in the name.
    ''' </summary>
    Public Property IsChangeOn_J1 As Boolean
        Get
            Return VM_IsChangeDictionary.Item("IPE.AdditionalAxis.2").IsChangeOn_Property
        End Get
        Set(value As Boolean)
            VM_IsChangeDictionary.Item("IPE.AdditionalAxis.2").IsChangeOn_Property = value
            OnPropertyChanged("IsChangeOn_J1")

            If value = True Then
                IsChangeOn_AnyProperty = True
            End If

        End Set
    End Property
    ''' <summary>
    ''' K1 maps to "IPE.AdditionalAxis.3". An import with only AdditionalAxis 1 and 2 leaves this
    ''' property throwing.
    ''' </summary>
    Public Property IsChangeOn_K1 As Boolean
        Get
            Return VM_IsChangeDictionary.Item("IPE.AdditionalAxis.3").IsChangeOn_Property
        End Get
        Set(value As Boolean)
            VM_IsChangeDictionary.Item("IPE.AdditionalAxis.3").IsChangeOn_Property = value
            OnPropertyChanged("IsChangeOn_K1")

            If value = True Then
                IsChangeOn_AnyProperty = True
            End If

        End Set
    End Property

    ''' <summary>
    ''' The I1 reason shares "IPE.AdditionalAxis.1" with IsChangeOn_I1.
    ''' </summary>
    Public Property IsChangeOn_I1_Reason As String
        Get
            Return VM_IsChangeDictionary.Item("IPE.AdditionalAxis.1").IsChangeOn_Property_Reason
        End Get
        Set(value As String)
            ' Notifies only its own name. Writing a reason never raises IsChangeOn_AnyProperty,
            ' even when the text is non-empty.
            VM_IsChangeDictionary.Item("IPE.AdditionalAxis.1").IsChangeOn_Property_Reason = value
            OnPropertyChanged("IsChangeOn_I1_Reason")
        End Set
    End Property
    Public Property IsChangeOn_J1_Reason As String
        Get
            Return VM_IsChangeDictionary.Item("IPE.AdditionalAxis.2").IsChangeOn_Property_Reason
        End Get
        Set(value As String)
            VM_IsChangeDictionary.Item("IPE.AdditionalAxis.2").IsChangeOn_Property_Reason = value
            OnPropertyChanged("IsChangeOn_J1_Reason")
        End Set
    End Property
    ''' <summary>
    ''' The K1 reason uses "IPE.AdditionalAxis.3", the same entry as IsChangeOn_K1.
    ''' </summary>
    Public Property IsChangeOn_K1_Reason As String
        Get
            Return VM_IsChangeDictionary.Item("IPE.AdditionalAxis.3").IsChangeOn_Property_Reason
        End Get
        Set(value As String)
            VM_IsChangeDictionary.Item("IPE.AdditionalAxis.3").IsChangeOn_Property_Reason = value
            OnPropertyChanged("IsChangeOn_K1_Reason")
        End Set
    End Property

    ''' <summary>
    ''' The comment text has a single flag and reason pair, backed by the "IPE.Comment.Text" entry.
    ''' </summary>
    Public Property IsChangeOn_Comment As Boolean
        Get
            ' This property depends on one key only. It throws only when "IPE.Comment.Text" was
            ' not imported, however many axes or characteristics were.
            Return VM_IsChangeDictionary.Item("IPE.Comment.Text").IsChangeOn_Property
        End Get
        Set(value As Boolean)
            ' Setting True counts toward the summary exactly like a coordinate or tolerance change
            ' does.
            VM_IsChangeDictionary.Item("IPE.Comment.Text").IsChangeOn_Property = value
            OnPropertyChanged("IsChangeOn_Comment")

            If value = True Then
                IsChangeOn_AnyProperty = True
            End If

        End Set
    End Property
    ''' <summary>
    ''' Like the other reasons, this neither reads nor sets IsChangeOn_Comment.
    ''' </summary>
    Public Property IsChangeOn_Comment_Reason As String
        Get
            Return VM_IsChangeDictionary.Item("IPE.Comment.Text").IsChangeOn_Property_Reason
        End Get
        Set(value As String)
            ' Notification uses "IsChangeOn_Comment_Reason". Renaming the property without
            ' changing this literal stops bound views from refreshing it.
            VM_IsChangeDictionary.Item("IPE.Comment.Text").IsChangeOn_Property_Reason = value
            OnPropertyChanged("IsChangeOn_Comment_Reason")
        End Set
    End Property

#Region "Characteristic"
    ''' <summary>
    ''' There are seven fixed characteristic slots. If an import has fewer characteristic keys,
    ''' reading or writing the unused numbers throws.
    ''' </summary>
    Public Property IsChangeOn_1 As Boolean
        Get
            ' Slot 1 reads "IPE.Characteristic.1". For example, an import with characteristic keys
            ' 1 to 4 makes IsChangeOn_1 to IsChangeOn_4 usable, and IsChangeOn_5 to IsChangeOn_7
            ' throw.
            Return VM_IsChangeDictionary.Item("IPE.Characteristic.1").IsChangeOn_Property
        End Get
        Set(value As Boolean)
            ' The slot number in the property name and in the key must match. Notification uses
            ' "IsChangeOn_1".
            VM_IsChangeDictionary.Item("IPE.Characteristic.1").IsChangeOn_Property = value
            OnPropertyChanged("IsChangeOn_1")

            If value = True Then
                IsChangeOn_AnyProperty = True
            End If

        End Set
    End Property
    ''' <summary>
    ''' Slot 2 uses key "IPE.Characteristic.2" and is notified as "IsChangeOn_2".
    ''' </summary>
    Public Property IsChangeOn_2 As Boolean
        Get
            Return VM_IsChangeDictionary.Item("IPE.Characteristic.2").IsChangeOn_Property
        End Get
        Set(value As Boolean)
            VM_IsChangeDictionary.Item("IPE.Characteristic.2").IsChangeOn_Property = value
            OnPropertyChanged("IsChangeOn_2")

            If value = True Then
                IsChangeOn_AnyProperty = True
            End If

        End Set
    End Property
    ''' <summary>
    ''' Slot 3 uses key "IPE.Characteristic.3" and is notified as "IsChangeOn_3".
    ''' </summary>
    Public Property IsChangeOn_3 As Boolean
        Get
            Return VM_IsChangeDictionary.Item("IPE.Characteristic.3").IsChangeOn_Property
        End Get
        Set(value As Boolean)
            VM_IsChangeDictionary.Item("IPE.Characteristic.3").IsChangeOn_Property = value
            OnPropertyChanged("IsChangeOn_3")

            If value = True Then
                IsChangeOn_AnyProperty = True
            End If

        End Set
    End Property
    ''' <summary>
    ''' Slot 4 uses key "IPE.Characteristic.4". A True value here raises the summary just as slots 1
    ''' to 3 do.
    ''' </summary>
    Public Property IsChangeOn_4 As Boolean
        Get
            Return VM_IsChangeDictionary.Item("IPE.Characteristic.4").IsChangeOn_Property
        End Get
        Set(value As Boolean)
            VM_IsChangeDictionary.Item("IPE.Characteristic.4").IsChangeOn_Property = value
            OnPropertyChanged("IsChangeOn_4")

            If value = True Then
                IsChangeOn_AnyProperty = True
            End If

        End Set
    End Property
    ''' <summary>
    ''' Slot 5 uses key "IPE.Characteristic.5" and shares its entry with IsChangeOn_5_Reason.
    ''' </summary>
    Public Property IsChangeOn_5 As Boolean
        Get
            Return VM_IsChangeDictionary.Item("IPE.Characteristic.5").IsChangeOn_Property
        End Get
        Set(value As Boolean)
            VM_IsChangeDictionary.Item("IPE.Characteristic.5").IsChangeOn_Property = value
            OnPropertyChanged("IsChangeOn_5")

            If value = True Then
                IsChangeOn_AnyProperty = True
            End If

        End Set
    End Property
    ''' <summary>
    ''' Slot 6 uses key "IPE.Characteristic.6" and is notified as "IsChangeOn_6".
    ''' </summary>
    Public Property IsChangeOn_6 As Boolean
        Get
            Return VM_IsChangeDictionary.Item("IPE.Characteristic.6").IsChangeOn_Property
        End Get
        Set(value As Boolean)
            VM_IsChangeDictionary.Item("IPE.Characteristic.6").IsChangeOn_Property = value
            OnPropertyChanged("IsChangeOn_6")

            If value = True Then
                IsChangeOn_AnyProperty = True
            End If

        End Set
    End Property
    ''' <summary>
    ''' Slot 7 is the last named slot. An imported "IPE.Characteristic.8" would still get an entry
    ''' in the constructor, but only VM_IsChangeDictionary can reach it.
    ''' </summary>
    Public Property IsChangeOn_7 As Boolean
        Get
            Return VM_IsChangeDictionary.Item("IPE.Characteristic.7").IsChangeOn_Property
        End Get
        Set(value As Boolean)
            VM_IsChangeDictionary.Item("IPE.Characteristic.7").IsChangeOn_Property = value
            OnPropertyChanged("IsChangeOn_7")

            If value = True Then
                IsChangeOn_AnyProperty = True
            End If

        End Set
    End Property


    ''' <summary>
    ''' The slot 1 reason shares the "IPE.Characteristic.1" entry with IsChangeOn_1. The seven
    ''' reason properties below mirror the seven flags one to one.
    ''' </summary>
    Public Property IsChangeOn_1_Reason As String
        Get
            Return VM_IsChangeDictionary.Item("IPE.Characteristic.1").IsChangeOn_Property_Reason
        End Get
        Set(value As String)
            ' Stores the text without changing IsChangeOn_1 or the summary.
            VM_IsChangeDictionary.Item("IPE.Characteristic.1").IsChangeOn_Property_Reason = value
            OnPropertyChanged("IsChangeOn_1_Reason")
        End Set
    End Property
    Public Property IsChangeOn_2_Reason As String
        Get
            Return VM_IsChangeDictionary.Item("IPE.Characteristic.2").IsChangeOn_Property_Reason
        End Get
        Set(value As String)
            VM_IsChangeDictionary.Item("IPE.Characteristic.2").IsChangeOn_Property_Reason = value
            OnPropertyChanged("IsChangeOn_2_Reason")
        End Set
    End Property
    Public Property IsChangeOn_3_Reason As String
        Get
            Return VM_IsChangeDictionary.Item("IPE.Characteristic.3").IsChangeOn_Property_Reason
        End Get
        Set(value As String)
            VM_IsChangeDictionary.Item("IPE.Characteristic.3").IsChangeOn_Property_Reason = value
            OnPropertyChanged("IsChangeOn_3_Reason")
        End Set
    End Property
    Public Property IsChangeOn_4_Reason As String
        Get
            Return VM_IsChangeDictionary.Item("IPE.Characteristic.4").IsChangeOn_Property_Reason
        End Get
        Set(value As String)
            VM_IsChangeDictionary.Item("IPE.Characteristic.4").IsChangeOn_Property_Reason = value
            OnPropertyChanged("IsChangeOn_4_Reason")
        End Set
    End Property
    Public Property IsChangeOn_5_Reason As String
        Get
            Return VM_IsChangeDictionary.Item("IPE.Characteristic.5").IsChangeOn_Property_Reason
        End Get
        Set(value As String)
            VM_IsChangeDictionary.Item("IPE.Characteristic.5").IsChangeOn_Property_Reason = value
            OnPropertyChanged("IsChangeOn_5_Reason")
        End Set
    End Property
    Public Property IsChangeOn_6_Reason As String
        Get
            Return VM_IsChangeDictionary.Item("IPE.Characteristic.6").IsChangeOn_Property_Reason
        End Get
        Set(value As String)
            VM_IsChangeDictionary.Item("IPE.Characteristic.6").IsChangeOn_Property_Reason = value
            OnPropertyChanged("IsChangeOn_6_Reason")
        End Set
    End Property
    ''' <summary>
    ''' Like IsChangeOn_7, the slot 7 reason throws if the import stopped before
    ''' "IPE.Characteristic.7".
    ''' </summary>
    Public Property IsChangeOn_7_Reason As String
        Get
            Return VM_IsChangeDictionary.Item("IPE.Characteristic.7").IsChangeOn_Property_Reason
        End Get
        Set(value As String)
            VM_IsChangeDictionary.Item("IPE.Characteristic.7").IsChangeOn_Property_Reason = value
            OnPropertyChanged("IsChangeOn_7_Reason")
        End Set
    End Property

#End Region

#Region "Tolerance"

#Region "XYZ Axis"
    ''' <summary>
    ''' Each axis keeps separate lower and upper limit entries. Changing one limit never marks the
    ''' other one.
    ''' </summary>
    Public Property IsChangeOn_X_LoTol As Boolean
        Get
            ' The lower X limit reads "TolAxisPosX.LowerToleranceValue". Tolerance keys carry no
            ' "IPE." prefix: the axis sits in the first part and the limit in the second.
            Return VM_IsChangeDictionary.Item("TolAxisPosX.LowerToleranceValue").IsChangeOn_Property
        End Get
        Set(value As Boolean)
            ' Writes only the lower-limit entry. IsChangeOn_X for the origin value and
            ' IsChangeOn_X_UpTol keep their values.
            VM_IsChangeDictionary.Item("TolAxisPosX.LowerToleranceValue").IsChangeOn_Property = value
            OnPropertyChanged("IsChangeOn_X_LoTol")
            ' Tolerance flags feed the same summary as coordinate flags, so changing only a
            ' tolerance still sets IsChangeOn_AnyProperty.
            If value = True Then
                IsChangeOn_AnyProperty = True
            End If

        End Set
    End Property
    ''' <summary>
    ''' The upper X limit uses key "TolAxisPosX.UpperToleranceValue" and is notified as
    ''' "IsChangeOn_X_UpTol".
    ''' </summary>
    Public Property IsChangeOn_X_UpTol As Boolean
        Get
            Return VM_IsChangeDictionary.Item("TolAxisPosX.UpperToleranceValue").IsChangeOn_Property
        End Get
        Set(value As Boolean)
            VM_IsChangeDictionary.Item("TolAxisPosX.UpperToleranceValue").IsChangeOn_Property = value
            OnPropertyChanged("IsChangeOn_X_UpTol")
            If value = True Then
                IsChangeOn_AnyProperty = True
            End If

        End Set
    End Property
    ''' <summary>
    ''' The lower Y limit uses key "TolAxisPosY.LowerToleranceValue" and is notified as
    ''' "IsChangeOn_Y_LoTol".
    ''' </summary>
    Public Property IsChangeOn_Y_LoTol As Boolean
        Get
            Return VM_IsChangeDictionary.Item("TolAxisPosY.LowerToleranceValue").IsChangeOn_Property
        End Get
        Set(value As Boolean)
            VM_IsChangeDictionary.Item("TolAxisPosY.LowerToleranceValue").IsChangeOn_Property = value
            OnPropertyChanged("IsChangeOn_Y_LoTol")
            If value = True Then
                IsChangeOn_AnyProperty = True
            End If

        End Set
    End Property
    ''' <summary>
    ''' The upper Y limit uses key "TolAxisPosY.UpperToleranceValue". It is independent of
    ''' IsChangeOn_Y, which reads the origin entry.
    ''' </summary>
    Public Property IsChangeOn_Y_UpTol As Boolean
        Get
            Return VM_IsChangeDictionary.Item("TolAxisPosY.UpperToleranceValue").IsChangeOn_Property
        End Get
        Set(value As Boolean)
            VM_IsChangeDictionary.Item("TolAxisPosY.UpperToleranceValue").IsChangeOn_Property = value
            OnPropertyChanged("IsChangeOn_Y_UpTol")
            If value = True Then
                IsChangeOn_AnyProperty = True
            End If

        End Set
    End Property
    ''' <summary>
    ''' The lower Z limit uses key "TolAxisPosZ.LowerToleranceValue" and is notified as
    ''' "IsChangeOn_Z_LoTol".
    ''' </summary>
    Public Property IsChangeOn_Z_LoTol As Boolean
        Get
            Return VM_IsChangeDictionary.Item("TolAxisPosZ.LowerToleranceValue").IsChangeOn_Property
        End Get
        Set(value As Boolean)
            VM_IsChangeDictionary.Item("TolAxisPosZ.LowerToleranceValue").IsChangeOn_Property = value
            OnPropertyChanged("IsChangeOn_Z_LoTol")
            If value = True Then
                IsChangeOn_AnyProperty = True
            End If

        End Set
    End Property
    ''' <summary>
    ''' This is the last of the six axis limit flags: three axes, each with a lower and an upper
    ''' limit. It uses "TolAxisPosZ.UpperToleranceValue".
    ''' </summary>
    Public Property IsChangeOn_Z_UpTol As Boolean
        Get
            Return VM_IsChangeDictionary.Item("TolAxisPosZ.UpperToleranceValue").IsChangeOn_Property
        End Get
        Set(value As Boolean)
            VM_IsChangeDictionary.Item("TolAxisPosZ.UpperToleranceValue").IsChangeOn_Property = value
            OnPropertyChanged("IsChangeOn_Z_UpTol")
            If value = True Then
                IsChangeOn_AnyProperty = True
            End If

        End Set
    End Property

    ''' <summary>
    ''' The reason for the X lower limit shares its entry with IsChangeOn_X_LoTol, not with
    ''' IsChangeOn_X_Reason.
    ''' </summary>
    Public Property IsChangeOn_X_LoTol_Reason As String
        Get
            Return VM_IsChangeDictionary.Item("TolAxisPosX.LowerToleranceValue").IsChangeOn_Property_Reason
        End Get
        Set(value As String)
            ' Notifies only "IsChangeOn_X_LoTol_Reason". Neither the limit flag nor the summary
            ' changes.
            VM_IsChangeDictionary.Item("TolAxisPosX.LowerToleranceValue").IsChangeOn_Property_Reason = value
            OnPropertyChanged("IsChangeOn_X_LoTol_Reason")
        End Set
    End Property
    Public Property IsChangeOn_X_UpTol_Reason As String
        Get
            Return VM_IsChangeDictionary.Item("TolAxisPosX.UpperToleranceValue").IsChangeOn_Property_Reason
        End Get
        Set(value As String)
            VM_IsChangeDictionary.Item("TolAxisPosX.UpperToleranceValue").IsChangeOn_Property_Reason = value
            OnPropertyChanged("IsChangeOn_X_UpTol_Reason")
        End Set
    End Property
    Public Property IsChangeOn_Y_LoTol_Reason As String
        Get
            Return VM_IsChangeDictionary.Item("TolAxisPosY.LowerToleranceValue").IsChangeOn_Property_Reason
        End Get
        Set(value As String)
            VM_IsChangeDictionary.Item("TolAxisPosY.LowerToleranceValue").IsChangeOn_Property_Reason = value
            OnPropertyChanged("IsChangeOn_Y_LoTol_Reason")
        End Set
    End Property
    Public Property IsChangeOn_Y_UpTol_Reason As String
        Get
            Return VM_IsChangeDictionary.Item("TolAxisPosY.UpperToleranceValue").IsChangeOn_Property_Reason
        End Get
        Set(value As String)
            VM_IsChangeDictionary.Item("TolAxisPosY.UpperToleranceValue").IsChangeOn_Property_Reason = value
            OnPropertyChanged("IsChangeOn_Y_UpTol_Reason")
        End Set
    End Property
    Public Property IsChangeOn_Z_LoTol_Reason As String
        Get
            Return VM_IsChangeDictionary.Item("TolAxisPosZ.LowerToleranceValue").IsChangeOn_Property_Reason
        End Get
        Set(value As String)
            VM_IsChangeDictionary.Item("TolAxisPosZ.LowerToleranceValue").IsChangeOn_Property_Reason = value
            OnPropertyChanged("IsChangeOn_Z_LoTol_Reason")
        End Set
    End Property
    ''' <summary>
    ''' The Z upper limit reason uses "TolAxisPosZ.UpperToleranceValue", the same entry as
    ''' IsChangeOn_Z_UpTol.
    ''' </summary>
    Public Property IsChangeOn_Z_UpTol_Reason As String
        Get
            Return VM_IsChangeDictionary.Item("TolAxisPosZ.UpperToleranceValue").IsChangeOn_Property_Reason
        End Get
        Set(value As String)
            VM_IsChangeDictionary.Item("TolAxisPosZ.UpperToleranceValue").IsChangeOn_Property_Reason = value
            OnPropertyChanged("IsChangeOn_Z_UpTol_Reason")
        End Set
    End Property

#End Region


    ''' <summary>
    ''' Characteristic tolerances use the keys TolCharacteristic1 to TolCharacteristic7. They are
    ''' numbered in step with IsChangeOn_1 to IsChangeOn_7.
    ''' </summary>
    Public Property IsChangeOn_1_LoTol As Boolean
        Get
            ' The lower limit of characteristic 1 reads "TolCharacteristic1.LowerToleranceValue".
            ' Unlike "IPE.Characteristic.1", this key puts the number directly after the word,
            ' with no dot.
            Return VM_IsChangeDictionary.Item("TolCharacteristic1.LowerToleranceValue").IsChangeOn_Property
        End Get
        Set(value As Boolean)
            ' Writing here does not touch IsChangeOn_1. A characteristic's value and its two
            ' limits are three separate entries.
            VM_IsChangeDictionary.Item("TolCharacteristic1.LowerToleranceValue").IsChangeOn_Property = value
            OnPropertyChanged("IsChangeOn_1_LoTol")
            If value = True Then
                IsChangeOn_AnyProperty = True
            End If

        End Set
    End Property
    ''' <summary>
    ''' The upper limit of characteristic 1 uses "TolCharacteristic1.UpperToleranceValue" and is
    ''' notified as "IsChangeOn_1_UpTol".
    ''' </summary>
    Public Property IsChangeOn_1_UpTol As Boolean
        Get
            Return VM_IsChangeDictionary.Item("TolCharacteristic1.UpperToleranceValue").IsChangeOn_Property
        End Get
        Set(value As Boolean)
            VM_IsChangeDictionary.Item("TolCharacteristic1.UpperToleranceValue").IsChangeOn_Property = value
            OnPropertyChanged("IsChangeOn_1_UpTol")
            If value = True Then
                IsChangeOn_AnyProperty = True
            End If

        End Set
    End Property
    ''' <summary>
    ''' The lower limit of characteristic 2 uses "TolCharacteristic2.LowerToleranceValue". The same
    ''' write, notify and summary sequence repeats for each characteristic up to 7.
    ''' </summary>
    Public Property IsChangeOn_2_LoTol As Boolean
        Get
            Return VM_IsChangeDictionary.Item("TolCharacteristic2.LowerToleranceValue").IsChangeOn_Property
        End Get
        Set(value As Boolean)
            VM_IsChangeDictionary.Item("TolCharacteristic2.LowerToleranceValue").IsChangeOn_Property = value
            OnPropertyChanged("IsChangeOn_2_LoTol")
            If value = True Then
                IsChangeOn_AnyProperty = True
            End If

        End Set
    End Property
    Public Property IsChangeOn_2_UpTol As Boolean
        Get
            Return VM_IsChangeDictionary.Item("TolCharacteristic2.UpperToleranceValue").IsChangeOn_Property
        End Get
        Set(value As Boolean)
            VM_IsChangeDictionary.Item("TolCharacteristic2.UpperToleranceValue").IsChangeOn_Property = value
            OnPropertyChanged("IsChangeOn_2_UpTol")
            If value = True Then
                IsChangeOn_AnyProperty = True
            End If

        End Set
    End Property
    ''' <summary>
    ''' The lower limit of characteristic 3 uses "TolCharacteristic3.LowerToleranceValue" and is
    ''' notified as "IsChangeOn_3_LoTol".
    ''' </summary>
    Public Property IsChangeOn_3_LoTol As Boolean
        Get
            Return VM_IsChangeDictionary.Item("TolCharacteristic3.LowerToleranceValue").IsChangeOn_Property
        End Get
        Set(value As Boolean)
            VM_IsChangeDictionary.Item("TolCharacteristic3.LowerToleranceValue").IsChangeOn_Property = value
            OnPropertyChanged("IsChangeOn_3_LoTol")
            If value = True Then
                IsChangeOn_AnyProperty = True
            End If

        End Set
    End Property
    Public Property IsChangeOn_3_UpTol As Boolean
        Get
            Return VM_IsChangeDictionary.Item("TolCharacteristic3.UpperToleranceValue").IsChangeOn_Property
        End Get
        Set(value As Boolean)
            VM_IsChangeDictionary.Item("TolCharacteristic3.UpperToleranceValue").IsChangeOn_Property = value
            OnPropertyChanged("IsChangeOn_3_UpTol")
            If value = True Then
                IsChangeOn_AnyProperty = True
            End If

        End Set
    End Property
    Public Property IsChangeOn_4_LoTol As Boolean
        Get
            Return VM_IsChangeDictionary.Item("TolCharacteristic4.LowerToleranceValue").IsChangeOn_Property
        End Get
        Set(value As Boolean)
            VM_IsChangeDictionary.Item("TolCharacteristic4.LowerToleranceValue").IsChangeOn_Property = value
            OnPropertyChanged("IsChangeOn_4_LoTol")
            If value = True Then
                IsChangeOn_AnyProperty = True
            End If

        End Set
    End Property
    Public Property IsChangeOn_4_UpTol As Boolean
        Get
            Return VM_IsChangeDictionary.Item("TolCharacteristic4.UpperToleranceValue").IsChangeOn_Property
        End Get
        Set(value As Boolean)
            VM_IsChangeDictionary.Item("TolCharacteristic4.UpperToleranceValue").IsChangeOn_Property = value
            OnPropertyChanged("IsChangeOn_4_UpTol")
            If value = True Then
                IsChangeOn_AnyProperty = True
            End If

        End Set
    End Property
    ''' <summary>
    ''' The lower limit of characteristic 5 uses "TolCharacteristic5.LowerToleranceValue" and is
    ''' independent of IsChangeOn_5.
    ''' </summary>
    Public Property IsChangeOn_5_LoTol As Boolean
        Get
            Return VM_IsChangeDictionary.Item("TolCharacteristic5.LowerToleranceValue").IsChangeOn_Property
        End Get
        Set(value As Boolean)
            VM_IsChangeDictionary.Item("TolCharacteristic5.LowerToleranceValue").IsChangeOn_Property = value
            OnPropertyChanged("IsChangeOn_5_LoTol")
            If value = True Then
                IsChangeOn_AnyProperty = True
            End If

        End Set
    End Property
    Public Property IsChangeOn_5_UpTol As Boolean
        Get
            Return VM_IsChangeDictionary.Item("TolCharacteristic5.UpperToleranceValue").IsChangeOn_Property
        End Get
        Set(value As Boolean)
            VM_IsChangeDictionary.Item("TolCharacteristic5.UpperToleranceValue").IsChangeOn_Property = value
            OnPropertyChanged("IsChangeOn_5_UpTol")
            If value = True Then
                IsChangeOn_AnyProperty = True
            End If

        End Set
    End Property
    Public Property IsChangeOn_6_LoTol As Boolean
        Get
            Return VM_IsChangeDictionary.Item("TolCharacteristic6.LowerToleranceValue").IsChangeOn_Property
        End Get
        Set(value As Boolean)
            VM_IsChangeDictionary.Item("TolCharacteristic6.LowerToleranceValue").IsChangeOn_Property = value
            OnPropertyChanged("IsChangeOn_6_LoTol")
            If value = True Then
                IsChangeOn_AnyProperty = True
            End If

        End Set
    End Property
    Public Property IsChangeOn_6_UpTol As Boolean
        Get
            Return VM_IsChangeDictionary.Item("TolCharacteristic6.UpperToleranceValue").IsChangeOn_Property
        End Get
        Set(value As Boolean)
            VM_IsChangeDictionary.Item("TolCharacteristic6.UpperToleranceValue").IsChangeOn_Property = value
            OnPropertyChanged("IsChangeOn_6_UpTol")
            If value = True Then
                IsChangeOn_AnyProperty = True
            End If

        End Set
    End Property
    ''' <summary>
    ''' The lower limit of characteristic 7 uses "TolCharacteristic7.LowerToleranceValue" and is
    ''' notified as "IsChangeOn_7_LoTol".
    ''' </summary>
    Public Property IsChangeOn_7_LoTol As Boolean
        Get
            Return VM_IsChangeDictionary.Item("TolCharacteristic7.LowerToleranceValue").IsChangeOn_Property
        End Get
        Set(value As Boolean)
            VM_IsChangeDictionary.Item("TolCharacteristic7.LowerToleranceValue").IsChangeOn_Property = value
            OnPropertyChanged("IsChangeOn_7_LoTol")
            If value = True Then
                IsChangeOn_AnyProperty = True
            End If

        End Set
    End Property
    ''' <summary>
    ''' This is the last of fourteen characteristic limit flags, seven characteristics with two
    ''' limits each. Each one throws if its own key was not imported, even when the matching
    ''' "IPE.Characteristic" key was.
    ''' </summary>
    Public Property IsChangeOn_7_UpTol As Boolean
        Get
            Return VM_IsChangeDictionary.Item("TolCharacteristic7.UpperToleranceValue").IsChangeOn_Property
        End Get
        Set(value As Boolean)
            VM_IsChangeDictionary.Item("TolCharacteristic7.UpperToleranceValue").IsChangeOn_Property = value
            OnPropertyChanged("IsChangeOn_7_UpTol")
            If value = True Then
                IsChangeOn_AnyProperty = True
            End If

        End Set
    End Property


    ''' <summary>
    ''' The reason for the lower limit of characteristic 1 shares its entry with IsChangeOn_1_LoTol.
    ''' </summary>
    Public Property IsChangeOn_1_LoTol_Reason As String
        Get
            Return VM_IsChangeDictionary.Item("TolCharacteristic1.LowerToleranceValue").IsChangeOn_Property_Reason
        End Get
        Set(value As String)
            ' Stores the text and notifies only "IsChangeOn_1_LoTol_Reason". The limit flag and
            ' the summary are left as they were.
            VM_IsChangeDictionary.Item("TolCharacteristic1.LowerToleranceValue").IsChangeOn_Property_Reason = value
            OnPropertyChanged("IsChangeOn_1_LoTol_Reason")
        End Set
    End Property
    Public Property IsChangeOn_1_UpTol_Reason As String
        Get
            Return VM_IsChangeDictionary.Item("TolCharacteristic1.UpperToleranceValue").IsChangeOn_Property_Reason
        End Get
        Set(value As String)
            VM_IsChangeDictionary.Item("TolCharacteristic1.UpperToleranceValue").IsChangeOn_Property_Reason = value
            OnPropertyChanged("IsChangeOn_1_UpTol_Reason")
        End Set
    End Property
    Public Property IsChangeOn_2_LoTol_Reason As String
        Get
            Return VM_IsChangeDictionary.Item("TolCharacteristic2.LowerToleranceValue").IsChangeOn_Property_Reason
        End Get
        Set(value As String)
            VM_IsChangeDictionary.Item("TolCharacteristic2.LowerToleranceValue").IsChangeOn_Property_Reason = value
            OnPropertyChanged("IsChangeOn_2_LoTol_Reason")
        End Set
    End Property
    Public Property IsChangeOn_2_UpTol_Reason As String
        Get
            Return VM_IsChangeDictionary.Item("TolCharacteristic2.UpperToleranceValue").IsChangeOn_Property_Reason
        End Get
        Set(value As String)
            VM_IsChangeDictionary.Item("TolCharacteristic2.UpperToleranceValue").IsChangeOn_Property_Reason = value
            OnPropertyChanged("IsChangeOn_2_UpTol_Reason")
        End Set
    End Property
    Public Property IsChangeOn_3_LoTol_Reason As String
        Get
            Return VM_IsChangeDictionary.Item("TolCharacteristic3.LowerToleranceValue").IsChangeOn_Property_Reason
        End Get
        Set(value As String)
            VM_IsChangeDictionary.Item("TolCharacteristic3.LowerToleranceValue").IsChangeOn_Property_Reason = value
            OnPropertyChanged("IsChangeOn_3_LoTol_Reason")
        End Set
    End Property
    Public Property IsChangeOn_3_UpTol_Reason As String
        Get
            Return VM_IsChangeDictionary.Item("TolCharacteristic3.UpperToleranceValue").IsChangeOn_Property_Reason
        End Get
        Set(value As String)
            VM_IsChangeDictionary.Item("TolCharacteristic3.UpperToleranceValue").IsChangeOn_Property_Reason = value
            OnPropertyChanged("IsChangeOn_3_UpTol_Reason")
        End Set
    End Property
    Public Property IsChangeOn_4_LoTol_Reason As String
        Get
            Return VM_IsChangeDictionary.Item("TolCharacteristic4.LowerToleranceValue").IsChangeOn_Property_Reason
        End Get
        Set(value As String)
            VM_IsChangeDictionary.Item("TolCharacteristic4.LowerToleranceValue").IsChangeOn_Property_Reason = value
            OnPropertyChanged("IsChangeOn_4_LoTol_Reason")
        End Set
    End Property
    Public Property IsChangeOn_4_UpTol_Reason As String
        Get
            Return VM_IsChangeDictionary.Item("TolCharacteristic4.UpperToleranceValue").IsChangeOn_Property_Reason
        End Get
        Set(value As String)
            VM_IsChangeDictionary.Item("TolCharacteristic4.UpperToleranceValue").IsChangeOn_Property_Reason = value
            OnPropertyChanged("IsChangeOn_4_UpTol_Reason")
        End Set
    End Property
    Public Property IsChangeOn_5_LoTol_Reason As String
        Get
            Return VM_IsChangeDictionary.Item("TolCharacteristic5.LowerToleranceValue").IsChangeOn_Property_Reason
        End Get
        Set(value As String)
            VM_IsChangeDictionary.Item("TolCharacteristic5.LowerToleranceValue").IsChangeOn_Property_Reason = value
            OnPropertyChanged("IsChangeOn_5_LoTol_Reason")
        End Set
    End Property
    Public Property IsChangeOn_5_UpTol_Reason As String
        Get
            Return VM_IsChangeDictionary.Item("TolCharacteristic5.UpperToleranceValue").IsChangeOn_Property_Reason
        End Get
        Set(value As String)
            VM_IsChangeDictionary.Item("TolCharacteristic5.UpperToleranceValue").IsChangeOn_Property_Reason = value
            OnPropertyChanged("IsChangeOn_5_UpTol_Reason")
        End Set
    End Property
    Public Property IsChangeOn_6_LoTol_Reason As String
        Get
            Return VM_IsChangeDictionary.Item("TolCharacteristic6.LowerToleranceValue").IsChangeOn_Property_Reason
        End Get
        Set(value As String)
            VM_IsChangeDictionary.Item("TolCharacteristic6.LowerToleranceValue").IsChangeOn_Property_Reason = value
            OnPropertyChanged("IsChangeOn_6_LoTol_Reason")
        End Set
    End Property
    Public Property IsChangeOn_6_UpTol_Reason As String
        Get
            Return VM_IsChangeDictionary.Item("TolCharacteristic6.UpperToleranceValue").IsChangeOn_Property_Reason
        End Get
        Set(value As String)
            VM_IsChangeDictionary.Item("TolCharacteristic6.UpperToleranceValue").IsChangeOn_Property_Reason = value
            OnPropertyChanged("IsChangeOn_6_UpTol_Reason")
        End Set
    End Property
    Public Property IsChangeOn_7_LoTol_Reason As String
        Get
            Return VM_IsChangeDictionary.Item("TolCharacteristic7.LowerToleranceValue").IsChangeOn_Property_Reason
        End Get
        Set(value As String)
            VM_IsChangeDictionary.Item("TolCharacteristic7.LowerToleranceValue").IsChangeOn_Property_Reason = value
            OnPropertyChanged("IsChangeOn_7_LoTol_Reason")
        End Set
    End Property
    ''' <summary>
    ''' The last characteristic limit reason is stored on "TolCharacteristic7.UpperToleranceValue"
    ''' alongside IsChangeOn_7_UpTol.
    ''' </summary>
    Public Property IsChangeOn_7_UpTol_Reason As String
        Get
            Return VM_IsChangeDictionary.Item("TolCharacteristic7.UpperToleranceValue").IsChangeOn_Property_Reason
        End Get
        Set(value As String)
            VM_IsChangeDictionary.Item("TolCharacteristic7.UpperToleranceValue").IsChangeOn_Property_Reason = value
            OnPropertyChanged("IsChangeOn_7_UpTol_Reason")
        End Set
    End Property


#End Region

#End Region


    ''' <summary>
    ''' Replacing the whole dictionary notifies only "VM_IsChangeDictionary". Bindings to the named
    ''' flag and reason properties are not told, and IsChangeOn_AnyProperty keeps its value. Entries
    ''' changed directly through this dictionary raise no notification from this class either.
    ''' </summary>
    Public Property VM_IsChangeDictionary As Dictionary(Of String, ViewModel_IsChangeOnProperty)
        Get
            ' Returns the dictionary object held in the field itself, so outside code can add,
            ' remove or alter entries. Once a key is removed, its named properties throw from then
            ' on.
            Return _VM_IsChangeDictionary
        End Get
        Set(value As Dictionary(Of String, ViewModel_IsChangeOnProperty))
            ' Nothing is accepted here. After that, every named flag and reason property throws
            ' NullReferenceException on access.
            _VM_IsChangeDictionary = value
            OnPropertyChanged("VM_IsChangeDictionary")
        End Set
    End Property


    ''' <summary>
    ''' Replacing the feature does not rebuild the entries and raises no PropertyChanged. The flags
    ''' keep describing the keys taken at construction.
    ''' </summary>
    Public Property CSVFeature As ClsCSVFeature
        Get
            ' Returns whatever the constructor or the setter below last stored.
            Return _CSVFeature
        End Get
        Set(value As ClsCSVFeature)
            ' This is an assignment only. The existing entries and their keys stay as they were
            ' built from the feature supplied at construction.
            _CSVFeature = value
        End Set
    End Property


#Region "INotifyPropertyChanged Interface"

    ''' <summary>
    ''' WPF bindings subscribe to this event and refresh the property named in its event arguments.
    ''' </summary>
    Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged

    ''' <summary>
    ''' Property names are passed as string literals. A renamed property needs its literal changed
    ''' too, or bound views stop refreshing for it. Override this to intercept every notification
    ''' this class raises.
    ''' </summary>
    Protected Overridable Sub OnPropertyChanged(ByVal propertyName As String)
        ' Raised on the calling thread with Me as sender. When no handler is attached, RaiseEvent
        ' does nothing.
        RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(propertyName))
    End Sub

#End Region

End Class
End Namespace
