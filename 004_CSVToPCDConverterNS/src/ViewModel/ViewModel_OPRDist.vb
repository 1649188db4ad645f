' Two view-model classes for binding. ViewModel_OPRDist wraps a ViewModel_CSV_OPR and reads its
' feature data on every access: coordinates are computed by subtracting the I/J/K values from
' X/Y/Z, and text fields are picked by position from the TXT items. It also holds change flags and
' reason texts. Some of these live on the wrapped feature and some on this instance.
' ViewModel_PO_Punkte is a collection that updates IsPOPunktPresent on its owning
' ViewModel_FeaturesAndOperationsInExecutionOrder after each insert, remove and clear. Exceptions
' in constructors and collection changes are shown in a warning message box and not rethrown.
Imports System.ComponentModel
Imports System.Windows
Imports Common.WpfCustomControlLib
Imports CSVConverter
Imports CSVConverter.CommonEnumerations
Imports CSVConverter.Viewmodel
Imports CSVToPCDConverter_NS.ViewModel
Imports CSVToPCDConverter_NS.ViewModel.Wrapper

Namespace ViewModel

	''' <summary>
	''' Binding wrapper around one ViewModel_CSV_OPR, created with one of two parent kinds.
	''' </summary>
	Public Class ViewModel_OPRDist
		Inherits ViewModelBase_TreeView

#Region "Declarations"

		''' <summary>
		''' Each constructor sets only one of the two parent fields, so the other stays Nothing.
		''' </summary>
		Protected i_VM_FeaturesAndOperationsInExecutionOrder As ViewModel_FeaturesAndOperationsInExecutionOrder

		Protected i_VM_VWMPs As ViewModel_ESF

		Protected i_VM_CSVOpr As ViewModel_CSV_OPR

#End Region	 ' Declarations

#Region "Constructor"

		''' <summary>
		''' Keeps the ViewModel_ESF parent, so i_VM_FeaturesAndOperationsInExecutionOrder remains
		''' Nothing for instances built this way.
		''' </summary>
		Public Sub New(ByRef VM_CSVOpr As ViewModel_CSV_OPR, ByRef parent As ViewModel_ESF)
			MyBase.New(Nothing, True)
			Try
				i_VM_VWMPs = parent
				i_VM_CSVOpr = VM_CSVOpr

			Catch ex As Exception
				CustomMessageBox.Show(ex.Message, "Sub New()", MessageBoxButton.OK, MessageBoxImage.Warning)
			End Try
		End Sub

		''' <summary>
		''' Keeps the ViewModel_FeaturesAndOperationsInExecutionOrder parent, so i_VM_VWMPs remains
		''' Nothing for instances built this way.
		''' </summary>
		Public Sub New(ByRef VM_CSVOpr As ViewModel_CSV_OPR, ByRef parent As ViewModel_FeaturesAndOperationsInExecutionOrder)
			MyBase.New(Nothing, True)
			Try
				i_VM_FeaturesAndOperationsInExecutionOrder = parent
				i_VM_CSVOpr = VM_CSVOpr

			Catch ex As Exception
				CustomMessageBox.Show(ex.Message, "Sub New()", MessageBoxButton.OK, MessageBoxImage.Warning)
			End Try
		End Sub

#End Region ' Constructor

