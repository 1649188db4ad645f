' Turns the per-axis K-field change data held under VM_LanromexAttributes into flat bindable
' properties of this view model: Boolean change flags and reason texts, named by a K2005, K2006 or
' K2434 field and a tolerance item number. Every accessor walks the same chain of Nothing checks
' before it touches the data. The chain runs through this class's own TolItem_N, then
' VM_LanromexAttributes, its TolItem_N and that item's KFieldsPerAxis entry. If a link is absent,
' the accessor falls back to False or an empty string. Reads come straight from the shared
' IsChangeDetected flag or IsChangeReason list, writes change that object in place, and each
' setter then raises change notification for its own name.
Imports System.Linq
Imports System.Windows

Imports CSVConverter.Common.ComparerHelpers
Imports CSVConverter.Viewmodel.Base
Imports CSVConverter.Viewmodel.Interfaces

Imports CSVToPCDConverter.ViewModel
Imports CSVToPCDConverter_NS.ViewModel.Commands

Imports Common.BasisKlassen.Interfaces
Imports Common.BasisKlassen.LETTER
Imports Common.CommonEnumerations
Imports Common.Helper
Imports Common.ProcessINSFile.ProcessINSFile
Imports Common.WpfCustomControlLib.SearchBox

Imports CommunityToolkit.Mvvm.Input


Namespace ViewModel
Partial Public Class ViewModel_CSVFeature
	Inherits ViewModelBase_Feature
	Implements ISearchableFeature, IViewModel_CSVFeature, Interface_AlignmentStatus, IViewModel_FeatureProperties

#Region "K- Attributes VM Refs"
#Region "Tol-Item 3"
	''' <summary>
	''' Reason text for the K2005 field of tolerance item 3. The model keeps reasons as a list of
	''' separate entries; this property shows them as one string and takes single entries back in.
	''' </summary>
	Public Property IsChangeOn_K2005_TolItem_3_Reason As String
		Get
			' AndAlso evaluates left to right and stops at the first False, so each member is read
			' only after the one before it proved non-Nothing. The ?. on KFieldsPerAxis yields
			' Nothing when that container is missing, so the last test fails instead of throwing.
			' This class's own TolItem_3 must exist as well as the one under
			' VM_LanromexAttributes.
			If TolItem_3 IsNot Nothing AndAlso VM_LanromexAttributes IsNot Nothing _
				AndAlso VM_LanromexAttributes.TolItem_3 IsNot Nothing AndAlso VM_LanromexAttributes.TolItem_3.KFieldsPerAxis?.K2005 IsNot Nothing Then

				' vbCrLf goes only between entries: reasons "a" and "b" give "a" & vbCrLf & "b", a
				' single reason comes back unchanged, and an empty list yields an empty string.
				Return String.Join(vbCrLf, VM_LanromexAttributes.TolItem_3.KFieldsPerAxis.K2005.IsChangeReason)
			Else
				' This fallback equals the result for an existing field with no reasons, so an
				' empty string alone does not tell whether the data is loaded.
				Return String.Empty
			End If

		End Get
		Set(value As String)
			' Same guard as the getter. When it fails, the value is dropped without an error, and
			' the notification below still lets the view read back the empty fallback.
			If TolItem_3 IsNot Nothing AndAlso VM_LanromexAttributes IsNot Nothing _
				AndAlso VM_LanromexAttributes.TolItem_3 IsNot Nothing AndAlso VM_LanromexAttributes.TolItem_3.KFieldsPerAxis?.K2005 IsNot Nothing Then

				' Nothing and the empty string both clear every stored reason. A text of only
				' spaces is not empty under IsNullOrEmpty, so it is stored as an entry.
				If String.IsNullOrEmpty(value) Then
					VM_LanromexAttributes.TolItem_3.KFieldsPerAxis.K2005.IsChangeReason.Clear()

				Else
					' A non-empty value is appended, not substituted. From ["a"], setting "b"
					' gives ["a", "b"] and the getter returns "a" & vbCrLf & "b". To swap the
					' text, set an empty value to clear the list and then set the new one.
					VM_LanromexAttributes.TolItem_3.KFieldsPerAxis.K2005.IsChangeReason.Add(value)
				End If
			End If
			' Raised outside the guard, so listeners are told to re-read even when nothing was
			' stored.
			OnPropertyChanged(NameOf(IsChangeOn_K2005_TolItem_3_Reason))
		End Set
	End Property
#End Region ' Tol-Item 3

