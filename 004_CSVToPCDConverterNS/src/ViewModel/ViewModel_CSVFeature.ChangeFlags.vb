' Presents the change flags and change reasons of the wrapped CSV feature (_CSVFeature) as
' bindable properties, one per coordinate, vector, tolerance item and bonus-related value. Boolean
' flags are read straight from the model and written through SetPropertyState by name, except for
' a few that set their own fields and raise IsChangeFeature. Each reason property shows a list of
' reason entries as one string joined with line breaks: a non-empty write appends an entry and an
' empty or null write clears the list. Several setters share the isInternalChange flag, so a
' guarded write made while another guarded setter is running is dropped. Some values are mirrored
' into VM_BMWIppProperties.VM_IsChangeFeature, and the K2005 properties reach through
' VM_LanromexAttributes.
Option Compare Binary
Option Explicit On
Option Strict On
Option Infer Off

Imports CSVConverter.Viewmodel
Imports Common.ProcessINSFile.ProcessINSFile

Imports CSVToPCDConverter_NS.ViewModel
Imports CommunityToolkit.Mvvm.ComponentModel
Imports Common.CommonEnumerations
Imports Common.WpfCustomControlLib.SearchBox

Imports Common.BasisKlassen.Interfaces
Imports Common.PCDInfo.Enumerations
Imports Common.Localization
Imports System.ComponentModel
Imports Common.PCDWrapper
Imports Common.ProcessThePPCommands
Imports Common.WpfCustomControlLib
Imports System.Runtime.InteropServices.JavaScript.JSType
Imports CSVConverter.Common
Imports CSVConverter.DataAccessFromXMLFile
Imports CSVConverter.Viewmodel.Interfaces
Imports Common.MeasuredFeatures.View


Namespace ViewModel

