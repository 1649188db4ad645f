' Backs a combobox inside one filter statement. The owning statement's view model is passed in,
' the list to offer is set through Values, and the user's choice arrives through SelectedEnumItem.
' Choosing an item re-runs the filter of the pane reached via FilterStatementView, then notifies
' bindings. Visibility lets the owner show or hide the box. Exceptions during construction and
' filter updates are caught and shown in a message box instead of being passed on.
Imports System.ComponentModel
Imports System.Windows
Imports Common.WpfCustomControlLib
Imports LambdaExpressionBuilder.ViewModel

Namespace ViewModel
    Public Class ClsComboboxView
        Implements INotifyPropertyChanged

        ''' <summary>
        ''' Keeps the owning statement view; every later filter update is routed through it, so it
        ''' must be set before SelectedEnumItem changes.
        ''' </summary>
        Public Sub New(curExpressionView As ClsFilterStatementView)
            Try
                Me.FilterStatementView = curExpressionView
            Catch ex As Exception
                Dim CurMethodInfoStr = String.Format(Globalization.CultureInfo.CurrentCulture, "{0} - Sub New()", "ClsNumericUpDownView")
                CustomMessageBox.Show(ex.Message, CurMethodInfoStr, MessageBoxButton.OK, MessageBoxImage.Exclamation)
            End Try
        End Sub

        Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged

        ''' <summary>
        ''' Returns True only when the pane's UpdateFilter finished without throwing; any exception,
        ''' including one from an unset FilterStatementView, is shown and yields False.
        ''' </summary>
        Private Function UpdateFilter() As Boolean
            Dim bln_Succeeded As Boolean = False
            Try
                Me.FilterBitOnLayerPaneView.UpdateFilter()
                bln_Succeeded = True
            Catch ex As Exception
                Dim CurMethodInfoStr = String.Format(Globalization.CultureInfo.CurrentCulture, "{0} - {1}()", "ClsNumericUpDownView", NameOf(UpdateFilter))
                CustomMessageBox.Show(ex.Message, CurMethodInfoStr, MessageBoxButton.OK, MessageBoxImage.Exclamation)
            End Try
            Return bln_Succeeded
        End Function
        ''' <summary>
        ''' Win: ClsFilterStatementView
        ''' </summary>
        Property FilterStatementView As ClsFilterStatementView

        ''' <summary>
        ''' Reads through FilterStatementView on every access, so it always follows whichever
        ''' statement view is currently assigned.
        ''' </summary>
        Public ReadOnly Property FilterBitOnLayerPaneView As ViewModel_FilterBitOnLayerPane
            Get
                Return Me.FilterStatementView.FilterBitOnLayerPaneView
            End Get
        End Property

        Public Property Visibility As System.Windows.Visibility
            Set(value As System.Windows.Visibility)
                _Visibility = value
                OnPropertyChanged("Visibility")
            End Set
            Get
                Return _Visibility
            End Get
        End Property

        ''' <summary>
        ''' Starts Hidden, so the combobox is not shown until an owner sets Visibility.
        ''' </summary>
        Private _Visibility As System.Windows.Visibility = System.Windows.Visibility.Hidden

        ''' <summary>
        ''' Eine Liste mit den zu nutzenden Elementen 
        ''' </summary>
        Public Property Values As Object
            Set(value As Object)
                _Values = value
                OnPropertyChanged("Values")
            End Set
            Get
                Return _Values
            End Get
        End Property

        Private _Values As Object

        ''' <summary>
        ''' Welchen Wert der Anwender ausgewählt hat
        ''' </summary>
        Public Property SelectedEnumItem As Object
            Set(value As Object)
                ' Stored before UpdateFilter runs, so the new choice is already in place when the
                ' filter is rebuilt; the change notification comes only afterwards.
                _SelectedEnumItem = value
                UpdateFilter()
                OnPropertyChanged("SelectedEnumItem")
            End Set
            Get
                Return _SelectedEnumItem
            End Get
        End Property

        Private _SelectedEnumItem As Object

        Public Sub OnPropertyChanged(value As String)
            RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(value))
        End Sub
    End Class

End Namespace