#Region "Tol-Item 4"
	''' <summary>
	''' K2005 change flag of tolerance item 4. No copy is kept here, so each read returns what the
	''' shared model object holds now; a change made directly on the model reaches a bound view only
	''' when this property's notification is raised.
	''' </summary>
	Public Property IsChangeOn_K2005_TolItem_4 As Boolean
		Get
			' Only the K2005 entry is tested, so this flag still works when the K2006 or K2434
			' entries of the same item are absent.
			If TolItem_4 IsNot Nothing AndAlso VM_LanromexAttributes IsNot Nothing AndAlso VM_LanromexAttributes.TolItem_4 IsNot Nothing AndAlso VM_LanromexAttributes.TolItem_4.KFieldsPerAxis?.K2005 IsNot Nothing Then
				Return VM_LanromexAttributes.TolItem_4.KFieldsPerAxis.K2005.IsChangeDetected
			Else
				' An existing field whose IsChangeDetected is False returns the same value, so a
				' binding cannot tell the two cases apart.
				Return False
			End If

		End Get
		Set(value As Boolean)
			If TolItem_4 IsNot Nothing AndAlso VM_LanromexAttributes IsNot Nothing AndAlso VM_LanromexAttributes.TolItem_4 IsNot Nothing AndAlso VM_LanromexAttributes.TolItem_4.KFieldsPerAxis?.K2005 IsNot Nothing Then
				' The value goes into the K2005 object reached through VM_LanromexAttributes, not
				' into a field of this class.
				VM_LanromexAttributes.TolItem_4.KFieldsPerAxis.K2005.IsChangeDetected = value
			End If
			' Only this flag's name is announced; the matching _Reason property is not refreshed
			' by a flag change.
			OnPropertyChanged(NameOf(IsChangeOn_K2005_TolItem_4))
		End Set
	End Property

	''' <summary>
	''' Reason text paired with IsChangeOn_K2005_TolItem_4. The flag and the list are stored
	''' separately, so setting one leaves the other as it was.
	''' </summary>
	Public Property IsChangeOn_K2005_TolItem_4_Reason As String
		Get
			If TolItem_4 IsNot Nothing AndAlso VM_LanromexAttributes IsNot Nothing AndAlso VM_LanromexAttributes.TolItem_4 IsNot Nothing AndAlso VM_LanromexAttributes.TolItem_4.KFieldsPerAxis?.K2005 IsNot Nothing Then
				' Three entries "x", "y", "z" produce "x" & vbCrLf & "y" & vbCrLf & "z", with two
				' line breaks in all.
				Return String.Join(vbCrLf, VM_LanromexAttributes.TolItem_4.KFieldsPerAxis.K2005.IsChangeReason)
			Else
				Return String.Empty
			End If

		End Get
		Set(value As String)
			If TolItem_4 IsNot Nothing AndAlso VM_LanromexAttributes IsNot Nothing AndAlso VM_LanromexAttributes.TolItem_4 IsNot Nothing AndAlso VM_LanromexAttributes.TolItem_4.KFieldsPerAxis?.K2005 IsNot Nothing Then
				' Clear empties the whole list, including entries that did not come through this
				' setter.
				If String.IsNullOrEmpty(value) Then
					VM_LanromexAttributes.TolItem_4.KFieldsPerAxis.K2005.IsChangeReason.Clear()

				Else
					' There is no duplicate check: setting "x" twice stores ["x", "x"] and reads
					' back "x" & vbCrLf & "x".
					VM_LanromexAttributes.TolItem_4.KFieldsPerAxis.K2005.IsChangeReason.Add(value)
				End If
			End If
			' Fires after a clear as well, so the view drops the old joined text.
			OnPropertyChanged(NameOf(IsChangeOn_K2005_TolItem_4_Reason))
		End Set
	End Property
#End Region ' Tol-Item 4

#Region "Tol-Item 5"
	''' <summary>
	''' K2005 flag for tolerance item 5. It returns False until VM_LanromexAttributes, its TolItem_5
	''' and the K2005 field all exist.
	''' </summary>
	Public Property IsChangeOn_K2005_TolItem_5 As Boolean
		Get
			' The item number in this guard must match the one used in the return line. A mismatch
			' would test one item and read another, which could throw when the read item is
			' missing.
			If TolItem_5 IsNot Nothing AndAlso VM_LanromexAttributes IsNot Nothing AndAlso VM_LanromexAttributes.TolItem_5 IsNot Nothing AndAlso VM_LanromexAttributes.TolItem_5.KFieldsPerAxis?.K2005 IsNot Nothing Then
				Return VM_LanromexAttributes.TolItem_5.KFieldsPerAxis.K2005.IsChangeDetected
			Else
				Return False
			End If

		End Get
		Set(value As Boolean)
			If TolItem_5 IsNot Nothing AndAlso VM_LanromexAttributes IsNot Nothing AndAlso VM_LanromexAttributes.TolItem_5 IsNot Nothing AndAlso VM_LanromexAttributes.TolItem_5.KFieldsPerAxis?.K2005 IsNot Nothing Then
				' Only IsChangeDetected changes. The reason list of item 5 is untouched, so
				' turning the flag off keeps its reasons.
				VM_LanromexAttributes.TolItem_5.KFieldsPerAxis.K2005.IsChangeDetected = value
			End If
			OnPropertyChanged(NameOf(IsChangeOn_K2005_TolItem_5))
		End Set
	End Property

	''' <summary>
	''' Same join-on-read and append-on-write rules as the item 3 and item 4 reason texts, applied
	''' to the K2005 entry of TolItem_5.
	''' </summary>
	Public Property IsChangeOn_K2005_TolItem_5_Reason As String
		Get
			If TolItem_5 IsNot Nothing AndAlso VM_LanromexAttributes IsNot Nothing AndAlso VM_LanromexAttributes.TolItem_5 IsNot Nothing AndAlso VM_LanromexAttributes.TolItem_5.KFieldsPerAxis?.K2005 IsNot Nothing Then
				Return String.Join(vbCrLf, VM_LanromexAttributes.TolItem_5.KFieldsPerAxis.K2005.IsChangeReason)
			Else
				Return String.Empty
			End If

		End Get
		Set(value As String)
			If TolItem_5 IsNot Nothing AndAlso VM_LanromexAttributes IsNot Nothing AndAlso VM_LanromexAttributes.TolItem_5 IsNot Nothing AndAlso VM_LanromexAttributes.TolItem_5.KFieldsPerAxis?.K2005 IsNot Nothing Then
				' An empty value removes all reasons for this field; this property offers no way
				' to remove a single entry.
				If String.IsNullOrEmpty(value) Then
					VM_LanromexAttributes.TolItem_5.KFieldsPerAxis.K2005.IsChangeReason.Clear()

				Else
					VM_LanromexAttributes.TolItem_5.KFieldsPerAxis.K2005.IsChangeReason.Add(value)
				End If
			End If
			OnPropertyChanged(NameOf(IsChangeOn_K2005_TolItem_5_Reason))
		End Set
	End Property
#End Region ' Tol-Item 5

#End Region ' K- Attributes VM Refs

#Region "K-2006 Attributes VM Refs"
#Region "Tol-Item 1"
	''' <summary>
	''' K2006 flags and reasons follow the same pattern as the K2005 ones, beginning with tolerance
	''' item 1. An item that carries a K2005 entry but no K2006 entry reads False here.
	''' </summary>
	Public Property IsChangeOn_K2006_TolItem_1 As Boolean
		Get
			' When VM_LanromexAttributes is Nothing the second test already fails, so no TolItem_1
			' member is read in that case.
			If TolItem_1 IsNot Nothing AndAlso VM_LanromexAttributes IsNot Nothing AndAlso VM_LanromexAttributes.TolItem_1 IsNot Nothing AndAlso VM_LanromexAttributes.TolItem_1.KFieldsPerAxis?.K2006 IsNot Nothing Then
				Return VM_LanromexAttributes.TolItem_1.KFieldsPerAxis.K2006.IsChangeDetected
			Else
				Return False
			End If

		End Get
		Set(value As Boolean)
			If TolItem_1 IsNot Nothing AndAlso VM_LanromexAttributes IsNot Nothing AndAlso VM_LanromexAttributes.TolItem_1 IsNot Nothing AndAlso VM_LanromexAttributes.TolItem_1.KFieldsPerAxis?.K2006 IsNot Nothing Then
				VM_LanromexAttributes.TolItem_1.KFieldsPerAxis.K2006.IsChangeDetected = value
			End If
			' No equality check comes first, so assigning the value already held still raises a
			' notification.
			OnPropertyChanged(NameOf(IsChangeOn_K2006_TolItem_1))
		End Set
	End Property

	''' <summary>
	''' Reason list of the K2006 entry for tolerance item 1, read as one vbCrLf-joined string.
	''' </summary>
	Public Property IsChangeOn_K2006_TolItem_1_Reason As String
		Get
			If TolItem_1 IsNot Nothing AndAlso VM_LanromexAttributes IsNot Nothing AndAlso VM_LanromexAttributes.TolItem_1 IsNot Nothing AndAlso VM_LanromexAttributes.TolItem_1.KFieldsPerAxis?.K2006 IsNot Nothing Then
				Return String.Join(vbCrLf, VM_LanromexAttributes.TolItem_1.KFieldsPerAxis.K2006.IsChangeReason)
			Else
				Return String.Empty
			End If

		End Get
		Set(value As String)
			If TolItem_1 IsNot Nothing AndAlso VM_LanromexAttributes IsNot Nothing AndAlso VM_LanromexAttributes.TolItem_1 IsNot Nothing AndAlso VM_LanromexAttributes.TolItem_1.KFieldsPerAxis?.K2006 IsNot Nothing Then
				' Nothing clears the list just as an empty string does, so a null value needs no
				' separate handling.
				If String.IsNullOrEmpty(value) Then
					VM_LanromexAttributes.TolItem_1.KFieldsPerAxis.K2006.IsChangeReason.Clear()
				Else
					' Each non-empty assignment adds one entry: after setting "p" then "q" on an
					' empty list, the getter returns "p" & vbCrLf & "q".
					VM_LanromexAttributes.TolItem_1.KFieldsPerAxis.K2006.IsChangeReason.Add(value)
				End If
			End If
			OnPropertyChanged(NameOf(IsChangeOn_K2006_TolItem_1_Reason))
		End Set
	End Property
