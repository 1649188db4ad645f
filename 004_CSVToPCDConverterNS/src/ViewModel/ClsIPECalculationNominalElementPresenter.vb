' Presents one calculated nominal element of a DMS feature for WPF binding. The constructor copies
' the element and its name and maps the operation text onto ENUM_OPERATION. It then flattens the
' key/value pairs of all operation parameters into one list view and wraps each operand in a
' ClsOperandPresenter exposed through a second list view. The change-tracking methods detect no
' changes: update reports success without work, and compare only resets the status and returns
' False.
Option Compare Text
Option Explicit On
Option Strict On
Imports Common.ProcessINSFile.ProcessINSFile
Imports IppDMSServiceLibraryNS
Imports Common.MeasuredFeaturesView.ViewModelMeasuredFeatures
Imports System.Collections.ObjectModel
Imports System.Windows
Imports System.Windows.Data
Imports Common.WpfCustomControlLib

Namespace ViewModel
Public Class ClsIPECalculationNominalElementPresenter
    Inherits ClsIppBasePresenter

    Private _Calculation_NominalElement As IppDmsNS.Calculation_NominalElement
    Private _name As String

    Public Property Calculation_NominalElement() As IppDmsNS.Calculation_NominalElement
        Get
            Return _Calculation_NominalElement
        End Get
        Set(ByVal value As IppDmsNS.Calculation_NominalElement)
            _Calculation_NominalElement = value
        End Set
    End Property

    Public Property name() As String
        Get
            Return _name
        End Get
        Set(ByVal value As String)
            _name = value
        End Set
    End Property

    ''' <summary>
    ''' Nothing when the element has no OperationParameter array; otherwise it holds the flattened
    ''' pairs of all parameters.
    ''' </summary>
    Private _LCVOperationParametersView As ListCollectionView
    Public ReadOnly Property LCVOperationParametersView() As ListCollectionView
        Get
            Return _LCVOperationParametersView
        End Get
    End Property

    ''' <summary>
    ''' Nothing when the element has no Operand array; otherwise it views one ClsOperandPresenter
    ''' per operand, in array order.
    ''' </summary>
    Private _LCVOperandsView As ListCollectionView
    Public ReadOnly Property LCVOperandsView() As ListCollectionView
        Get
            Return _LCVOperandsView
        End Get
    End Property

    Private _OperandView As ClsOperandPresenter
    Public ReadOnly Property OperandView() As ClsOperandPresenter
        Get
            Return _OperandView
        End Get
    End Property

    ''' <summary>
    ''' Assigned only in the constructor and only when operands exist, so it stays Nothing for
    ''' elements without operands.
    ''' </summary>
    Public ReadOnly OperandViewList As List(Of ClsOperandPresenter)

    Private Const ConstClassName As String = "ClsIPECalculationNominalElementPresenter"

    Public IppDMSFeature As IppDMSServiceLibraryNS.IppDMSwh.IppDmsFeature
    Public Sub New()

    End Sub


    ''' <summary>
    ''' The parent feature presenter is stored and also handed to every operand presenter, so all
    ''' operands share the same feature view.
    ''' </summary>
    Public Sub New(ByVal _Calculation_NominalElement As IppDmsNS.Calculation_NominalElement, ByRef _IppDMSFeatureView As ClsIppDMSFeaturePresenter)
        Dim ProcedureName As String = String.Format("{0} - Sub New()", ConstClassName)
        Try
            Me.Calculation_NominalElement = _Calculation_NominalElement
            IppDMSFeatureView = _IppDMSFeatureView

            ' Without an element only the feature view is kept. The name stays Nothing, Operation
            ' stays UNKNOWN, and both list views stay Nothing.
            If Me.Calculation_NominalElement Is Nothing Then Exit Sub

            Me.name = Calculation_NominalElement.name
            ' Only IPP_SYMMETRY is recognised; any other text, for example "IPP_DISTANCE", leaves
            ' Operation at UNKNOWN. An element whose Operation is Nothing throws at ToUpper, and
            ' the catch shows a warning and skips the parameter and operand steps.
            If Calculation_NominalElement.Operation.ToUpper = "IPP_SYMMETRY" Then
                Me.Operation = ENUM_OPERATION.IPP_SYMMETRY
            End If

            Dim KeyValuePairList As New List(Of IppDmsNS.KeyValuePair)

            If Not Calculation_NominalElement.OperationParameter Is Nothing Then

                Dim ListOperationParameter As List(Of IppDmsNS.OperationParameter) = Calculation_NominalElement.OperationParameter.ToList()
                Dim OCOperationParameter As New ObservableCollection(Of IppDmsNS.OperationParameter)(ListOperationParameter)

                ' Pairs keep parameter order without recording which parameter they came from:
                ' parameters with 2 and 3 pairs give one view of 5 pairs.
                For Each _OperationParameter As IppDmsNS.OperationParameter In ListOperationParameter
                    For Each _KeyValuePair As IppDmsNS.KeyValuePair In _OperationParameter.KeyValuePairs
                        KeyValuePairList.Add(_KeyValuePair)
                    Next
                Next

                Dim OCKeyValuePair As New ObservableCollection(Of IppDmsNS.KeyValuePair)(KeyValuePairList)
                ' The view sits over a new ObservableCollection filled from the list, so later
                ' changes to the element's arrays do not appear in it. TryCast yields Nothing if
                ' the default view is not a ListCollectionView.
                _LCVOperationParametersView = TryCast(CollectionViewSource.GetDefaultView(OCKeyValuePair), ListCollectionView)
            End If


            If Not Calculation_NominalElement.Operand Is Nothing Then
                OperandViewList = New List(Of ClsOperandPresenter)
                For i As Int32 = 0 To Calculation_NominalElement.Operand.Length - 1
                    Dim OperandView As New ClsOperandPresenter(Calculation_NominalElement.Operand(i), _IppDMSFeatureView)
                    OperandViewList.Add(OperandView)
                Next
                Dim OCCalculation_OperandItems As ObservableCollection(Of ClsOperandPresenter) = New ObservableCollection(Of ClsOperandPresenter)(OperandViewList)
                _LCVOperandsView = TryCast(CollectionViewSource.GetDefaultView(OCCalculation_OperandItems), ListCollectionView)
            End If
        Catch ex As Exception
            CustomMessageBox.Show(ex.Message, ProcedureName, MessageBoxButton.OK, MessageBoxImage.Warning)
        End Try

    End Sub


    ''' <summary>
    ''' UNKNOWN is the default and covers every operation text other than IPP_SYMMETRY.
    ''' </summary>
    Public Enum ENUM_OPERATION
        UNKNOWN
        IPP_SYMMETRY
    End Enum


    Private _Operation As ENUM_OPERATION = ENUM_OPERATION.UNKNOWN
    Public Property Operation() As ENUM_OPERATION
        Get
            Return _Operation
        End Get
        Set
            _Operation = Value
            ' Raises the change notification so bound controls refresh when the operation is set,
            ' including the assignment made in the constructor.
            OnPropertyChanged("Operation")
        End Set
    End Property


    ''' <summary>
    ''' Always succeeds unless IsChangeFeature throws, since no change is ever reported; the feature
    ''' argument is not read.
    ''' </summary>
    Public Function UpdateMeasurementRoutine(ByVal _VWFeature As ClsVWFeature) As Boolean
        Dim Success As Boolean = False
        Try
            If Not IsChangeFeature() Then
                Success = True
            End If
        Catch ex As Exception
            CustomMessageBox.Show(ex.Message & vbNewLine & vbNewLine & "UpdateMeasurementRoutine() - ", ConstClassName, MessageBoxButton.OK, MessageBoxImage.Warning)
        End Try
        Return Success
    End Function


    ''' <summary>
    ''' Success is never set inside the Try block, so the method returns False whether or not
    ''' ResetChangeStatus succeeds.
    ''' </summary>
    Public Function CompareWithMeasurementRoutine(ByVal VWFeature As ClsVWFeature) As Boolean
        Dim Success As Boolean = False

        Try
            ResetChangeStatus()

        Catch ex As Exception
            CustomMessageBox.Show(ex.Message & vbNewLine & vbNewLine & "ClsIPEHolePresenter - CompareWithMeasurementRoutine() - ", ConstClassName, MessageBoxButton.OK, MessageBoxImage.Warning)
        End Try

        Return Success
    End Function


    Public Function ResetChangeStatus() As Boolean
        Dim Success As Boolean = False
        Try


            Success = True
        Catch ex As Exception
            CustomMessageBox.Show(ex.Message, "ClsIPEHolePresenter - ResetChangeStatus()", MessageBoxButton.OK, MessageBoxImage.Warning)
        End Try
        Return Success
    End Function

    ''' <summary>
    ''' Fixed at False, which makes UpdateMeasurementRoutine succeed for every calculated element.
    ''' </summary>
    Public Function IsChangeFeature() As Boolean
        Return False
    End Function

End Class
End Namespace