''' <summary>
''' Partial class
''' </summary>
Partial Public Class ViewModel_CSVFeature
    Inherits ViewModelBase_Feature
    Implements Common.WpfCustomControlLib.SearchBox.ISearchableFeature
    Implements IViewModel_CSVFeature
    Implements IViewModel_FeatureProperties
    Implements Common.BasisKlassen.Interfaces.Interface_AlignmentStatus

#Region "Var"

#End Region

#Region "Properties"

    ''' <summary>
    ''' Reason text for the K1 flag, backed by the model's IsChangeOn_K1_Reason list. It is the only
    ''' one of the K1/I2/J2/K2 reason properties that also copies a written reason into
    ''' VM_BMWIppProperties.VM_IsChangeFeature.
    ''' </summary>
    Public Property IsChangeOn_K1_Reason As String
        Get
            ' The list is joined with line breaks, so entries "a" and "b" read back as two lines
            ' and an empty list reads back as an empty string.
            Return String.Join(vbNewLine, _CSVFeature.IsChangeOn_K1_Reason)
        End Get
        Set(value As String)
            ' A write is dropped while any setter guarded by the shared isInternalChange flag is
            ' running, for example a nested write from the mirrored view model. This stops one
            ' change from looping back into the list.
            If isInternalChange Then Exit Property
            isInternalChange = True

            ' Null or empty clears every entry. No write removes a single entry, so replacing a
            ' reason takes an empty write followed by the new text.
            If String.IsNullOrEmpty(value) Then
                Me._CSVFeature.IsChangeOn_K1_Reason.Clear()
            Else
                ' A non-empty write is added as one more entry and never replaces the earlier
                ' ones. Writing "x" to a list holding "a" leaves "a" and "x", which then read back
                ' as two lines.
                Me._CSVFeature.IsChangeOn_K1_Reason.Add(value)
                ' The mirror is updated only when a value is added. Clearing the list here leaves
                ' the mirrored reason as it was.
                If Me.VM_BMWIppProperties IsNot Nothing Then
                    If Me.VM_BMWIppProperties.VM_IsChangeFeature IsNot Nothing Then
                        Me.VM_BMWIppProperties.VM_IsChangeFeature.IsChangeOn_K1_Reason = value
                    End If
                End If
            End If

            ' The flag is reset before the notification is raised, so a handler of that
            ' notification can write a reason again and be heard. The T, Thick, VAR and Rad reason
            ' setters use the opposite order.
            isInternalChange = False
            Me.OnPropertyChanged
        End Set
    End Property

    ''' <summary>
    ''' Same guarded append-or-clear pattern as the K1 reason, backed by the model's I2 list, with
    ''' no mirroring.
    ''' </summary>
    Public Property IsChangeOn_I2_Reason As String
        Get
            Return String.Join(vbNewLine, _CSVFeature.IsChangeOn_I2_Reason)
        End Get
        Set(value As String)
            If isInternalChange Then Exit Property
            isInternalChange = True

            If String.IsNullOrEmpty(value) Then
                Me._CSVFeature.IsChangeOn_I2_Reason.Clear()
            Else
                Me._CSVFeature.IsChangeOn_I2_Reason.Add(value)
            End If

            isInternalChange = False
            Me.OnPropertyChanged
        End Set
    End Property

    ''' <summary>
    ''' Guarded append-or-clear reason for J2. Like I2, it is not mirrored.
    ''' </summary>
    Public Property IsChangeOn_J2_Reason As String
        Get
            Return String.Join(vbNewLine, _CSVFeature.IsChangeOn_J2_Reason)
        End Get
        Set(value As String)
            If isInternalChange Then Exit Property
            isInternalChange = True

            If String.IsNullOrEmpty(value) Then
                Me._CSVFeature.IsChangeOn_J2_Reason.Clear()
            Else
                Me._CSVFeature.IsChangeOn_J2_Reason.Add(value)
            End If

            isInternalChange = False
            Me.OnPropertyChanged
        End Set
    End Property

    ''' <summary>
    ''' Guarded append-or-clear reason for K2. Like I2, it is not mirrored.
    ''' </summary>
    Public Property IsChangeOn_K2_Reason As String
        Get
            Return String.Join(vbNewLine, _CSVFeature.IsChangeOn_K2_Reason)
        End Get
        Set(value As String)
            If isInternalChange Then Exit Property
            isInternalChange = True

            If String.IsNullOrEmpty(value) Then
                Me._CSVFeature.IsChangeOn_K2_Reason.Clear()
            Else
                Me._CSVFeature.IsChangeOn_K2_Reason.Add(value)
            End If

            isInternalChange = False
            Me.OnPropertyChanged
        End Set
    End Property


    ''' <summary>
    ''' Each plain Boolean flag reads its value from the model and hands writes to SetPropertyState,
    ''' passing the property name as text. The text is not checked at compile time, so renaming a
    ''' property means changing the string to match.
    ''' </summary>
    Public Property IsChangeOn_X As Boolean
        Get
            Return Me._CSVFeature.IsChangeOn_X
        End Get
        Set(value As Boolean)
            ' The setter does not touch the model directly and raises no notification itself. Both
            ' are left to SetPropertyState.
            Me.SetPropertyState("IsChangeOn_X", value)
        End Set
    End Property

    Public Property IsChangeOn_Y As Boolean
        Get
            Return Me._CSVFeature.IsChangeOn_Y
        End Get
        Set(value As Boolean)
            Me.SetPropertyState("IsChangeOn_Y", value)
        End Set
    End Property


    Public Property IsChangeOn_Z As Boolean
        Get
            Return Me._CSVFeature.IsChangeOn_Z
        End Get
        Set(value As Boolean)
            Me.SetPropertyState("IsChangeOn_Z", value)
        End Set
    End Property

    Public Property IsChangeOn_I As Boolean
        Get
            Return Me._CSVFeature.IsChangeOn_I
        End Get
        Set(value As Boolean)
            Me.SetPropertyState("IsChangeOn_I", value)
        End Set
    End Property

    Public Property IsChangeOn_J As Boolean
        Get
            Return Me._CSVFeature.IsChangeOn_J
        End Get
        Set(value As Boolean)
            Me.SetPropertyState("IsChangeOn_J", value)
        End Set
    End Property

    Public Property IsChangeOn_K As Boolean
        Get
            Return Me._CSVFeature.IsChangeOn_K
        End Get
        Set(value As Boolean)
            Me.SetPropertyState("IsChangeOn_K", value)
        End Set
    End Property

    ''' <summary>
    ''' I1 through K2 follow the same read-from-model and write-by-name pattern as X, Y and Z.
    ''' </summary>
    Public Property IsChangeOn_I1 As Boolean
        Get
            Return Me._CSVFeature.IsChangeOn_I1
        End Get
        Set(value As Boolean)
            Me.SetPropertyState("IsChangeOn_I1", value)
        End Set
    End Property

    Public Property IsChangeOn_J1 As Boolean
        Get
            Return Me._CSVFeature.IsChangeOn_J1
        End Get
        Set(value As Boolean)
            Me.SetPropertyState("IsChangeOn_J1", value)
        End Set
    End Property

    Public Property IsChangeOn_K1 As Boolean
        Get
            Return Me._CSVFeature.IsChangeOn_K1
        End Get
        Set(value As Boolean)
            Me.SetPropertyState("IsChangeOn_K1", value)
        End Set
    End Property

    Public Property IsChangeOn_I2 As Boolean
        Get
            Return Me._CSVFeature.IsChangeOn_I2
        End Get
        Set(value As Boolean)
            Me.SetPropertyState("IsChangeOn_I2", value)
        End Set
    End Property

    Public Property IsChangeOn_J2 As Boolean
        Get
            Return Me._CSVFeature.IsChangeOn_J2
        End Get
        Set(value As Boolean)
            Me.SetPropertyState("IsChangeOn_J2", value)
        End Set
    End Property

    Public Property IsChangeOn_K2 As Boolean
        Get
            Return Me._CSVFeature.IsChangeOn_K2
        End Get
        Set(value As Boolean)
            Me.SetPropertyState("IsChangeOn_K2", value)
        End Set
    End Property