#End Region ' Tol-Item 1

#Region "Tol-Item 2"
	''' <summary>
	''' K2006 change flag of tolerance item 2. Both this class's TolItem_2 and
	''' VM_LanromexAttributes.TolItem_2 must be set before it reads anything but False.
	''' </summary>
	Public Property IsChangeOn_K2006_TolItem_2 As Boolean
		Get
			If TolItem_2 IsNot Nothing AndAlso VM_LanromexAttributes IsNot Nothing AndAlso VM_LanromexAttributes.TolItem_2 IsNot Nothing AndAlso VM_LanromexAttributes.TolItem_2.KFieldsPerAxis?.K2006 IsNot Nothing Then
				Return VM_LanromexAttributes.TolItem_2.KFieldsPerAxis.K2006.IsChangeDetected
			Else
				Return False
			End If

		End Get
		Set(value As Boolean)
			If TolItem_2 IsNot Nothing AndAlso VM_LanromexAttributes IsNot Nothing AndAlso VM_LanromexAttributes.TolItem_2 IsNot Nothing AndAlso VM_LanromexAttributes.TolItem_2.KFieldsPerAxis?.K2006 IsNot Nothing Then
				' A write made while any link in the guard is missing is lost, and reading
				' afterwards still gives False.
				VM_LanromexAttributes.TolItem_2.KFieldsPerAxis.K2006.IsChangeDetected = value
			End If
			OnPropertyChanged(NameOf(IsChangeOn_K2006_TolItem_2))
		End Set
	End Property

	Public Property IsChangeOn_K2006_TolItem_2_Reason As String
		Get
			If TolItem_2 IsNot Nothing AndAlso VM_LanromexAttributes IsNot Nothing AndAlso VM_LanromexAttributes.TolItem_2 IsNot Nothing AndAlso VM_LanromexAttributes.TolItem_2.KFieldsPerAxis?.K2006 IsNot Nothing Then
				Return String.Join(vbCrLf, VM_LanromexAttributes.TolItem_2.KFieldsPerAxis.K2006.IsChangeReason)
			Else
				Return String.Empty
			End If

		End Get
		Set(value As String)
			If TolItem_2 IsNot Nothing AndAlso VM_LanromexAttributes IsNot Nothing AndAlso VM_LanromexAttributes.TolItem_2 IsNot Nothing AndAlso VM_LanromexAttributes.TolItem_2.KFieldsPerAxis?.K2006 IsNot Nothing Then
				' Setting an empty value wipes all K2006 reasons of item 2 at once, not just the
				' most recent one.
				If String.IsNullOrEmpty(value) Then
					VM_LanromexAttributes.TolItem_2.KFieldsPerAxis.K2006.IsChangeReason.Clear()
				Else
					' Entries accumulate across calls, so the list grows by one for each non-empty
					' assignment.
					VM_LanromexAttributes.TolItem_2.KFieldsPerAxis.K2006.IsChangeReason.Add(value)
				End If
			End If
			OnPropertyChanged(NameOf(IsChangeOn_K2006_TolItem_2_Reason))
		End Set
	End Property