#Region "Properties"

		Public ReadOnly Property Image As Windows.Media.Imaging.BitmapSource
			Get
				' Nothing is cached: each getter reads through i_VM_CSVOpr on every call, so a
				' Nothing wrapped object makes the getters throw.
				Return i_VM_CSVOpr.Image
			End Get
		End Property

		Public ReadOnly Property ID As String
			Get
				Return i_VM_CSVOpr.OPR.Name
			End Get
		End Property

		Public ReadOnly Property X As Double
			Get
				Return CDbl(i_VM_CSVOpr.OPR.CSVFeature.X) - CDbl(i_VM_CSVOpr.OPR.CSVFeature.I)
			End Get
		End Property

		Public ReadOnly Property Y As Double
			Get
				Return CDbl(i_VM_CSVOpr.OPR.CSVFeature.Y) - CDbl(i_VM_CSVOpr.OPR.CSVFeature.J)
			End Get
		End Property

		Public ReadOnly Property Z As Double
			Get
				Return CDbl(i_VM_CSVOpr.OPR.CSVFeature.Z) - CDbl(i_VM_CSVOpr.OPR.CSVFeature.K)
			End Get
		End Property

		Public ReadOnly Property D As Double
			Get
				' D is Var1 converted directly, with no offset applied.
				Return CDbl(i_VM_CSVOpr.OPR.CSVFeature.Var1)
			End Get
		End Property

		Public ReadOnly Property T1 As String
			Get
				Dim result As String = String.Empty
				' Returns an empty string when TXT is Nothing or has no items. T2 needs more than
				' one item and T3 more than two, so with two items T1 and T2 are filled and T3 is
				' empty.
				If i_VM_CSVOpr.OPR.CSVFeature.TXT IsNot Nothing AndAlso i_VM_CSVOpr.OPR.CSVFeature.TXT.Items.Count > 0 Then
					result = i_VM_CSVOpr.OPR.CSVFeature.TXT.Items(0)
				End If
				Return result
			End Get
		End Property

		Public ReadOnly Property T2 As String
			Get
				Dim result As String = String.Empty
				If i_VM_CSVOpr.OPR.CSVFeature.TXT IsNot Nothing AndAlso i_VM_CSVOpr.OPR.CSVFeature.TXT.Items.Count > 1 Then
					result = i_VM_CSVOpr.OPR.CSVFeature.TXT.Items(1)
				End If
				Return result
			End Get
		End Property

		Public ReadOnly Property T3 As String
			Get
				Dim result As String = String.Empty
				If i_VM_CSVOpr.OPR.CSVFeature.TXT IsNot Nothing AndAlso i_VM_CSVOpr.OPR.CSVFeature.TXT.Items.Count > 2 Then
					result = i_VM_CSVOpr.OPR.CSVFeature.TXT.Items(2)
				End If
				Return result
			End Get
		End Property


		''' <summary>
		''' Stored on the wrapped view model, so every wrapper around the same object sees the same
		''' value.
		''' </summary>
		Public Property IsChangeFeature() As Boolean
			Get
				Return i_VM_CSVOpr.IsChangeFeature
			End Get
			Set(ByVal Value As Boolean)
				i_VM_CSVOpr.IsChangeFeature = Value
				OnPropertyChanged("IsChangeFeature")
			End Set
		End Property

		Public Property IsChangeOn_ID() As Boolean
			Get
				Return i_VM_CSVOpr.OPR.CSVFeature.IsChangeOn_ID
			End Get
			Set(ByVal Value As Boolean)
				' Turning this flag on also sets IsChangeFeature True. Turning it off leaves
				' IsChangeFeature as it was.
				If Value = True Then
					IsChangeFeature = Value
				End If
				i_VM_CSVOpr.OPR.CSVFeature.IsChangeOn_ID = Value
				OnPropertyChanged("IsChangeOn_ID")
			End Set
		End Property

		Public Property IsChangeOn_ID_Reason As String
			Get
				' Reasons are kept on the feature itself and shown one per line, joined with CRLF.
				Return String.Join(vbCrLf, i_VM_CSVOpr.OPR.CSVFeature.IsChangeOn_ID_Reason)
			End Get
			Set(ByVal value As String)
				' The setter appends rather than replaces, and a null or empty value clears the
				' list. For example, setting "a" and then "b" reads back as "a" CRLF "b", and
				' setting "" then reads back "".
				If String.IsNullOrEmpty(value) = True Then
					i_VM_CSVOpr.OPR.CSVFeature.IsChangeOn_ID_Reason.Clear()
				Else
					i_VM_CSVOpr.OPR.CSVFeature.IsChangeOn_ID_Reason.Add(value)
				End If
				OnPropertyChanged("IsChangeOn_ID_Reason")
			End Set
		End Property


		''' <summary>
		''' Unlike the ID reasons, the T1–T3 reason lists belong to this wrapper instance, so they
		''' are lost when it is discarded.
		''' </summary>
		Dim _IsChangeOn_T1_Reason As New List(Of String)

		Public Property IsChangeOn_T1_Reason As String
			Get
				Return String.Join(vbCrLf, _IsChangeOn_T1_Reason)
			End Get
			Set(ByVal value As String)
				If String.IsNullOrEmpty(value) = True Then
					_IsChangeOn_T1_Reason.Clear()
				Else
					_IsChangeOn_T1_Reason.Add(value)
				End If
				OnPropertyChanged("IsChangeOn_T1_Reason")
			End Set
		End Property
		Dim _IsChangeOn_T2_Reason As New List(Of String)
		Public Property IsChangeOn_T2_Reason As String
			Get
				Return String.Join(vbCrLf, _IsChangeOn_T2_Reason)
			End Get
			Set(ByVal value As String)
				If String.IsNullOrEmpty(value) = True Then
					_IsChangeOn_T2_Reason.Clear()
				Else
					_IsChangeOn_T2_Reason.Add(value)
				End If
				OnPropertyChanged("IsChangeOn_T2_Reason")
			End Set
		End Property
		Dim _IsChangeOn_T3_Reason As New List(Of String)
		Public Property IsChangeOn_T3_Reason As String
			Get
				Return String.Join(vbCrLf, _IsChangeOn_T3_Reason)
			End Get
			Set(ByVal value As String)
				If String.IsNullOrEmpty(value) = True Then
					_IsChangeOn_T3_Reason.Clear()
				Else
					_IsChangeOn_T3_Reason.Add(value)
				End If
				OnPropertyChanged("IsChangeOn_T3_Reason")
			End Set
		End Property

		''' <summary>
		''' Local flags: setting them changes neither IsChangeFeature nor the wrapped feature.
		''' </summary>
		Protected _IsChangeOn_T1 As Boolean
		Protected _IsChangeOn_T2 As Boolean
		Protected _IsChangeOn_T3 As Boolean


		Public Property IsChangeOn_T1 As Boolean
			Get
				Return _IsChangeOn_T1
			End Get
			Set(ByVal value As Boolean)
				_IsChangeOn_T1 = value
				OnPropertyChanged("IsChangeOn_T1")
			End Set
		End Property
		Public Property IsChangeOn_T2 As Boolean
			Get
				Return _IsChangeOn_T2
			End Get
			Set(ByVal value As Boolean)
				_IsChangeOn_T2 = value
				OnPropertyChanged("IsChangeOn_T2")
			End Set
		End Property
		Public Property IsChangeOn_T3 As Boolean
			Get
				Return _IsChangeOn_T3
			End Get
			Set(ByVal value As Boolean)
				_IsChangeOn_T3 = value
				OnPropertyChanged("IsChangeOn_T3")
			End Set
		End Property

		''' <summary>
		''' Like the T flags, the X/Y/Z flags are held only on this instance.
		''' </summary>
		Protected _IsChangeOn_X As Boolean
		Protected _IsChangeOn_Y As Boolean
		Protected _IsChangeOn_Z As Boolean


		Public Property IsChangeOn_X As Boolean
			Get
				Return _IsChangeOn_X
			End Get
			Set(ByVal value As Boolean)
				_IsChangeOn_X = value
				OnPropertyChanged("IsChangeOn_X")
			End Set
		End Property

		Public Property IsChangeOn_Y As Boolean
			Get
				Return _IsChangeOn_Y
			End Get
			Set(ByVal value As Boolean)
				_IsChangeOn_Y = value
				OnPropertyChanged("IsChangeOn_Y")
			End Set
		End Property
		Public Property IsChangeOn_Z As Boolean
			Get
				Return _IsChangeOn_Z
			End Get
			Set(ByVal value As Boolean)
				_IsChangeOn_Z = value
				OnPropertyChanged("IsChangeOn_Z")
			End Set
		End Property


		''' <summary>
		''' Same append-or-clear rule as the other reason properties: a non-empty value is added,
		''' and an empty or null value clears the list.
		''' </summary>
		Dim _IsChangeOn_X_Reason As New List(Of String)
		Public Property IsChangeOn_X_Reason As String
			Get
				Return String.Join(vbCrLf, _IsChangeOn_X_Reason)
			End Get
			Set(ByVal value As String)
				If String.IsNullOrEmpty(value) = True Then
					_IsChangeOn_X_Reason.Clear()
				Else
					_IsChangeOn_X_Reason.Add(value)
				End If
				OnPropertyChanged("IsChangeOn_X_Reason")
			End Set
		End Property
		Dim _IsChangeOn_Y_Reason As New List(Of String)
		Public Property IsChangeOn_Y_Reason As String
			Get
				Return String.Join(vbCrLf, _IsChangeOn_Y_Reason)
			End Get
			Set(ByVal value As String)
				If String.IsNullOrEmpty(value) = True Then
					_IsChangeOn_Y_Reason.Clear()
				Else
					_IsChangeOn_Y_Reason.Add(value)
				End If
				OnPropertyChanged("IsChangeOn_Y_Reason")
			End Set
		End Property
		Dim _IsChangeOn_Z_Reason As New List(Of String)

		Public Property IsChangeOn_Z_Reason As String
			Get
				Return String.Join(vbCrLf, _IsChangeOn_Z_Reason)
			End Get
			Set(ByVal value As String)
				If String.IsNullOrEmpty(value) = True Then
					_IsChangeOn_Z_Reason.Clear()
				Else
					_IsChangeOn_Z_Reason.Add(value)
				End If
				OnPropertyChanged("IsChangeOn_Z_Reason")
			End Set
		End Property

