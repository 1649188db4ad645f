' Represents one group node of a filter expression tree in the pane's filter editor. The
' constructor wraps the group's Group collection in a ClsFilterView of children, sharing the pane
' view model and its localization. A lazily built command appends statement views to those
' children and asks the pane to reapply its filter, which keeps the tree and the pane's filtering
' in step.
Imports System.ComponentModel
Imports System.Windows
Imports Common.BasisKlassen.RelayCommand
Imports Common.Localization.CSVConverterView.ViewModel
Imports Common.WpfCustomControlLib
Imports LambdaExpressionBuilder.Interfaces
Imports LambdaExpressionBuilder.ViewModel
Namespace ViewModel
    Public Class ClsFilterGroupView
        Inherits ExpressionItem


        ''' <summary>
        ''' Wird kein Parameter angegeben, wird Group = True
        ''' </summary>
        ''' <param name="currentIFilterGroup"></param>
        Public Sub New(currentIFilterGroup As IFilterGroup, FilterBitOnLayerPaneView As ViewModel_FilterBitOnLayerPane)
            ' The pane view model is assigned first because both Localize and ChildrenFilterView
            ' are derived from it; a Nothing pane or group throws here and is reported in a
            ' message box instead of being raised.
            Try
                Me.FilterBitOnLayerPaneView = FilterBitOnLayerPaneView
                Me.Localize = Me.FilterBitOnLayerPaneView.CSVFeaturesPresenter.Localize
                Me.FilterGroup = currentIFilterGroup
                ' Set through the field, so no change notification is raised during construction.
                _ChildrenFilterView = New ClsFilterView(Me.FilterGroup.Group, Me.FilterBitOnLayerPaneView)
            Catch ex As Exception
                Dim CurMethodInfoStr = String.Format(Globalization.CultureInfo.CurrentCulture, "{0} - Sub New()", NameOf(ClsFilterGroupView))
                CustomMessageBox.Show(ex.Message, CurMethodInfoStr, MessageBoxButton.OK, MessageBoxImage.Exclamation)
            End Try
        End Sub
        ''' <summary>
        ''' Leaves FilterGroup, the pane, Localize and the children unset, so executing the command
        ''' ends in the error message until they are assigned.
        ''' </summary>
        Public Sub New()
        End Sub
        Public Property FilterGroup As IFilterGroup

        Public Property Localize As LocalizeCSV
        Public Property ChildrenFilterView As ClsFilterView
            Get
                Return _ChildrenFilterView
            End Get
            Set(ByVal value As ClsFilterView)
                _ChildrenFilterView = value

                OnPropertyChanged("ChildrenFilterView")
            End Set
        End Property
        Private _ChildrenFilterView As ClsFilterView

        Public Property FilterBitOnLayerPaneView As ViewModel_FilterBitOnLayerPane


        Public ReadOnly Property Command_AddFilterStatementToGroup As RelayCommand
            Get
                ' Created on first read and cached in the field, so bindings always receive the
                ' same command instance.
                If _Command_AddFilterStatementToGroup Is Nothing Then
                    _Command_AddFilterStatementToGroup = New RelayCommand(
                        Sub(obj)
                            Try
                                'Alle Layer, deren Bit0 true ist
                                Dim StatementView As ClsFilterStatementView
                                Dim IFilterGroup As LambdaExpressionBuilder.Generics.Filter(Of ViewModel_BitOnLayer)

                                IFilterGroup = New LambdaExpressionBuilder.Generics.Filter(Of ViewModel_BitOnLayer)
                                ' Builds a fresh filter with a single condition: the nested
                                ' property path VM_BitOnLayer.Bit0 must equal True, joined with
                                ' And and using MatchType.All.
                                IFilterGroup.By(Of Boolean)("VM_BitOnLayer.Bit0", LambdaExpressionBuilder.Common.Operation.Equals, True, LambdaExpressionBuilder.Common.Connector.And, LambdaExpressionBuilder.Common.MatchType.All)
                                If IFilterGroup IsNot Nothing Then
                                    For Each FilterStatementOrGroup In IFilterGroup.Statements
                                        ' Only plain statements get a view; entries that are
                                        ' nested groups are skipped.
                                        Dim CurFilterStatement = TryCast(FilterStatementOrGroup, IFilterStatement)
                                        If CurFilterStatement IsNot Nothing Then
                                            StatementView = New ClsFilterStatementView(CurFilterStatement, Me.FilterBitOnLayerPaneView)
                                            Me.ChildrenFilterView.Add(StatementView)
                                        End If
                                    Next
                                End If
                                ' Runs after all views are added, so the pane filters once with
                                ' the complete set.
                                Me.FilterBitOnLayerPaneView.UpdateFilter()
                            Catch ex As Exception
                                CustomMessageBox.Show(ex.Message, "Command_AddFilterStatementToGroup", MessageBoxButton.OK, MessageBoxImage.Exclamation)
                            End Try
                        End Sub,
                        Function(obj) True)
                End If
                Return _Command_AddFilterStatementToGroup
            End Get
        End Property


        Protected _Command_AddFilterStatementToGroup As RelayCommand

    End Class
End Namespace