#End Region ' Tol-Item 2

#Region "Tol-Item 3"
	Public Property IsChangeOn_K2006_TolItem_3 As Boolean
		Get
			If TolItem_3 IsNot Nothing AndAlso VM_LanromexAttributes IsNot Nothing AndAlso VM_LanromexAttributes.TolItem_3 IsNot Nothing AndAlso VM_LanromexAttributes.TolItem_3.KFieldsPerAxis?.K2006 IsNot Nothing Then
				Return VM_LanromexAttributes.TolItem_3.KFieldsPerAxis.K2006.IsChangeDetected
			Else
				Return False
			End If

		End Get
		Set(value As Boolean)
			If TolItem_3 IsNot Nothing AndAlso VM_LanromexAttributes IsNot Nothing AndAlso VM_LanromexAttributes.TolItem_3 IsNot Nothing AndAlso VM_LanromexAttributes.TolItem_3.KFieldsPerAxis?.K2006 IsNot Nothing Then
				VM_LanromexAttributes.TolItem_3.KFieldsPerAxis.K2006.IsChangeDetected = value
			End If
			OnPropertyChanged(NameOf(IsChangeOn_K2006_TolItem_3))
		End Set
	End Property

	''' <summary>
	''' Reason text of the K2006 entry for item 3. A field with no reasons and a missing field both
	''' read as an empty string.
	''' </summary>
	Public Property IsChangeOn_K2006_TolItem_3_Reason As String
		Get
			If TolItem_3 IsNot Nothing AndAlso VM_LanromexAttributes IsNot Nothing AndAlso VM_LanromexAttributes.TolItem_3 IsNot Nothing AndAlso VM_LanromexAttributes.TolItem_3.KFieldsPerAxis?.K2006 IsNot Nothing Then
				Return String.Join(vbCrLf, VM_LanromexAttributes.TolItem_3.KFieldsPerAxis.K2006.IsChangeReason)
			Else
				Return String.Empty
			End If

		End Get
		Set(value As String)
			If TolItem_3 IsNot Nothing AndAlso VM_LanromexAttributes IsNot Nothing AndAlso VM_LanromexAttributes.TolItem_3 IsNot Nothing AndAlso VM_LanromexAttributes.TolItem_3.KFieldsPerAxis?.K2006 IsNot Nothing Then
				If String.IsNullOrEmpty(value) Then
					VM_LanromexAttributes.TolItem_3.KFieldsPerAxis.K2006.IsChangeReason.Clear()
				Else
					' Appends: with ["r"] stored, assigning "r" again yields ["r", "r"].
					VM_LanromexAttributes.TolItem_3.KFieldsPerAxis.K2006.IsChangeReason.Add(value)
				End If
			End If
			OnPropertyChanged(NameOf(IsChangeOn_K2006_TolItem_3_Reason))
		End Set
	End Property
