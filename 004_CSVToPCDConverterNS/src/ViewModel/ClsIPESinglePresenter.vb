' Builds the view-model data for a single element and its nominal calculation elements. When a
' single element is present, the constructor may create a geometric-object presenter and wraps
' each calculation element in its own presenter. It also adds each of those presenters to a list
' shared on the execution-order view model. It exposes two views sorted by "name", one over the
' presenters and one over a copy of the raw elements. The change-tracking methods compare nothing:
' IsChangeFeature returns False, so UpdateMeasurementRoutine returns True, and
' CompareWithMeasurementRoutine only resets.
Imports System.Collections.ObjectModel
Imports System.ComponentModel
Imports System.Windows.Data
Imports System.Windows
Imports Common.ProcessINSFile
Imports Common.ProcessINSFile.ProcessINSFile
Imports Common.WpfCustomControlLib
Imports CommunityToolkit.Mvvm.Messaging

Imports CSVToPCDConverter_NS.Model
Imports CSVToPCDConverter_NS.ViewModel
Imports CSVToPCDConverter_NS.Model.CSVFile
Imports Common.BasisKlassen

Imports IppDMSServiceLibraryNS.IppDMSwh
Imports IppDMSServiceLibraryNS.IppDmsNS
Imports Common.Localization.TranslationManager
Imports Common
Imports Common.PCDWrapper
Namespace ViewModel
Public Class ClsIPESinglePresenter
    Inherits ClsIppBasePresenter

    Dim FeatureAndOperationView As ViewModel_FeatureAndOperation
    Dim sReportVector As String

    ''' <summary>
    ''' Not assigned in this class, so it stays Nothing.
    ''' </summary>
    Private ReadOnly Property OperationParameters As ObservableCollection(Of OperationParameter)

    ''' <summary>
    ''' Copy of the raw calculation elements that backs CalculationNominalElementsView.
    ''' </summary>
    Private ReadOnly Property CalculationNominalElements As ObservableCollection(Of Calculation_NominalElement)

    ''' <summary>
    ''' Presenter wrappers that back LCVCalculationNominalElementsView.
    ''' </summary>
    Private ReadOnly Property IPECalculationNominalElements As ObservableCollection(Of ClsIPECalculationNominalElementPresenter)

    Public ReadOnly Property LCVCalculationNominalElementsView As ListCollectionView

    Public ReadOnly Property CalculationNominalElementsView As ListCollectionView

    ''' <summary>
    ''' Nothing when the feature has no single element; the collections and views then stay Nothing
    ''' too.
    ''' </summary>
    Public ReadOnly Property IPESingle As IPE_Single

    ''' <summary>
    ''' First presenter in source order, not in the sorted view order; Nothing when there are no
    ''' elements.
    ''' </summary>
    Public ReadOnly Property CalculationNominalElementView As ClsIPECalculationNominalElementPresenter

    ''' <summary>
    ''' Used in the title of constructor error messages.
    ''' </summary>
    Const ConstClassName As String = "ClsIPESinglePresenter"

    Public Sub New(ByVal _IppDMSFeatureView As ClsIppDMSFeaturePresenter)
        ' Set before the Try, so the catch block can read SystemID and CSVFeature from it.
        IppDMSFeatureView = _IppDMSFeatureView
        Try
            FeatureAndOperationView = _IppDMSFeatureView.FeatureAndOperationPresenter

            IppDMSFeature = _IppDMSFeatureView.IppDMSFeature

            ' With no single element, the collections and views stay Nothing and
            ' VisibilityCalculationNominalElement is set to Collapsed.
            If IppDMSFeature.IPESingle Is Nothing Then
                VisibilityCalculationNominalElement = Visibility.Collapsed
                Exit Sub
            End If

            _IPESingle = IppDMSFeature.IPESingle

            ' The geometric-object presenter is stored on the shared feature presenter, not on
            ' this class.
            If IPESingle.GeometricObject_ref Is Nothing = False Then
                IppDMSFeatureView.GeometricObjectView = New ClsIppDMSGeometricObjectPresenter(IppDMSFeatureView)

            End If

            ' A missing or empty element list also collapses the visibility, the same as a missing
            ' single element.
            If IPESingle.Calculation_NominalElement Is Nothing = False AndAlso IPESingle.Calculation_NominalElement.Count > 0 Then

                Dim listCalculationNominalElenent As New List(Of ClsIPECalculationNominalElementPresenter)

                For idx As Integer = 0 To IPESingle.Calculation_NominalElement.Count - 1

                    Dim oClsIPECalculationNominalElenent = New ClsIPECalculationNominalElementPresenter(IPESingle.Calculation_NominalElement(idx), IppDMSFeatureView)
                    listCalculationNominalElenent.Add(oClsIPECalculationNominalElenent)

                    ' The shared list is created on first use and only added to here, so it
                    ' gathers presenters from every single presenter built against it.
                    If FeatureAndOperationView.VM_FeaturesAndOperationsInExecutionOrder.CalculationNominalElementViewList Is Nothing Then
                        FeatureAndOperationView.VM_FeaturesAndOperationsInExecutionOrder.CalculationNominalElementViewList = New List(Of ClsIPECalculationNominalElementPresenter)
                    End If
                    FeatureAndOperationView.VM_FeaturesAndOperationsInExecutionOrder.CalculationNominalElementViewList.Add(oClsIPECalculationNominalElenent)

                Next

                _CalculationNominalElementView = listCalculationNominalElenent.FirstOrDefault
                _IPECalculationNominalElements = New ObservableCollection(Of ClsIPECalculationNominalElementPresenter)(listCalculationNominalElenent)

                ' GetDefaultView returns the one view WPF keeps for this collection, so the sort
                ' applies to every binding to it.
                _LCVCalculationNominalElementsView = TryCast(CollectionViewSource.GetDefaultView(IPECalculationNominalElements), ListCollectionView)
                Me.LCVCalculationNominalElementsView.SortDescriptions.Clear()
                Me.LCVCalculationNominalElementsView.SortDescriptions.Add(New SortDescription("name", ListSortDirection.Ascending))

                ' The list created here is replaced on the next line; the ObservableCollection
                ' copies the elements so sorting the view does not touch the source list.
                Dim lstCalculationNominalElement As List(Of Calculation_NominalElement) = New List(Of Calculation_NominalElement)
                lstCalculationNominalElement = IPESingle.Calculation_NominalElement.ToList
                _CalculationNominalElements = New ObservableCollection(Of Calculation_NominalElement)(lstCalculationNominalElement)
                _CalculationNominalElementsView = TryCast(CollectionViewSource.GetDefaultView(CalculationNominalElements), ListCollectionView)
                Me.CalculationNominalElementsView.SortDescriptions.Clear()
                Me.CalculationNominalElementsView.SortDescriptions.Add(New SortDescription("name", ListSortDirection.Ascending))

            Else
                VisibilityCalculationNominalElement = Visibility.Collapsed
            End If
        Catch ex As Exception
            Dim sTitle = String.Format("{0} - Sub New()", ConstClassName)
            ' The message joins the exception text, two line breaks, the system ID and the CSV
            ' feature.
            Dim sMessage = String.Format("{0}{1}{2}{3} - {4}", ex.Message, Environment.NewLine, Environment.NewLine, Me.IppDMSFeatureView.SystemID, Me.IppDMSFeatureView.CSVFeature.ToString)
            Dim ScrMessagboxMessage = New Common.BasisKlassen.Messages.SentMessagboxMessage(sMessage, sTitle, MessageBoxButton.OK, MessageBoxImage.Exclamation)
            ' Sent as a messenger message instead of opening a dialog here; whichever recipient is
            ' registered shows it.
            CommunityToolkit.Mvvm.Messaging.WeakReferenceMessenger.Default.Send(ScrMessagboxMessage)
        End Try
    End Sub

    Property IppDMSFeature As IppDMSServiceLibraryNS.IppDMSwh.IppDmsFeature

    ''' <summary>
    ''' Starts Visible and is set to Collapsed when there is no single element or no calculation
    ''' elements.
    ''' </summary>
    Public Property VisibilityCalculationNominalElement As System.Windows.Visibility = Visibility.Visible

    ''' <summary>
    ''' IsChangeFeature returns False, so this returns True without writing anything.
    ''' </summary>
    Public Function UpdateMeasurementRoutine(ByVal _VWFeature As ClsVWFeature) As Boolean
        UpdateMeasurementRoutine = False
        Try
            If IsChangeFeature() = False Then

                Return True
            End If

        Catch ex As Exception
            CustomMessageBox.Show(ex.Message & vbCrLf & vbCrLf & "UpdateMeasurementRoutine() - " & Me.IppDMSFeatureView.Name, "ClsIPEGeometricPresenter" & Me.IppDMSFeatureView.Name, MessageBoxButton.OK, MessageBoxImage.Exclamation)
        End Try
    End Function

    ''' <summary>
    ''' The label is built but not used; the method only resets and returns False.
    ''' </summary>
    Public Function CompareWithMeasurementRoutine(ByVal VWFeature As ClsVWFeature) As Boolean
        CompareWithMeasurementRoutine = False
        Try

            Dim FormatTextDimension = Me.IppDMSFeatureView.Localize.ToolTip.ChangeManager_Dimension.PadRight(15) & " = "

            Dim FormatTextFeature = String.Empty

            Dim sChange = String.Empty

            ResetChangeStatus()

        Catch ex As Exception
            CustomMessageBox.Show(ex.Message & vbCrLf & vbCrLf & "IPESingeView - CompareWithMeasurementRoutine() - " & Me.IppDMSFeatureView.Name, "IPESingeView - " & Me.IppDMSFeatureView.Name, MessageBoxButton.OK, MessageBoxImage.Exclamation)
        End Try

    End Function

    ''' <summary>
    ''' Holds no change flags, so it only returns True.
    ''' </summary>
    Public Function ResetChangeStatus() As Boolean

        ResetChangeStatus = False

        Try
            ResetChangeStatus = True
        Catch ex As Exception
            CustomMessageBox.Show(ex.Message, "ClsIPEHolePresenter - ResetChangeStatus()", MessageBoxButton.OK, MessageBoxImage.Exclamation)
        End Try

    End Function

    ''' <summary>
    ''' Holds no change flags; returns False.
    ''' </summary>
    Public Function IsChangeFeature() As Boolean

        IsChangeFeature = False

        Try

        Catch ex As Exception
            CustomMessageBox.Show(ex.Message, "ClsIPEHolePresenter - IsChangeFeature()", MessageBoxButton.OK, MessageBoxImage.Exclamation)
        End Try

    End Function

End Class
End Namespace