#Region "UpperTol"

    ''' <summary>
    ''' Upper-tolerance flags for items 1 to 5, each read from the model and written through
    ''' SetPropertyState by name.
    ''' </summary>
    Public Property IsChangeOn_UpTolItem_1 As Boolean
        Get
            Return Me._CSVFeature.IsChangeOn_UpTolItem_1
        End Get
        Set(value As Boolean)
            Me.SetPropertyState("IsChangeOn_UpTolItem_1", value)
        End Set
    End Property

    Public Property IsChangeOn_UpTolItem_2 As Boolean
        Get
            Return Me._CSVFeature.IsChangeOn_UpTolItem_2
        End Get
        Set(value As Boolean)
            Me.SetPropertyState("IsChangeOn_UpTolItem_2", value)
        End Set
    End Property

    Public Property IsChangeOn_UpTolItem_3 As Boolean
        Get
            Return Me._CSVFeature.IsChangeOn_UpTolItem_3
        End Get
        Set(value As Boolean)
            Me.SetPropertyState("IsChangeOn_UpTolItem_3", value)
        End Set
    End Property

    Public Property IsChangeOn_UpTolItem_4 As Boolean
        Get
            Return Me._CSVFeature.IsChangeOn_UpTolItem_4
        End Get
        Set(value As Boolean)
            Me.SetPropertyState("IsChangeOn_UpTolItem_4", value)
        End Set
    End Property

    Public Property IsChangeOn_UpTolItem_5 As Boolean
        Get
            Return Me._CSVFeature.IsChangeOn_UpTolItem_5
        End Get
        Set(value As Boolean)
            Me.SetPropertyState("IsChangeOn_UpTolItem_5", value)
        End Set
    End Property

    ''' <summary>
    ''' Unlike the coordinate reasons, the tolerance-item reason setters use no isInternalChange
    ''' guard and raise no change notification. A bound view therefore does not learn of a write
    ''' made here unless something else raises the notification.
    ''' </summary>
    Public Property IsChangeOn_UpTolItem_1_Reason As String
        Get
            Return String.Join(vbNewLine, _CSVFeature.IsChangeOn_UpTolItem_1_Reason)
        End Get
        Set(value As String)
            ' Null or empty clears the list and leaves at once, so nothing is added.
            If String.IsNullOrEmpty(value) Then
                Me._CSVFeature.IsChangeOn_UpTolItem_1_Reason.Clear()
                Exit Property
            End If
            ' Any other text is appended as a new entry, and earlier entries stay.
            Me._CSVFeature.IsChangeOn_UpTolItem_1_Reason.Add(value)
        End Set
    End Property

    Public Property IsChangeOn_UpTolItem_2_Reason As String
        Get
            Return String.Join(vbNewLine, _CSVFeature.IsChangeOn_UpTolItem_2_Reason)
        End Get
        Set(value As String)
            If String.IsNullOrEmpty(value) Then
                Me._CSVFeature.IsChangeOn_UpTolItem_2_Reason.Clear()
                Exit Property
            End If
            Me._CSVFeature.IsChangeOn_UpTolItem_2_Reason.Add(value)
        End Set
    End Property

    Public Property IsChangeOn_UpTolItem_3_Reason As String
        Get
            Return String.Join(vbNewLine, _CSVFeature.IsChangeOn_UpTolItem_3_Reason)
        End Get
        Set(value As String)
            If String.IsNullOrEmpty(value) Then
                Me._CSVFeature.IsChangeOn_UpTolItem_3_Reason.Clear()
                Exit Property
            End If
            Me._CSVFeature.IsChangeOn_UpTolItem_3_Reason.Add(value)
        End Set
    End Property

    Public Property IsChangeOn_UpTolItem_4_Reason As String
        Get
            Return String.Join(vbNewLine, _CSVFeature.IsChangeOn_UpTolItem_4_Reason)
        End Get
        Set(value As String)
            If String.IsNullOrEmpty(value) Then
                Me._CSVFeature.IsChangeOn_UpTolItem_4_Reason.Clear()
                Exit Property
            End If
            Me._CSVFeature.IsChangeOn_UpTolItem_4_Reason.Add(value)
        End Set
    End Property


    Public Property IsChangeOn_UpTolItem_5_Reason As String
        Get
            Return String.Join(vbNewLine, _CSVFeature.IsChangeOn_UpTolItem_5_Reason)
        End Get
        Set(value As String)
            If String.IsNullOrEmpty(value) Then
                Me._CSVFeature.IsChangeOn_UpTolItem_5_Reason.Clear()
                Exit Property
            End If
            Me._CSVFeature.IsChangeOn_UpTolItem_5_Reason.Add(value)
        End Set
    End Property

#End Region

#Region "LowerTol"

    ''' <summary>
    ''' Lower-tolerance flags for items 1 to 5 mirror the upper-tolerance ones. They read from the
    ''' model and write through SetPropertyState.
    ''' </summary>
    Public Property IsChangeOn_LoTolItem_1 As Boolean
        Get
            Return Me._CSVFeature.IsChangeOn_LoTolItem_1
        End Get
        Set(value As Boolean)
            Me.SetPropertyState("IsChangeOn_LoTolItem_1", value)
        End Set
    End Property

    Public Property IsChangeOn_LoTolItem_2 As Boolean
        Get
            Return Me._CSVFeature.IsChangeOn_LoTolItem_2
        End Get
        Set(value As Boolean)
            Me.SetPropertyState("IsChangeOn_LoTolItem_2", value)
        End Set
    End Property

    Public Property IsChangeOn_LoTolItem_3 As Boolean
        Get
            Return Me._CSVFeature.IsChangeOn_LoTolItem_3
        End Get
        Set(value As Boolean)
            Me.SetPropertyState("IsChangeOn_LoTolItem_3", value)
        End Set
    End Property

    Public Property IsChangeOn_LoTolItem_4 As Boolean
        Get
            Return Me._CSVFeature.IsChangeOn_LoTolItem_4
        End Get
        Set(value As Boolean)
            Me.SetPropertyState("IsChangeOn_LoTolItem_4", value)
        End Set
    End Property

    Public Property IsChangeOn_LoTolItem_5 As Boolean
        Get
            Return Me._CSVFeature.IsChangeOn_LoTolItem_5
        End Get
        Set(value As Boolean)
            Me.SetPropertyState("IsChangeOn_LoTolItem_5", value)
        End Set
    End Property

    ''' <summary>
    ''' Lower-tolerance reasons behave like the upper ones: append or clear, with no guard and no
    ''' notification.
    ''' </summary>
    Public Property IsChangeOn_LoTolItem_1_Reason As String
        Get
            Return String.Join(vbNewLine, _CSVFeature.IsChangeOn_LoTolItem_1_Reason)
        End Get
        Set(value As String)
            If String.IsNullOrEmpty(value) Then
                Me._CSVFeature.IsChangeOn_LoTolItem_1_Reason.Clear()
                Exit Property
            End If
            Me._CSVFeature.IsChangeOn_LoTolItem_1_Reason.Add(value)
        End Set
    End Property

    Public Property IsChangeOn_LoTolItem_2_Reason As String
        Get
            Return String.Join(vbNewLine, _CSVFeature.IsChangeOn_LoTolItem_2_Reason)
        End Get
        Set(value As String)
            If String.IsNullOrEmpty(value) Then
                Me._CSVFeature.IsChangeOn_LoTolItem_2_Reason.Clear()
                Exit Property
            End If
            Me._CSVFeature.IsChangeOn_LoTolItem_2_Reason.Add(value)
        End Set
    End Property

    Public Property IsChangeOn_LoTolItem_3_Reason As String
        Get
            Return String.Join(vbNewLine, _CSVFeature.IsChangeOn_LoTolItem_3_Reason)
        End Get
        Set(value As String)
            If String.IsNullOrEmpty(value) Then
                Me._CSVFeature.IsChangeOn_LoTolItem_3_Reason.Clear()
                Exit Property
            End If
            Me._CSVFeature.IsChangeOn_LoTolItem_3_Reason.Add(value)
        End Set
    End Property

    Public Property IsChangeOn_LoTolItem_4_Reason As String
        Get
            Return String.Join(vbNewLine, _CSVFeature.IsChangeOn_LoTolItem_4_Reason)
        End Get
        Set(value As String)
            If String.IsNullOrEmpty(value) Then
                Me._CSVFeature.IsChangeOn_LoTolItem_4_Reason.Clear()
                Exit Property
            End If
            Me._CSVFeature.IsChangeOn_LoTolItem_4_Reason.Add(value)
        End Set
    End Property

    Public Property IsChangeOn_LoTolItem_5_Reason As String
        Get
            Return String.Join(vbNewLine, _CSVFeature.IsChangeOn_LoTolItem_5_Reason)
        End Get
        Set(value As String)
            If String.IsNullOrEmpty(value) Then
                Me._CSVFeature.IsChangeOn_LoTolItem_5_Reason.Clear()
                Exit Property
            End If
            Me._CSVFeature.IsChangeOn_LoTolItem_5_Reason.Add(value)
        End Set
    End Property

#End Region


    ''' <summary>
    ''' Reason for T1, guarded by isInternalChange. It passes its own name to OnPropertyChanged
    ''' explicitly.
    ''' </summary>
    Public Property IsChangeOn_T1_Reason As String
        Get
            Return String.Join(vbNewLine, Me._CSVFeature.IsChangeOn_T1_Reason)
        End Get
        Set(value As String)
            If isInternalChange Then Exit Property
            isInternalChange = True

            If String.IsNullOrEmpty(value) Then
                Me._CSVFeature.IsChangeOn_T1_Reason.Clear()
            Else
                Me._CSVFeature.IsChangeOn_T1_Reason.Add(value)

            End If

            ' The notification is raised while isInternalChange is still set. Any reason write
            ' made by a handler of this notification, to this or to another guarded reason
            ' property, is dropped.
            Me.OnPropertyChanged("IsChangeOn_T1_Reason")

            ' The guard is cleared only after notifying, so the next ordinary write is accepted
            ' again.
            isInternalChange = False
        End Set
    End Property

    ''' <summary>
    ''' Same order as T1: append or clear, notify, then release the guard.
    ''' </summary>
    Public Property IsChangeOn_T2_Reason As String
        Get
            Return String.Join(vbNewLine, Me._CSVFeature.IsChangeOn_T2_Reason)
        End Get
        Set(value As String)
            If isInternalChange Then Exit Property
            isInternalChange = True

            If String.IsNullOrEmpty(value) Then
                Me._CSVFeature.IsChangeOn_T2_Reason.Clear()
            Else
                Me._CSVFeature.IsChangeOn_T2_Reason.Add(value)

            End If

            Me.OnPropertyChanged("IsChangeOn_T2_Reason")


            isInternalChange = False
        End Set
    End Property


    ''' <summary>
    ''' Same order as T1: append or clear, notify, then release the guard.
    ''' </summary>
    Public Property IsChangeOn_T3_Reason As String
        Get
            Return String.Join(vbNewLine, Me._CSVFeature.IsChangeOn_T3_Reason)
        End Get
        Set(value As String)
            If isInternalChange Then Exit Property
            isInternalChange = True

            If String.IsNullOrEmpty(value) Then
                Me._CSVFeature.IsChangeOn_T3_Reason.Clear()
            Else
                Me._CSVFeature.IsChangeOn_T3_Reason.Add(value)
            End If
            Me.OnPropertyChanged("IsChangeOn_T3_Reason")
            isInternalChange = False
        End Set
    End Property


    ''' <summary>
    ''' T1 to T3 flags are read from the model and written through SetPropertyState by name.
    ''' </summary>
    Public Property IsChangeOn_T1 As Boolean
        Get
            Return Me._CSVFeature.IsChangeOn_T1
        End Get
        Set(value As Boolean)
            Me.SetPropertyState("IsChangeOn_T1", value)
        End Set
    End Property

    Public Property IsChangeOn_T2 As Boolean
        Get
            Return Me._CSVFeature.IsChangeOn_T2
        End Get
        Set(value As Boolean)
            Me.SetPropertyState("IsChangeOn_T2", value)
        End Set
    End Property

    Public Property IsChangeOn_T3 As Boolean
        Get
            Return Me._CSVFeature.IsChangeOn_T3
        End Get
        Set(value As Boolean)
            Me.SetPropertyState("IsChangeOn_T3", value)
        End Set
    End Property


    ''' <summary>
    ''' Guarded reason for Thick, which notifies before releasing the guard, as the T reasons do.
    ''' </summary>
    Public Property IsChangeOn_Thick_Reason As String
        Get
            Return String.Join(vbNewLine, Me._CSVFeature.IsChangeOn_Thick_Reason)
        End Get
        Set(value As String)
            If isInternalChange Then Exit Property
            isInternalChange = True

            If String.IsNullOrEmpty(value) Then
                Me._CSVFeature.IsChangeOn_Thick_Reason.Clear()
            Else
                Me._CSVFeature.IsChangeOn_Thick_Reason.Add(value)
            End If

            Me.OnPropertyChanged("IsChangeOn_Thick_Reason")
            isInternalChange = False
        End Set
    End Property

    ''' <summary>
    ''' Guarded reason for VAR1. A non-empty write is also copied to the mirrored view model's
    ''' IsChangeOn_1_Reason, which carries the numeric name rather than VAR1.
    ''' </summary>
    Public Property IsChangeOn_VAR1_Reason As String
        Get
            Return String.Join(vbNewLine, Me._CSVFeature.IsChangeOn_VAR1_Reason)
        End Get
        Set(value As String)
            If isInternalChange Then Exit Property
            isInternalChange = True

            If String.IsNullOrEmpty(value) Then
                Me._CSVFeature.IsChangeOn_VAR1_Reason.Clear()
            Else
                Me._CSVFeature.IsChangeOn_VAR1_Reason.Add(value)
                If Me.VM_BMWIppProperties IsNot Nothing Then
                    If Me.VM_BMWIppProperties.VM_IsChangeFeature IsNot Nothing Then
                        ' Only the newest text is copied. The mirror receives "x" even when the
                        ' local list already holds earlier entries.
                        Me.VM_BMWIppProperties.VM_IsChangeFeature.IsChangeOn_1_Reason = value
                    End If
                End If
            End If

            Me.OnPropertyChanged("IsChangeOn_VAR1_Reason")
            isInternalChange = False
        End Set
    End Property

    ''' <summary>
    ''' Same as VAR1, but mirrored into IsChangeOn_2_Reason.
    ''' </summary>
    Public Property IsChangeOn_VAR2_Reason As String
        Get
            Return String.Join(vbNewLine, Me._CSVFeature.IsChangeOn_VAR2_Reason)
        End Get
        Set(value As String)
            If isInternalChange Then Exit Property
            isInternalChange = True

            If String.IsNullOrEmpty(value) Then
                Me._CSVFeature.IsChangeOn_VAR2_Reason.Clear()
            Else
                Me._CSVFeature.IsChangeOn_VAR2_Reason.Add(value)
                If Me.VM_BMWIppProperties IsNot Nothing Then
                    If Me.VM_BMWIppProperties.VM_IsChangeFeature IsNot Nothing Then
                        Me.VM_BMWIppProperties.VM_IsChangeFeature.IsChangeOn_2_Reason = value
                    End If
                End If
            End If
            Me.OnPropertyChanged("IsChangeOn_VAR2_Reason")
            isInternalChange = False
        End Set
    End Property


    ''' <summary>
    ''' Guarded reason for Rad, with no mirroring. It notifies before releasing the guard.
    ''' </summary>
    Public Property IsChangeOn_Rad_Reason As String
        Get
            Return String.Join(vbNewLine, Me._CSVFeature.IsChangeOn_Rad_Reason)
        End Get
        Set(value As String)
            If isInternalChange Then Exit Property
            isInternalChange = True

            If String.IsNullOrEmpty(value) Then

                Me._CSVFeature.IsChangeOn_Rad_Reason.Clear()
            Else
                Me._CSVFeature.IsChangeOn_Rad_Reason.Add(value)
            End If
            Me.OnPropertyChanged("IsChangeOn_Rad_Reason")
            isInternalChange = False
        End Set
    End Property


    ''' <summary>
    ''' Held in a field of this view model rather than in the model. Setting it to True also sets
    ''' IsChangeFeature to True.
    ''' </summary>
    Public Property IsChangeOn_Tolerance As Boolean Implements IViewModel_CSVFeature.IsChangeOn_Tolerance
        Get
            Return Me._IsChangeOn_Tolerance
        End Get
        Set(value As Boolean)
            Me._IsChangeOn_Tolerance = value
            ' Only True is passed on. Setting False leaves IsChangeFeature as it was, so clearing
            ' one flag does not clear the overall feature flag.
            If value Then IsChangeFeature = value
            Me.OnPropertyChanged
        End Set
    End Property

    ''' <summary>
    ''' Held in a field of this view model. It has no link to IsChangeFeature and no
    ''' SetPropertyState call.
    ''' </summary>
    Public Property IsChangeOn_KField As Boolean Implements IViewModel_CSVFeature.IsChangeOn_KField
        Get
            Return Me._IsChangeOn_KField
        End Get
        Set(value As Boolean)
            Me._IsChangeOn_KField = value
            Me.OnPropertyChanged
        End Set
    End Property

    ''' <summary>
    ''' The reason list lives in this view model, not in the model. Its setter appends or clears
    ''' without the isInternalChange guard, then notifies.
    ''' </summary>
    Public Property IsChangeOn_KField_Reason As String
        Get
            Return String.Join(vbNewLine, Me._IsChangeOn_KField_Reason)
        End Get
        Set(value As String)

            If String.IsNullOrEmpty(value) Then
                Me._IsChangeOn_KField_Reason.Clear()
            Else
                Me._IsChangeOn_KField_Reason.Add(value)
            End If

            Me.OnPropertyChanged
        End Set
    End Property

#Region "BonusRelated"

    ''' <summary>
    ''' Thick is written through SetPropertyState, while VAR1, VAR2 and Rad below set the model and
    ''' IsChangeFeature themselves.
    ''' </summary>
    Public Property IsChangeOn_Thick As Boolean
        Get
            Return Me._CSVFeature.IsChangeOn_Thick
        End Get
        Set(value As Boolean)
            Me.SetPropertyState("IsChangeOn_Thick", value)
        End Set
    End Property

    ''' <summary>
    ''' Sets the model flag, mirrors it into VM_IsChangeFeature.IsChangeOn_1 and notifies. The
    ''' mirror receives both True and False.
    ''' </summary>
    Public Property IsChangeOn_VAR1 As Boolean
        Get
            Return Me._CSVFeature.IsChangeOn_VAR1
        End Get
        Set(value As Boolean)
            ' A True value raises IsChangeFeature before the model is written. False leaves
            ' IsChangeFeature untouched.
            If value Then IsChangeFeature = value
            Me._CSVFeature.IsChangeOn_VAR1 = value

            ' Either link in the mirror chain may be missing. In that case only the local model is
            ' updated.
            If Me.VM_BMWIppProperties IsNot Nothing Then
                If Me.VM_BMWIppProperties.VM_IsChangeFeature IsNot Nothing Then
                    Me.VM_BMWIppProperties.VM_IsChangeFeature.IsChangeOn_1 = value
                End If
            End If

            Me.OnPropertyChanged
        End Set
    End Property

    ''' <summary>
    ''' Same as VAR1, mirrored into IsChangeOn_2.
    ''' </summary>
    Public Property IsChangeOn_VAR2 As Boolean
        Get
            Return Me._CSVFeature.IsChangeOn_VAR2
        End Get
        Set(value As Boolean)
            If value Then IsChangeFeature = value
            Me._CSVFeature.IsChangeOn_VAR2 = value
            If Me.VM_BMWIppProperties IsNot Nothing Then
                If Me.VM_BMWIppProperties.VM_IsChangeFeature IsNot Nothing Then
                    Me.VM_BMWIppProperties.VM_IsChangeFeature.IsChangeOn_2 = value
                End If
            End If
            Me.OnPropertyChanged
        End Set
    End Property

    ''' <summary>
    ''' Sets the model flag and raises IsChangeFeature on True. It has no mirror.
    ''' </summary>
    Public Property IsChangeOn_Rad As Boolean
        Get
            Return Me._CSVFeature.IsChangeOn_Rad
        End Get
        Set(value As Boolean)
            If value Then IsChangeFeature = value
            Me._CSVFeature.IsChangeOn_Rad = value
            Me.OnPropertyChanged
        End Set
    End Property

    ''' <summary>
    ''' Clearing this flag also clears IsChangeOn_FidesLines_MissingFidesLines. Setting it to True
    ''' leaves the missing-lines flag alone.
    ''' </summary>
    Public Property IsChangeOn_FidesLines As Boolean
        Get
            Return Me._CSVFeature.IsChangeOn_FidesLines
        End Get
        Set(value As Boolean)
            Me._CSVFeature.IsChangeOn_FidesLines = value

            ' Only the False case cascades. A True write cannot set the missing-lines flag.
            If value = False Then
                IsChangeOn_FidesLines_MissingFidesLines = False
            End If

            Me.OnPropertyChanged
        End Set
    End Property

    ''' <summary>
    ''' Derived from VM_BMWIppChanges. Nothing in this class raises a notification for it, so a
    ''' bound view reads it again only when something else triggers that.
    ''' </summary>
    Public ReadOnly Property IsChangeOn_BMWIppFeatureAttributes As Boolean
        Get
            ' Reading VM_BMWIppChanges can create it, so this check may build the changes view
            ' model as a side effect. The result is False when the feature does not qualify.
            If Me.VM_BMWIppChanges Is Nothing Then Return False

            Return Me.VM_BMWIppChanges.IsChangeOn_BMWIppChanges
        End Get
    End Property

    ''' <summary>
    ''' Stored in this view model. It is also cleared by the FidesLines setter when FidesLines
    ''' becomes False.
    ''' </summary>
    Public Property IsChangeOn_FidesLines_MissingFidesLines As Boolean Implements IViewModel_CSVFeature.IsChangeOn_FidesLines_MissingFidesLines
        Get
            Return Me._IsChangeOn_FidesLines_MissingFidesLines
        End Get
        Set(value As Boolean)
            Me._IsChangeOn_FidesLines_MissingFidesLines = value
            Me.OnPropertyChanged
        End Set
    End Property

    ''' <summary>
    ''' Created on first read, and only for a feature imported as BMWCSV whose settings name
    ''' BMW_IPPSublotList as the company. For any other feature it stays Nothing unless it is
    ''' assigned.
    ''' </summary>
    Public Property VM_BMWIppChanges As ViewModel_BMWIppChanges
        Get
            If Me.CSVFeature.ImportType = ENUM_IMPORT_FROM.BMWCSV AndAlso
                CSVFeature.CSVSettings.Firma = ENUM_COMPANIES.BMW_IPPSublotList AndAlso
                Me._VM_BMWIppChanges Is Nothing Then