#End Region ' Tol-Item 3

#Region "Tol-Item 4"
	Public Property IsChangeOn_K2006_TolItem_4 As Boolean
		Get
			' The guard is rechecked on every read, so the flag becomes readable as soon as both
			' TolItem_4 references and the K2006 entry exist.
			If TolItem_4 IsNot Nothing AndAlso VM_LanromexAttributes IsNot Nothing AndAlso VM_LanromexAttributes.TolItem_4 IsNot Nothing AndAlso VM_LanromexAttributes.TolItem_4.KFieldsPerAxis?.K2006 IsNot Nothing Then
				Return VM_LanromexAttributes.TolItem_4.KFieldsPerAxis.K2006.IsChangeDetected
			Else
				Return False
			End If

		End Get
		Set(value As Boolean)
			If TolItem_4 IsNot Nothing AndAlso VM_LanromexAttributes IsNot Nothing AndAlso VM_LanromexAttributes.TolItem_4 IsNot Nothing AndAlso VM_LanromexAttributes.TolItem_4.KFieldsPerAxis?.K2006 IsNot Nothing Then
				VM_LanromexAttributes.TolItem_4.KFieldsPerAxis.K2006.IsChangeDetected = value
			End If
			OnPropertyChanged(NameOf(IsChangeOn_K2006_TolItem_4))
		End Set
	End Property

	''' <summary>
	''' Reason text of the K2006 entry for item 4. Through the ?. test, the empty-string fallback
	''' also covers a missing KFieldsPerAxis.
	''' </summary>
	Public Property IsChangeOn_K2006_TolItem_4_Reason As String
		Get
			If TolItem_4 IsNot Nothing AndAlso VM_LanromexAttributes IsNot Nothing AndAlso VM_LanromexAttributes.TolItem_4 IsNot Nothing AndAlso VM_LanromexAttributes.TolItem_4.KFieldsPerAxis?.K2006 IsNot Nothing Then
				Return String.Join(vbCrLf, VM_LanromexAttributes.TolItem_4.KFieldsPerAxis.K2006.IsChangeReason)
			Else
				Return String.Empty
			End If

		End Get
		Set(value As String)
			If TolItem_4 IsNot Nothing AndAlso VM_LanromexAttributes IsNot Nothing AndAlso VM_LanromexAttributes.TolItem_4 IsNot Nothing AndAlso VM_LanromexAttributes.TolItem_4.KFieldsPerAxis?.K2006 IsNot Nothing Then
				If String.IsNullOrEmpty(value) Then
					VM_LanromexAttributes.TolItem_4.KFieldsPerAxis.K2006.IsChangeReason.Clear()
				Else
					VM_LanromexAttributes.TolItem_4.KFieldsPerAxis.K2006.IsChangeReason.Add(value)
				End If
			End If
			OnPropertyChanged(NameOf(IsChangeOn_K2006_TolItem_4_Reason))
		End Set
	End Property
