' Widens the set of items marked for writing into the part program, so that items a marked item
' depends on get marked as well. The method works on the execution-order view reached through
' VM_CSVFeatures, in two passes. In the first pass, which runs only for DMS inspection files, each
' marked calculated element pulls in its operand features that are not yet in the part program. In
' the second pass, each marked VA, VB or VC block pulls in the features and operations it
' contains. Each pass iterates a list taken before it changes any mark, so an item first marked
' during a pass is not expanded in that pass.
Imports System.Globalization
Imports System.Windows
Imports System.Windows.Data
Imports Common.WpfCustomControlLib
Imports Common.ProcessINSFile.ProcessINSFile
Imports Common.SerializableCommentClasses.IPP_DMS

Namespace ViewModel

    ''' <summary>
    ''' In dieser Klasse werden alle Operationen durchgeführt, welche das werite in den PP schreiben steuert,
    ''' für andere Funktionen, z.B. für das Einfügen von verketteten Features oder Operationen oder anderen möglicher Folgen von 
    ''' Features, sind nicht vorgesehen, dafür gibt es ja andere Klassen.
    ''' </summary>
    Public Class ClsViewOperations
        Private Const ConstClassName As String = "ClsViewOperations"

#Region "Fields und Objects"

        Private _VM_CSVFeatures As ViewModel_CSVFeatures
#End Region

#Region "Constructors"

        ''' <summary>
        ''' The argument is converted with CType, so any object other than a ViewModel_CSVFeatures
        ''' or Nothing throws InvalidCastException here.
        ''' </summary>
        Public Sub New(ByRef _VM_CSVFeatures As Object)
            Me.VM_CSVFeatures = CType(_VM_CSVFeatures, ViewModel_CSVFeatures)
        End Sub
#End Region

#Region "Properties"
        Public Property VM_CSVFeatures As ViewModel_CSVFeatures
            Get
                Return _VM_CSVFeatures
            End Get
            Set(value As ViewModel_CSVFeatures)
                _VM_CSVFeatures = value
            End Set
        End Property

        ''' <summary>
        ''' Returns Nothing when VM_CSVFeatures is Nothing. CollectionView_FeatureAndOperation
        ''' passes that Nothing on, and querying it in the marking method throws; the method shows
        ''' the exception and returns False.
        ''' </summary>
        Public ReadOnly Property FeaturesAndOperationsView As ViewModel_FeaturesAndOperationsInExecutionOrder
            Get
                If VM_CSVFeatures IsNot Nothing Then
                    Return VM_CSVFeatures.VM_FeaturesAndOperationsInExecutionOrder
                End If

                Return Nothing
            End Get
        End Property

        Public ReadOnly Property CollectionView_FeatureAndOperation As ListCollectionView
            Get
                If FeaturesAndOperationsView IsNot Nothing Then
                    Return FeaturesAndOperationsView.CollectionView_FeatureAndOperation
                End If

                Return Nothing
            End Get
        End Property


#End Region