#Disable Warning IDE0039 ' Verwendung von lokaler Funktion bevorzugen
                ' The current instance is passed to the new changes view model, so that object
                ' refers back to this feature.
                Dim thisFeature As ViewModel_CSVFeature = Me
#Enable Warning IDE0039 ' Verwendung von lokaler Funktion bevorzugen
                Me._VM_BMWIppChanges = New ViewModel_BMWIppChanges(thisFeature)
            End If
            Return Me._VM_BMWIppChanges
        End Get
        Set(value As ViewModel_BMWIppChanges)
            ' An assigned value, Nothing included, is kept. After Nothing is assigned, the next
            ' read builds a new instance again if the feature qualifies.
            Me._VM_BMWIppChanges = value
            Me.OnPropertyChanged
        End Set
    End Property


    ''' <summary>
    ''' Stored in this view model. It is set only from outside and has no link to the other flags
    ''' here.
    ''' </summary>
    Public Property IsChangeOn_BMWIpp_MissingFeatureLabel As Boolean Implements IViewModel_CSVFeature.IsChangeOn_BMWIpp_MissingFeatureLabel
        Get
            Return Me._IsChangeOn_BMWIpp_MissingFeatureLabel
        End Get
        Set(value As Boolean)
            Me._IsChangeOn_BMWIpp_MissingFeatureLabel = value
            Me.OnPropertyChanged
        End Set
    End Property

    ''' <summary>
    ''' Append-or-clear reason kept in the model, with no isInternalChange guard. It notifies after
    ''' each write.
    ''' </summary>
    Public Property IsChangeOn_FidesLines_Reason As String
        Get
            Return String.Join(vbNewLine, Me._CSVFeature.IsChangeOn_FidesLines_Reason)
        End Get
        Set(value As String)

            If String.IsNullOrEmpty(value) Then
                Me._CSVFeature.IsChangeOn_FidesLines_Reason.Clear()
            Else
                Me._CSVFeature.IsChangeOn_FidesLines_Reason.Add(value)
            End If
            Me.OnPropertyChanged
        End Set
    End Property

    ''' <summary>
    ''' The K2005 properties reach through VM_LanromexAttributes. TolItem_1 on this class and TolItem_1
    ''' on VM_LanromexAttributes must both be non-null, and so must KFieldsPerAxis and K2005. Any
    ''' missing link makes the property inert.
    ''' </summary>
    Public Property IsChangeOn_K2005_TolItem_1 As Boolean
        Get
            ' Any missing link yields Nothing, which for Boolean is False, so an unreachable K2005
            ' reads as unchanged.
            If TolItem_1 Is Nothing OrElse
               Me.VM_LanromexAttributes Is Nothing OrElse
               Me.VM_LanromexAttributes.TolItem_1 Is Nothing OrElse
               Me.VM_LanromexAttributes.TolItem_1.KFieldsPerAxis Is Nothing OrElse
               VM_LanromexAttributes.TolItem_1.KFieldsPerAxis.K2005 Is Nothing Then
                Return Nothing
            Else
                ' DirectCast requires K2005 to be an oChangeMangerBase or a derived type. Any
                ' other type throws InvalidCastException instead of returning False.
                Return DirectCast(VM_LanromexAttributes.TolItem_1.KFieldsPerAxis.K2005, oChangeMangerBase).IsChangeDetected
            End If
        End Get
        Set(value As Boolean)
            ' With an incomplete chain the write is ignored. The notification below is still
            ' raised, so a view reads back False.
            If TolItem_1 Is Nothing OrElse
               Me.VM_LanromexAttributes Is Nothing OrElse
               Me.VM_LanromexAttributes.TolItem_1 Is Nothing OrElse
               Me.VM_LanromexAttributes.TolItem_1.KFieldsPerAxis Is Nothing OrElse
               VM_LanromexAttributes.TolItem_1.KFieldsPerAxis.K2005 Is Nothing Then

            Else
                DirectCast(VM_LanromexAttributes.TolItem_1.KFieldsPerAxis.K2005, oChangeMangerBase).IsChangeDetected = value
            End If
            Me.OnPropertyChanged
        End Set
    End Property

    ''' <summary>
    ''' Reason list of the same K2005 object, joined with line breaks. It reads as an empty string
    ''' when the chain is incomplete.
    ''' </summary>
    Public Property IsChangeOn_K2005_TolItem_1_Reason As String
        Get
            If TolItem_1 Is Nothing OrElse
                Me.VM_LanromexAttributes Is Nothing OrElse
                Me.VM_LanromexAttributes.TolItem_1 Is Nothing OrElse
                Me.VM_LanromexAttributes.TolItem_1.KFieldsPerAxis Is Nothing OrElse
                VM_LanromexAttributes.TolItem_1.KFieldsPerAxis.K2005 Is Nothing Then

                Return String.Empty
            Else
                Return String.Join(vbNewLine, DirectCast(Me.VM_LanromexAttributes.TolItem_1.KFieldsPerAxis.K2005, oChangeMangerBase).IsChangeReason)
            End If
        End Get
        Set(value As String)
            If TolItem_1 Is Nothing OrElse
                Me.VM_LanromexAttributes Is Nothing OrElse
                Me.VM_LanromexAttributes.TolItem_1 Is Nothing OrElse
                Me.VM_LanromexAttributes.TolItem_1.KFieldsPerAxis Is Nothing OrElse
                VM_LanromexAttributes.TolItem_1.KFieldsPerAxis.K2005 Is Nothing Then

            Else
                ' Same append-or-clear rule as the other reasons, applied to the K2005 object's
                ' IsChangeReason list. Nothing is written when the chain is incomplete.
                If String.IsNullOrEmpty(value) Then
                    DirectCast(Me.VM_LanromexAttributes.TolItem_1.KFieldsPerAxis.K2005, oChangeMangerBase).IsChangeReason.Clear()
                Else
                    DirectCast(Me.VM_LanromexAttributes.TolItem_1.KFieldsPerAxis.K2005, oChangeMangerBase).IsChangeReason.Add(value)
                End If
            End If
            ' It notifies whether or not the write reached K2005.
            Me.OnPropertyChanged
        End Set
    End Property


    ''' <summary>
    ''' This is the same chain as for TolItem_1, checked against TolItem_2 on both this class and
    ''' VM_LanromexAttributes.
    ''' </summary>
    Public Property IsChangeOn_K2005_TolItem_2 As Boolean
        Get
            If TolItem_2 Is Nothing OrElse
                   Me.VM_LanromexAttributes Is Nothing OrElse
                   Me.VM_LanromexAttributes.TolItem_2 Is Nothing OrElse
                   Me.VM_LanromexAttributes.TolItem_2.KFieldsPerAxis Is Nothing OrElse
                   VM_LanromexAttributes.TolItem_2.KFieldsPerAxis.K2005 Is Nothing Then
                ' Nothing again becomes False for the Boolean result.
                Return Nothing
            Else
                Return DirectCast(VM_LanromexAttributes.TolItem_2.KFieldsPerAxis.K2005, oChangeMangerBase).IsChangeDetected
            End If
        End Get
        Set(value As Boolean)
            If TolItem_2 Is Nothing OrElse
                  Me.VM_LanromexAttributes Is Nothing OrElse
                  Me.VM_LanromexAttributes.TolItem_2 Is Nothing OrElse
                  Me.VM_LanromexAttributes.TolItem_2.KFieldsPerAxis Is Nothing OrElse
                  VM_LanromexAttributes.TolItem_2.KFieldsPerAxis.K2005 Is Nothing Then
            Else
                DirectCast(VM_LanromexAttributes.TolItem_2.KFieldsPerAxis.K2005, oChangeMangerBase).IsChangeDetected = value
            End If
            ' It is raised even when the chain is incomplete and nothing was stored.
            Me.OnPropertyChanged
        End Set
    End Property

    ''' <summary>
    ''' K2005 reason for the second tolerance item. It reads as an empty string and ignores writes
    ''' when the TolItem_2 chain is incomplete.
    ''' </summary>
    Public Property IsChangeOn_K2005_TolItem_2_Reason As String
        Get
            If TolItem_2 Is Nothing OrElse
                Me.VM_LanromexAttributes Is Nothing OrElse
                Me.VM_LanromexAttributes.TolItem_2 Is Nothing OrElse
                Me.VM_LanromexAttributes.TolItem_2.KFieldsPerAxis Is Nothing OrElse
                VM_LanromexAttributes.TolItem_2.KFieldsPerAxis.K2005 Is Nothing Then

                Return String.Empty
            Else
                Return String.Join(vbNewLine, DirectCast(Me.VM_LanromexAttributes.TolItem_2.KFieldsPerAxis.K2005, oChangeMangerBase).IsChangeReason)
            End If

        End Get
        Set(value As String)
            If TolItem_2 Is Nothing OrElse
                Me.VM_LanromexAttributes Is Nothing OrElse
                Me.VM_LanromexAttributes.TolItem_2 Is Nothing OrElse
                Me.VM_LanromexAttributes.TolItem_2.KFieldsPerAxis Is Nothing OrElse
                VM_LanromexAttributes.TolItem_2.KFieldsPerAxis.K2005 Is Nothing Then

            Else
                If String.IsNullOrEmpty(value) Then
                    DirectCast(Me.VM_LanromexAttributes.TolItem_2.KFieldsPerAxis.K2005, oChangeMangerBase).IsChangeReason.Clear()
                Else
                    DirectCast(Me.VM_LanromexAttributes.TolItem_2.KFieldsPerAxis.K2005, oChangeMangerBase).IsChangeReason.Add(value)
                End If
            End If

            Me.OnPropertyChanged
        End Set
    End Property

    ''' <summary>
    ''' Same K2005 chain check, against TolItem_3 on this class and on VM_LanromexAttributes. It
    ''' reads False and ignores writes when any link is missing.
    ''' </summary>
    Public Property IsChangeOn_K2005_TolItem_3 As Boolean
        Get
            If TolItem_3 Is Nothing OrElse
                Me.VM_LanromexAttributes Is Nothing OrElse
                Me.VM_LanromexAttributes.TolItem_3 Is Nothing OrElse
                Me.VM_LanromexAttributes.TolItem_3.KFieldsPerAxis Is Nothing OrElse
                VM_LanromexAttributes.TolItem_3.KFieldsPerAxis.K2005 Is Nothing Then

                ' Nothing becomes False for the Boolean result.
                Return Nothing
            Else
                Return DirectCast(VM_LanromexAttributes.TolItem_3.KFieldsPerAxis.K2005, oChangeMangerBase).IsChangeDetected
            End If
        End Get
        Set(value As Boolean)
            If TolItem_3 Is Nothing OrElse
                Me.VM_LanromexAttributes Is Nothing OrElse
                Me.VM_LanromexAttributes.TolItem_3 Is Nothing OrElse
                Me.VM_LanromexAttributes.TolItem_3.KFieldsPerAxis Is Nothing OrElse
                VM_LanromexAttributes.TolItem_3.KFieldsPerAxis.K2005 Is Nothing Then

            Else
                ' The cast to oChangeMangerBase throws if K2005 is of an unrelated type.
                DirectCast(VM_LanromexAttributes.TolItem_3.KFieldsPerAxis.K2005, oChangeMangerBase).IsChangeDetected = value
            End If
            ' It notifies even when the chain is incomplete.
            Me.OnPropertyChanged
        End Set
    End Property


#End Region


#End Region

End Class

End Namespace