#End Region ' Tol-Item 4

#Region "Tol-Item 5"
	Public Property IsChangeOn_K2006_TolItem_5 As Boolean
		Get
			If TolItem_5 IsNot Nothing AndAlso VM_LanromexAttributes IsNot Nothing AndAlso VM_LanromexAttributes.TolItem_5 IsNot Nothing AndAlso VM_LanromexAttributes.TolItem_5.KFieldsPerAxis?.K2006 IsNot Nothing Then
				Return VM_LanromexAttributes.TolItem_5.KFieldsPerAxis.K2006.IsChangeDetected
			Else
				Return False
			End If

		End Get
		Set(value As Boolean)
			If TolItem_5 IsNot Nothing AndAlso VM_LanromexAttributes IsNot Nothing AndAlso VM_LanromexAttributes.TolItem_5 IsNot Nothing AndAlso VM_LanromexAttributes.TolItem_5.KFieldsPerAxis?.K2006 IsNot Nothing Then
				VM_LanromexAttributes.TolItem_5.KFieldsPerAxis.K2006.IsChangeDetected = value
			End If
			OnPropertyChanged(NameOf(IsChangeOn_K2006_TolItem_5))
		End Set
	End Property

	''' <summary>
	''' Reason text of the K2006 entry for item 5. Its setter follows the same rule as the other
	''' reason properties: it clears on an empty value and appends otherwise.
	''' </summary>
	Public Property IsChangeOn_K2006_TolItem_5_Reason As String
		Get
			If TolItem_5 IsNot Nothing AndAlso VM_LanromexAttributes IsNot Nothing AndAlso VM_LanromexAttributes.TolItem_5 IsNot Nothing AndAlso VM_LanromexAttributes.TolItem_5.KFieldsPerAxis?.K2006 IsNot Nothing Then
				Return String.Join(vbCrLf, VM_LanromexAttributes.TolItem_5.KFieldsPerAxis.K2006.IsChangeReason)
			Else
				Return String.Empty
			End If

		End Get
		Set(value As String)
			If TolItem_5 IsNot Nothing AndAlso VM_LanromexAttributes IsNot Nothing AndAlso VM_LanromexAttributes.TolItem_5 IsNot Nothing AndAlso VM_LanromexAttributes.TolItem_5.KFieldsPerAxis?.K2006 IsNot Nothing Then
				' String.IsNullOrEmpty alone chooses between the two branches and nothing trims
				' the value, so " x " is stored with its spaces.
				If String.IsNullOrEmpty(value) Then
					VM_LanromexAttributes.TolItem_5.KFieldsPerAxis.K2006.IsChangeReason.Clear()
				Else
					VM_LanromexAttributes.TolItem_5.KFieldsPerAxis.K2006.IsChangeReason.Add(value)
				End If
			End If
			OnPropertyChanged(NameOf(IsChangeOn_K2006_TolItem_5_Reason))
		End Set
	End Property
#End Region ' Tol-Item 5

#End Region ' K-2006 Attributes VM Refs

