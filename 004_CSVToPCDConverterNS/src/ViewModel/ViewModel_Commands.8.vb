Imports System.Diagnostics
Imports System.Runtime.CompilerServices
Imports System.Windows
Imports System.Windows.Controls.Primitives
Imports System.Windows.Data
Imports CommunityToolkit.Mvvm.Input
Imports Common.BasisKlassen
Imports Common.CommonEnumerations.CONSTANTS_BMWDataExtract
Imports Common.CommonEnumerations.CONSTANTS_GUI_Texts
Imports Common.CommonEnumerations.ENUM_ALIGNMENT
Imports Common.CommonEnumerations.ENUM_ANALYZE_PCDMISCODE
Imports Common.CommonEnumerations.ENUM_ASMT_APPLIED_DIA_DEFAULTVALUES
Imports Common.CommonEnumerations.ENUM_ASMT_APPLIED_DISTANCEMINMAX_DEFAULTVALUES
Imports Common.CommonEnumerations.ENUM_ASMT_APPLIED_PLANE_DEFAULTVALUES
Imports Common.CommonEnumerations.ENUM_ASMT_APPLIED_POINTS_DEFAULTVALUES
Imports Common.CommonEnumerations.ENUM_ASMT_APPLIED_POINTS_DISTANCEMIC_DEFAULTVALUES
Imports Common.CommonEnumerations.ENUM_ASMT_APPLIED_POSORI_DEFAULTVALUES
Imports Common.CommonEnumerations.ENUM_AXIS_NAME
Imports Common.CommonEnumerations.ENUM_BMWExport
Imports Common.CommonEnumerations.ENUM_CADCoordinateSystem_Klasse
Imports Common.CommonEnumerations.ENUM_DEVIATION_SIGN
Imports Common.CommonEnumerations.ENUM_GEO_INTERSECTION
Imports Common.CommonEnumerations.ENUM_INDIVIDUAL_TOOL_ORIENTATION
Imports Common.CommonEnumerations.ENUM_LIMITVALUE
Imports Common.CommonEnumerations.ENUM_NOMINALVALUE
Imports Common.CommonEnumerations.ENUM_OPERATION
Imports Common.CommonEnumerations.ENUM_PCDMIS_DECLARE
Imports Common.CommonEnumerations.ENUM_PCDMIS_CD
Imports Common.CommonEnumerations.ENUM_SystemUnit
Imports Common.CommonEnumerations.ENUM_TRAFO_MODE
Imports Common.CommonEnumerations.PCDLrnMode
Imports Common.CommonEnumerations.PCDMIS_VERSION
Imports Common.Converters
Imports Common.Helper
Imports Common.LambdaExprBuilderHelper
Imports Common.PCDConnections
Imports Common.PCDInfo.REFPNT
Imports Common.PCDWrapper_NS
Imports Common.WpfCustomControlLib
Imports CSVConverter.ViewModel.ViewModelLocator

Namespace ViewModel

    Partial Public Class ViewModel_Commands

        Public Enum ENUM_PROCESS
            ACCESSIBLE
            NOTPRESENT
            NOTACCESSIBLE
        End Enum

        Private Async Function Command_VerifyFromWCmds() As Task
            Try
                Trace.WriteLine("Command_VerifyFromWCmds")
                ' The span is measured from this moment, separately from the formatted StartAt
                ' text.
                Dim dt As Date = Now
                Dim timeItTake As New ClsTimeItTakes
                timeItTake.Operation = "Command_VerifyFromWCmds"
                timeItTake.StartAt = DateHelper.GetFormattedTime()

                ' SourceCollection ignores the view's filter and sort, so every item is checked,
                ' not only the visible ones. The list is copied here on the UI thread so the
                ' background task does not touch the bound view. An item of another type makes
                ' Cast throw, which is shown by the handler below.
                Dim vmFaOList As List(Of ViewModel_FeatureAndOperation) = CType(Me.CSVFeaturesPresenter.VM_FeaturesAndOperationsInExecutionOrder.CollectionView_FeatureAndOperation, CollectionView).SourceCollection.Cast(Of ViewModel_FeatureAndOperation)().ToList()

                ' The check runs on the thread pool; the Await resumes on the UI context, so the
                ' timing list below is updated on the UI thread.
                Await Task.Run(
                    Function() Me.CSVFeaturesPresenter.VM_FeaturesAndOperationsInExecutionOrder.IsExecutableFrom_PostWallComm(vmFaOList))

                timeItTake.EndAt = DateHelper.GetFormattedTime()
                timeItTake.TimeItTake = DateHelper.GetFormattedTimeSpan(dt)
                Me.CSVFeaturesPresenter.TimeItTakesList.Add(timeItTake)
            Catch ex As Exception
                ' If the check or the copy fails, no timing entry is added.
                CustomMessageBox.Show(ex.Message, Me._CustomMessageBoxButtonsContent_OK, MessageBoxButton.OK, MessageBoxImage.Exclamation)
            End Try
        End Function

    End Class

End Namespace