#Region "Methods"

        ''' <summary>
        ''' Returns True once both passes finish, and False when VM_CSVFeatures is Nothing or any
        ''' step throws. In net effect, marks are only added: an item cleared during a pass is set
        ''' back to True before the pass moves on.
        ''' </summary>
        Public Function MarkAllReferencedFeatureAndOperationViews() As Boolean
            Dim isMarkedAsWriteIt As Boolean = False

            Dim conMethodeName As String = String.Format(System.Globalization.CultureInfo.CurrentCulture, "{0} - {1}", ConstClassName, NameOf(MarkAllReferencedFeatureAndOperationViews))
            Try
                If VM_CSVFeatures Is Nothing Then
                    Return False
                End If

                Dim oBlockOfMeasurementList As List(Of ViewModel_FeatureAndOperation)

                ' The DMS pass runs only when the inspection-file comment and its InspectionFiles
                ' both exist and the file type is DMS. Otherwise the method goes straight to the
                ' VA, VB and VC pass.
                If VM_CSVFeatures.AccessTheInspectionFilesComment IsNot Nothing Then
                    If VM_CSVFeatures.AccessTheInspectionFilesComment.InspectionFiles IsNot Nothing Then
                        If VM_CSVFeatures.AccessTheInspectionFilesComment.InspectionFiles.InspectionFilesType = ClsInspectionFiles.ENUM_INPECTIONFILES_TYPE.DMS Then
                            '******************************************************************************************************************************************************
                            ' BEGIN DMS  #####################################################################################################################################
                            '******************************************************************************************************************************************************
                            Dim FeatureFromDMS As List(Of ViewModel_FeatureAndOperation) = (From x As ViewModel_FeatureAndOperation In CollectionView_FeatureAndOperation Where x.IsMarkedForWriteIt = True AndAlso x.IppDmsFeatureView IsNot Nothing).ToList()

                            ' Only marked items that have an IPP DMS view are visited, and the
                            ' list is taken up front. As a result, an operand that is first marked
                            ' inside this loop is not expanded itself, even if it is calculated.
                            For Each feature As ViewModel_FeatureAndOperation In FeatureFromDMS
                                ' *****************************************************************************
                                ' BEGIN ViewModel_CSV_OPR - CALCULATION  *******************************
                                ' *****************************************************************************
                                ' Calculation split
                                With feature.IppDmsFeatureView
                                    ' Only calculated elements with a nominal calculation view are
                                    ' expanded; any other DMS feature keeps its mark unchanged.
                                    If .IPESingleView.IPESingle.CalculatedElement AndAlso .IPESingleView.CalculationNominalElementsView IsNot Nothing Then

                                        feature.IsMarkedForWriteIt = False

                                        ' For an IPE highest point, no operands are marked, and
                                        ' only the feature itself stays marked. Otherwise each
                                        ' operand's item is marked unless it is already present in
                                        ' the part program.
                                        If Not .IppDMSFeature.IsIPEHighestPoint Then
                                            ' Für die Vorberechnung hier alle Kind Features danach als True wieder herstellen.
                                            ' Alle child Features einzeln heraussuchen und jedes einzeln white it weitergeben
                                            Dim oOPROperandViewList As List(Of ClsOperandPresenter)
                                            oOPROperandViewList = .IPESingleView.CalculationNominalElementView.OperandViewList

                                            If oOPROperandViewList IsNot Nothing Then
                                                For Each cChildNomFeatureView As ClsOperandPresenter In oOPROperandViewList

                                                    Dim operandFeature As ViewModel_FeatureAndOperation = cChildNomFeatureView.IppDMSFeatureView.FeatureAndOperationPresenter
                                                    If Not operandFeature.IsAlreadyPresentInPP Then
                                                        If Not operandFeature.IsMarkedForWriteIt Then
                                                            operandFeature.IsMarkedForWriteIt = True
                                                        End If
                                                    End If
                                                Next
                                            End If
                                        End If

                                        ' das eigentliche Feature white it als True weitergeben
                                        feature.IsMarkedForWriteIt = True

                                        ' The loop continues with the remaining DMS features,
                                        ' and the VA/VB/VC pass below runs afterwards.
                                        isMarkedAsWriteIt = True
                                    End If
                                End With
                            Next
                            ' #####################################################################################################################################
                            ' END DMS  ********************************************************************************************************************************************
                            ' *****************************************************************************************************************************************************
                        End If
                    End If
                End If

                ' Zuerst alle markierten Operationen VA, VB oder VC nicht beschreiben 
                oBlockOfMeasurementList = (From x As ViewModel_FeatureAndOperation In CollectionView_FeatureAndOperation Where x.IsMarkedForWriteIt = True AndAlso x.IsVAorVBorVC = True).ToList()
                ' Operation items queued here are marked after all blocks are handled. The same
                ' item can be queued more than once, which changes nothing because marking only
                ' sets True.
                Dim oListOfOperationToBeAdded As New List(Of ViewModel_FeatureAndOperation)

                ' The block list is taken after the DMS pass, so blocks marked there are included.
                ' Example: a marked VA block is cleared, its contained items are resolved and
                ' marked, and the block is marked again at the end of its iteration.
                For Each oBlockOfMeasurement As ViewModel_FeatureAndOperation In oBlockOfMeasurementList
                    ' Nicht für das Schreiben markieren
                    oBlockOfMeasurement.IsMarkedForWriteIt = False
                    ' When the block's view model is an operation with a CSV feature, each feature
                    ' of that operation that is measured inside a contour point adds its own
                    ' operation item, found by the operation ID, to the queue.
                    Dim cVM_OprFromBlockOfMeasurement As ViewModel_CSV_OPR = TryCast(oBlockOfMeasurement.VM, ViewModel_CSV_OPR)
                    If cVM_OprFromBlockOfMeasurement IsNot Nothing AndAlso cVM_OprFromBlockOfMeasurement.VM_CSVFeature IsNot Nothing Then
                        '  Find every Feature in the Operation
                        For Each clsCSVFeatureInBlockOfMeasurement As ClsCSVFeature In cVM_OprFromBlockOfMeasurement.OPR.FeatureInExecutionOrder
                            ' Using the ID from Feature find the corresponding Operation member
                            If clsCSVFeatureInBlockOfMeasurement.IsMeasuredAsFeatureInsideAContourPoint Then
                                Dim OprFromBlockOfMeasurement As ViewModel_FeatureAndOperation = FeaturesAndOperationsView.Find_VM_FeatOrOPR_ByID(clsCSVFeatureInBlockOfMeasurement.OPR.ID)

                                If OprFromBlockOfMeasurement IsNot Nothing Then
                                    oListOfOperationToBeAdded.Add(OprFromBlockOfMeasurement)
                                End If
                            End If
                        Next
                    End If

                    ' Each CSV feature of the block is resolved by its ID. A found item that is
                    ' not itself a VA, VB or VC is marked at once and also queued. Otherwise, if
                    ' the feature has an operation with no features, the feature's own item is
                    ' marked unless it is already in the part program; if that operation has
                    ' features, the operation's item is marked.
                    For Each oVM_CSVFeature As ViewModel_CSVFeature In oBlockOfMeasurement.VM_CSVFeatureList

                        ' Using the ID from Feature find the corresponding Operation member
                        Dim oBlockOprFromCSVFeatureFromBlockOfMeasurement As ViewModel_FeatureAndOperation = FeaturesAndOperationsView.Find_VM_FeatOrOPR_ByID(oVM_CSVFeature.ID)

                        If oBlockOprFromCSVFeatureFromBlockOfMeasurement IsNot Nothing AndAlso Not oBlockOprFromCSVFeatureFromBlockOfMeasurement.IsVAorVBorVC Then
                            oListOfOperationToBeAdded.Add(oBlockOprFromCSVFeatureFromBlockOfMeasurement)

                            '   But mark this Operation as white it
                            oBlockOprFromCSVFeatureFromBlockOfMeasurement.IsMarkedForWriteIt = True

                        Else

                            If oVM_CSVFeature.OPR IsNot Nothing Then
                                If oVM_CSVFeature.OPR.FeatureInExecutionOrder.Count = 0 Then
                                    ' FindByID and Find_VM_FeatOrOPR_ByID are both called on the
                                    ' same presenter, because FeaturesAndOperationsView returns
                                    ' VM_CSVFeatures.VM_FeaturesAndOperationsInExecutionOrder.
                                    Dim foundFeature As ViewModel_FeatureAndOperation = Me.VM_CSVFeatures.VM_FeaturesAndOperationsInExecutionOrder.FindByID(oVM_CSVFeature.ID)

                                    If foundFeature IsNot Nothing Then

                                        If Not foundFeature.IsAlreadyPresentInPP Then
                                            foundFeature.IsMarkedForWriteIt = True
                                        End If

                                    End If
                                Else
                                    ' Here the operation is looked up by its ID.
                                    Dim cVM_FeatureAndOperationOperation As ViewModel_FeatureAndOperation = Me.VM_CSVFeatures.VM_FeaturesAndOperationsInExecutionOrder.FindByID(oVM_CSVFeature.OPR.ID)
                                    If cVM_FeatureAndOperationOperation IsNot Nothing Then
                                        cVM_FeatureAndOperationOperation.IsMarkedForWriteIt = True
                                    End If
                                End If
                            End If
                        End If
                    Next

                    ' Jetzt die eigentliche Operation wieder als white it markieren
                    oBlockOfMeasurement.IsMarkedForWriteIt = True
                Next

                For Each oBlockOprFromCSVFeature As ViewModel_FeatureAndOperation In oListOfOperationToBeAdded
                    oBlockOprFromCSVFeature.IsMarkedForWriteIt = True
                Next

                ' Reached whenever both passes finish without an exception, so True does not mean
                ' that any mark changed.
                isMarkedAsWriteIt = True

            Catch ex As Exception
                CustomMessageBox.Show(ex.Message, conMethodeName, MessageBoxButton.OK, MessageBoxImage.Warning)
                Return False
            End Try

            Return isMarkedAsWriteIt
        End Function

#End Region

    End Class

End Namespace