#Region "K-2434 Attributes VM Refs"
#Region "Tol-Item 1"
	''' <summary>
	''' K2434 flags and reasons, again per tolerance item, with the guard now testing
	''' KFieldsPerAxis?.K2434.
	''' </summary>
	Public Property IsChangeOn_K2434_TolItem_1 As Boolean
		Get
			' A missing K2434 entry gives False here even when the same item's K2005 or K2006
			' flags are readable.
			If TolItem_1 IsNot Nothing AndAlso VM_LanromexAttributes IsNot Nothing AndAlso VM_LanromexAttributes.TolItem_1 IsNot Nothing AndAlso VM_LanromexAttributes.TolItem_1.KFieldsPerAxis?.K2434 IsNot Nothing Then
				Return VM_LanromexAttributes.TolItem_1.KFieldsPerAxis.K2434.IsChangeDetected
			Else
				Return False
			End If

		End Get
		Set(value As Boolean)
			If TolItem_1 IsNot Nothing AndAlso VM_LanromexAttributes IsNot Nothing AndAlso VM_LanromexAttributes.TolItem_1 IsNot Nothing AndAlso VM_LanromexAttributes.TolItem_1.KFieldsPerAxis?.K2434 IsNot Nothing Then
				VM_LanromexAttributes.TolItem_1.KFieldsPerAxis.K2434.IsChangeDetected = value
			End If
			' Notification names this flag only, so views bound to the K2434 reason of item 1 are
			' not refreshed by it.
			OnPropertyChanged(NameOf(IsChangeOn_K2434_TolItem_1))
		End Set
	End Property
	Public Property IsChangeOn_K2434_TolItem_1_Reason As String
		Get
			If TolItem_1 IsNot Nothing AndAlso VM_LanromexAttributes IsNot Nothing AndAlso VM_LanromexAttributes.TolItem_1 IsNot Nothing AndAlso VM_LanromexAttributes.TolItem_1.KFieldsPerAxis?.K2434 IsNot Nothing Then
				' An empty list and a missing entry both give an empty string; one entry "m" gives
				' "m" with no line break.
				Return String.Join(vbCrLf, VM_LanromexAttributes.TolItem_1.KFieldsPerAxis.K2434.IsChangeReason)
			Else
				Return String.Empty
			End If

		End Get
		Set(value As String)
			If TolItem_1 IsNot Nothing AndAlso VM_LanromexAttributes IsNot Nothing AndAlso VM_LanromexAttributes.TolItem_1 IsNot Nothing AndAlso VM_LanromexAttributes.TolItem_1.KFieldsPerAxis?.K2434 IsNot Nothing Then
				' A cleared list reads back as an empty string, matching what the getter returns
				' when the guard fails.
				If String.IsNullOrEmpty(value) Then
					VM_LanromexAttributes.TolItem_1.KFieldsPerAxis.K2434.IsChangeReason.Clear()
				Else
					' Appends one entry per non-empty assignment.
					VM_LanromexAttributes.TolItem_1.KFieldsPerAxis.K2434.IsChangeReason.Add(value)
				End If
			End If
			OnPropertyChanged(NameOf(IsChangeOn_K2434_TolItem_1_Reason))
		End Set
	End Property
#End Region ' Tol-Item 1