#End Region ' Properties
	End Class

	''' <summary>
	''' Observable collection of ViewModel_FeatureAndOperation that keeps its owner's
	''' IsPOPunktPresent in step with whether it holds items.
	''' </summary>
	<BrowsableAttribute(True),
	 EditorBrowsableAttribute(EditorBrowsableState.Always),
	 BindableAttribute(True)>
	Public Class ViewModel_PO_Punkte
		Inherits Common.MTObservableCollection.MTObservableCollection(Of ViewModel_FeatureAndOperation)

		''' <summary>
		''' Must be set before items change. If it is Nothing, the flag update throws after the base
		''' change has already happened, and the error only reaches the message box.
		''' </summary>
		Private _VM_FeaturesAndOperations As ViewModel_FeaturesAndOperationsInExecutionOrder

		Public Property VM_FeaturesAndOperations As ViewModel_FeaturesAndOperationsInExecutionOrder
			Get
				Return _VM_FeaturesAndOperations
			End Get
			Set(ByVal value As ViewModel_FeaturesAndOperationsInExecutionOrder)
				_VM_FeaturesAndOperations = value
			End Set
		End Property

		Public Sub New(ByRef curVM_FeaturesAndOperations As ViewModel_FeaturesAndOperationsInExecutionOrder)
			MyBase.New
			Try
				VM_FeaturesAndOperations = curVM_FeaturesAndOperations
			Catch ex As Exception
				CustomMessageBox.Show(ex.Message, "ViewModel_Funktionsmasse - New()", MessageBoxButton.OK, MessageBoxImage.Warning)
			End Try
		End Sub

		Protected Overrides Sub InsertItem(index As Integer, item As ViewModel_FeatureAndOperation)
			Try
				MyBase.InsertItem(index, item)
				' The flag is recomputed from Count after the base insert, so it reflects the
				' collection as it is now and not the inserted item.
				If Count > 0 Then
					VM_FeaturesAndOperations.IsPOPunktPresent = True
				Else
					VM_FeaturesAndOperations.IsPOPunktPresent = False
				End If

			Catch ex As Exception
				CustomMessageBox.Show(ex.Message, "ViewModel_PO_Punkte - InsertItem()", MessageBoxButton.OK, MessageBoxImage.Warning)
			End Try
		End Sub

		Protected Overrides Sub RemoveItem(index As Integer)
			Try
				' Removing the last item brings Count to 0, which sets the owner's flag to False.
				MyBase.RemoveItem(index)
				If Count > 0 Then
					VM_FeaturesAndOperations.IsPOPunktPresent = True
				Else
					VM_FeaturesAndOperations.IsPOPunktPresent = False
				End If
			Catch ex As Exception
				CustomMessageBox.Show(ex.Message, "ViewModel_PO_Punkte - RemoveItem()", MessageBoxButton.OK, MessageBoxImage.Warning)
			End Try
		End Sub

		Protected Overrides Sub ClearItems()
			Try
				' After clearing, the flag is set to False without checking Count.
				MyBase.ClearItems()
				VM_FeaturesAndOperations.IsPOPunktPresent = False
			Catch ex As Exception
				CustomMessageBox.Show(ex.Message, "ViewModel_PO_Punkte - ClearItems()", MessageBoxButton.OK, MessageBoxImage.Warning)
			End Try
		End Sub
	End Class
End Namespace
