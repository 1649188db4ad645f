' Sets the arm assignment of each feature and operation marked for writing before it is inserted
' into the part program. When the CSV settings turn assignment during import off, every marked
' item takes the part program's current arm. Otherwise operations derive theirs from their
' features or their own CSV feature, and features get theirs from
' ClsCSVFeatures.Get_ArmAssignment. Returns True on success; any exception is shown in a message
' box and yields False.
Option Compare Text

Imports System.Windows
Imports Common.BasisKlassen
Imports Common.ProcessINSFile
Imports Common.WpfCustomControlLib
Imports CSVToPCDConverter_NS.ViewModel
Imports ClsWritePCDCommands = CSVToPCDConverter_NS.ClsWritePCDCommands
Imports Common.ProcessINSFile.ProcessINSFile
Imports PCDLRN
Imports Common.Presentation.Services


Friend Class ClsDuringImport

	Private CSVFeaturesPresenter As ViewModel_CSVFeatures

#Region "Deklarationen"

	Const ConstClassName As String = "ClsDuringImport"

#End Region

#Region "Constructor"

	Public Sub New()
	End Sub

#End Region

	Public Function AssignArmEnvironment(ByRef _CSVFeaturesPresenter As ViewModel_CSVFeatures,
								   CmdWhereTheFeatureGetsInserted As Command) As Boolean

		Dim _Result As Boolean = False
		Dim MethodName As String = String.Format("{0} - {1}", ConstClassName, "AssignArmEnvironment")

		Try

			CSVFeaturesPresenter = _CSVFeaturesPresenter
			' Marked items are taken from the collection view in the order it presents them.
			Dim markedFeaturesAndOperations As List(Of ViewModel_FeatureAndOperation) =
				CSVFeaturesPresenter.VM_FeaturesAndOperationsInExecutionOrder.
				CollectionView_FeatureAndOperation.Cast(Of ViewModel_FeatureAndOperation).
				Where(Function(x) x.IsMarkedForWriteIt).ToList

			' The command's parent is its command collection, whose parent is the part program
			' whose current arm is read below.
			Dim ppOfArm As PartProgram = CmdWhereTheFeatureGetsInserted.Parent.Parent

			If Not CSVFeaturesPresenter.VM_CSVSettings.CSVSettings.IsAssignArmEnvironmentDuringImport Then
				For Each viewModel_FeatureAndOperation In markedFeaturesAndOperations
					' Arm 1 maps to master and arm 2 to slave; any other value becomes undefined.
					Select Case ppOfArm.CurrentArm
						Case 1
							viewModel_FeatureAndOperation.FeatureOrOperation.ArmAssignment = ENUM_ARMASSIGNMENT.MASTER
						Case 2
							viewModel_FeatureAndOperation.FeatureOrOperation.ArmAssignment = ENUM_ARMASSIGNMENT.SLAVE
						Case Else
							viewModel_FeatureAndOperation.FeatureOrOperation.ArmAssignment = ENUM_ARMASSIGNMENT.UNDEFINED
					End Select
				Next
				_Result = True

				Return _Result
			End If

			For Each m_viewModelFeatureAndOperation In markedFeaturesAndOperations
				Dim _Index As Integer = markedFeaturesAndOperations.IndexOf(m_viewModelFeatureAndOperation)
				Dim m_Index As Integer = _Index + 1

				Dim m_FeatureAndOperation As CSV_OPR =
					TryCast(m_viewModelFeatureAndOperation.FeatureOrOperation, Common.ProcessINSFile.ProcessINSFile.CSV_OPR)

				If m_FeatureAndOperation IsNot Nothing Then
					' Option Compare Text makes this comparison case-insensitive, so "dist" also
					' matches.
					Select Case m_FeatureAndOperation.OperationType
						Case "DIST", "SYM"
							' For example, features on master and slave give BOTH. An operation
							' with a feature count other than 2 keeps its current assignment.
							If m_FeatureAndOperation.FeatureInExecutionOrder.Count = 2 Then
								If m_FeatureAndOperation.FeatureInExecutionOrder(0).ArmAssignment = ENUM_ARMASSIGNMENT.MASTER AndAlso
								m_FeatureAndOperation.FeatureInExecutionOrder(1).ArmAssignment = ENUM_ARMASSIGNMENT.MASTER Then
									m_FeatureAndOperation.ArmAssignment = ENUM_ARMASSIGNMENT.MASTER
								ElseIf m_FeatureAndOperation.FeatureInExecutionOrder(0).ArmAssignment = ENUM_ARMASSIGNMENT.SLAVE AndAlso
								m_FeatureAndOperation.FeatureInExecutionOrder(1).ArmAssignment = ENUM_ARMASSIGNMENT.SLAVE Then
									m_FeatureAndOperation.ArmAssignment = ENUM_ARMASSIGNMENT.SLAVE
								Else
									m_FeatureAndOperation.ArmAssignment = ENUM_ARMASSIGNMENT.BOTH
								End If
							End If

						Case Else
							' The arm found for the operation's own CSV feature is copied to the
							' CSV feature of each of its pairs.
							If m_FeatureAndOperation.CSVFeature IsNot Nothing Then
								m_FeatureAndOperation.ArmAssignment =
									ClsCSVFeatures.Get_ArmAssignment(m_FeatureAndOperation.CSVFeature)

								For Each _oPair In m_FeatureAndOperation.Pairs
									_oPair.CSVFeature.ArmAssignment = m_FeatureAndOperation.ArmAssignment
								Next
							End If
					End Select
				End If

				' Items that are plain CSV features rather than operations get their arm from
				' ClsCSVFeatures.Get_ArmAssignment.
				Dim m_Feature As ClsCSVFeature = TryCast(m_viewModelFeatureAndOperation.FeatureOrOperation, ClsCSVFeature)

				If Not m_Feature Is Nothing Then
					m_Feature.ArmAssignment = ClsCSVFeatures.Get_ArmAssignment(m_Feature)
				End If

			Next
			_Result = True
		Catch ex As Exception
			CustomMessageBox.Show(ex.Message, MethodName, MessageBoxButton.OK, MessageBoxImage.Warning)
		End Try

		Return _Result

	End Function
End Class