#Region "Tol-Item 2"
	''' <summary>
	''' K2434 change flag of tolerance item 2; this class holds no copy of it.
	''' </summary>
	Public Property IsChangeOn_K2434_TolItem_2 As Boolean
		Get
			If TolItem_2 IsNot Nothing AndAlso VM_LanromexAttributes IsNot Nothing AndAlso VM_LanromexAttributes.TolItem_2 IsNot Nothing AndAlso VM_LanromexAttributes.TolItem_2.KFieldsPerAxis?.K2434 IsNot Nothing Then
				Return VM_LanromexAttributes.TolItem_2.KFieldsPerAxis.K2434.IsChangeDetected
			Else
				Return False
			End If

		End Get
		Set(value As Boolean)
			If TolItem_2 IsNot Nothing AndAlso VM_LanromexAttributes IsNot Nothing AndAlso VM_LanromexAttributes.TolItem_2 IsNot Nothing AndAlso VM_LanromexAttributes.TolItem_2.KFieldsPerAxis?.K2434 IsNot Nothing Then
				' Writes straight to the model object, with no validation or conversion of the
				' Boolean.
				VM_LanromexAttributes.TolItem_2.KFieldsPerAxis.K2434.IsChangeDetected = value
			End If
			OnPropertyChanged(NameOf(IsChangeOn_K2434_TolItem_2))
		End Set
	End Property

	Public Property IsChangeOn_K2434_TolItem_2_Reason As String
		Get
			If TolItem_2 IsNot Nothing AndAlso VM_LanromexAttributes IsNot Nothing AndAlso VM_LanromexAttributes.TolItem_2 IsNot Nothing AndAlso VM_LanromexAttributes.TolItem_2.KFieldsPerAxis?.K2434 IsNot Nothing Then
				Return String.Join(vbCrLf, VM_LanromexAttributes.TolItem_2.KFieldsPerAxis.K2434.IsChangeReason)
			Else
				Return String.Empty
			End If

		End Get
		Set(value As String)
			If TolItem_2 IsNot Nothing AndAlso VM_LanromexAttributes IsNot Nothing AndAlso VM_LanromexAttributes.TolItem_2 IsNot Nothing AndAlso VM_LanromexAttributes.TolItem_2.KFieldsPerAxis?.K2434 IsNot Nothing Then
				' Empty or Nothing clears the list; anything else, including whitespace, is
				' appended.
				If String.IsNullOrEmpty(value) Then
					VM_LanromexAttributes.TolItem_2.KFieldsPerAxis.K2434.IsChangeReason.Clear()
				Else
					VM_LanromexAttributes.TolItem_2.KFieldsPerAxis.K2434.IsChangeReason.Add(value)
				End If
			End If
			OnPropertyChanged(NameOf(IsChangeOn_K2434_TolItem_2_Reason))
		End Set
	End Property
#End Region ' Tol-Item 2

#Region "Tol-Item 3"
	Public Property IsChangeOn_K2434_TolItem_3 As Boolean
		Get
			If TolItem_3 IsNot Nothing AndAlso VM_LanromexAttributes IsNot Nothing AndAlso VM_LanromexAttributes.TolItem_3 IsNot Nothing AndAlso VM_LanromexAttributes.TolItem_3.KFieldsPerAxis?.K2434 IsNot Nothing Then
				Return VM_LanromexAttributes.TolItem_3.KFieldsPerAxis.K2434.IsChangeDetected
			Else
				Return False
			End If

		End Get
		Set(value As Boolean)
			If TolItem_3 IsNot Nothing AndAlso VM_LanromexAttributes IsNot Nothing AndAlso VM_LanromexAttributes.TolItem_3 IsNot Nothing AndAlso VM_LanromexAttributes.TolItem_3.KFieldsPerAxis?.K2434 IsNot Nothing Then
				VM_LanromexAttributes.TolItem_3.KFieldsPerAxis.K2434.IsChangeDetected = value
			End If
			OnPropertyChanged(NameOf(IsChangeOn_K2434_TolItem_3))
		End Set
	End Property

	Public Property IsChangeOn_K2434_TolItem_3_Reason As String
		Get
			If TolItem_3 IsNot Nothing AndAlso VM_LanromexAttributes IsNot Nothing AndAlso VM_LanromexAttributes.TolItem_3 IsNot Nothing AndAlso VM_LanromexAttributes.TolItem_3.KFieldsPerAxis?.K2434 IsNot Nothing Then
				' Joining uses vbCrLf, so a view showing this string displays one reason per line.
				Return String.Join(vbCrLf, VM_LanromexAttributes.TolItem_3.KFieldsPerAxis.K2434.IsChangeReason)
			Else
				Return String.Empty
			End If

		End Get
		Set(value As String)
			If TolItem_3 IsNot Nothing AndAlso VM_LanromexAttributes IsNot Nothing AndAlso VM_LanromexAttributes.TolItem_3 IsNot Nothing AndAlso VM_LanromexAttributes.TolItem_3.KFieldsPerAxis?.K2434 IsNot Nothing Then
				If String.IsNullOrEmpty(value) Then
					VM_LanromexAttributes.TolItem_3.KFieldsPerAxis.K2434.IsChangeReason.Clear()
				Else
					' Setting "t" on a list holding ["s"] gives ["s", "t"], read back as "s" &
					' vbCrLf & "t".
					VM_LanromexAttributes.TolItem_3.KFieldsPerAxis.K2434.IsChangeReason.Add(value)
				End If
			End If
			OnPropertyChanged(NameOf(IsChangeOn_K2434_TolItem_3_Reason))
		End Set
	End Property
#End Region ' Tol-Item 3

#Region "Tol-Item 4"
	''' <summary>
	''' K2434 change flag of tolerance item 4, guarded like the others by both TolItem_4 references
	''' and the K2434 entry.
	''' </summary>
	Public Property IsChangeOn_K2434_TolItem_4 As Boolean
		Get
			If TolItem_4 IsNot Nothing AndAlso VM_LanromexAttributes IsNot Nothing AndAlso VM_LanromexAttributes.TolItem_4 IsNot Nothing AndAlso VM_LanromexAttributes.TolItem_4.KFieldsPerAxis?.K2434 IsNot Nothing Then
				Return VM_LanromexAttributes.TolItem_4.KFieldsPerAxis.K2434.IsChangeDetected
			Else
				Return False
			End If

		End Get
		Set(value As Boolean)
			If TolItem_4 IsNot Nothing AndAlso VM_LanromexAttributes IsNot Nothing AndAlso VM_LanromexAttributes.TolItem_4 IsNot Nothing AndAlso VM_LanromexAttributes.TolItem_4.KFieldsPerAxis?.K2434 IsNot Nothing Then
				' Assignment happens only inside the guard; otherwise the value is dropped.
				VM_LanromexAttributes.TolItem_4.KFieldsPerAxis.K2434.IsChangeDetected = value
			End If
			' Raised whether or not the value was stored, so the view re-reads and shows the
			' model's current state.
			OnPropertyChanged(NameOf(IsChangeOn_K2434_TolItem_4))
		End Set
	End Property

#End Region ' Tol-Item 4

#End Region ' K-2434 Attributes VM Refs

End Class
End Namespace
