' Option Compare Text makes the = comparison in Validate case-insensitive. These view-model
' classes back a filter editor. ClsFilterView is an observable list that wraps each filter
' statement in a ClsFilterStatementView and each group in a ClsFilterGroupView, and it validates
' its Name through IDataErrorInfo. ClsNumericUpDownView and ClsTextboxView are input editors
' attached to one statement view; setting their Value or Text asks the owning pane to rebuild its
' filter before raising PropertyChanged. ClsSelectedFilterView pairs a filter file with its pane
' and a display name. Every class shows exceptions in a warning box and does not rethrow them.
Option Compare Text

Imports System.Collections.ObjectModel
Imports System.ComponentModel
Imports System.Globalization
Imports System.Windows
Imports System.Windows.Documents
Imports System.Windows.Input
Imports CSVConverter.Viewmodel.DataAccess

Imports CommunityToolkit.Mvvm.Input

Imports Common.BasisKlassen
Imports Common.CommonEnumerations
Imports Common.Helper
Imports Common.Localization
Imports Common.Localization.CSVConverterView.ViewModel
Imports Common.MeasuredFeatures.View
Imports Common.PCDInfo
Imports Common.WpfCustomControlLib

Imports LambdaExpressionBuilder.Generics
Imports LambdaExpressionBuilder.Imp
Imports LambdaExpressionBuilder.Interfaces

Imports NumericUpDownLib

Namespace ViewModel
    ''' <summary>
    ''' Holds the top-level expression items of one filter. Items come in through AddChildren.
    ''' InsertItem links each item back to this collection. The IDataErrorInfo indexer reports
    ''' validation text for the Name property.
    ''' </summary>
    Public Class ClsFilterView
        Inherits ObservableCollection(Of ExpressionItem)
        Implements IDataErrorInfo

        ''' <summary>
        ''' Provides the localized messages that Validate returns. It is assigned in the
        ''' constructors after the children are built.
        ''' </summary>
        Private ReadOnly Localize As LocalizeCSV

        ''' <summary>
        ''' Builds the items from the statements of _Filter. When _Filter is Nothing the collection
        ''' stays empty, but Localize is still taken from the pane.
        ''' </summary>
        Public Sub New(ByVal _Filter As Filter(Of ViewModel_FeatureAndOperation), FilterBitOnLayerPaneView As ViewModel_FilterBitOnLayerPane)
            MyBase.New
            Try

                Me.Filter = _Filter

                If Me.Filter IsNot Nothing Then
                    AddChildren(Me.Filter.Statements, FilterBitOnLayerPaneView)
                End If

                ' Localize is assigned after the children are added. A failure in AddChildren is
                ' caught inside that method, so this assignment still runs.
                Localize = FilterBitOnLayerPaneView.CSVFeaturesPresenter.Localize

            Catch ex As Exception
                CustomMessageBox.Show(ex.Message, String.Format(CultureInfo.CurrentCulture, "{0} - Sub New()", "ClsFilterView"), MessageBoxButton.OK, MessageBoxImage.Warning)
            End Try
        End Sub

        ''' <summary>
        ''' Builds the items directly from a statement-or-group list. This overload never assigns
        ''' Filter, so Filter stays Nothing here.
        ''' </summary>
        Public Sub New(_FilterStatementOrGroup As List(Of IFilterStatementOrGroup), FilterBitOnLayerPaneView As ViewModel_FilterBitOnLayerPane)
            MyBase.New
            Try
                AddChildren(_FilterStatementOrGroup, FilterBitOnLayerPaneView)
                Localize = FilterBitOnLayerPaneView.CSVFeaturesPresenter.Localize
            Catch ex As Exception
                CustomMessageBox.Show(ex.Message, String.Format(CultureInfo.CurrentCulture, "{0} - Sub New()", "ClsFilterView"), MessageBoxButton.OK, MessageBoxImage.Warning)
            End Try
        End Sub


        ''' <summary>
        ''' Only the first constructor sets this. The class itself never reads it after
        ''' construction.
        ''' </summary>
        Public Property Filter As Filter(Of ViewModel_FeatureAndOperation)

        ''' <summary>
        ''' Validate reports an empty Name only while this is True. Ordinary editing with a blank
        ''' name therefore shows no error, and a save attempt does.
        ''' </summary>
        Public Property IsSaveAsOperationInProgress As Boolean = False

        Private _Name As String
        ''' <summary>
        ''' The setter raises PropertyChanged through ObservableCollection's protected overload.
        ''' Bindings on Name then re-read the value and query the IDataErrorInfo indexer again.
        ''' </summary>
        Public Property Name As String
            Set(value As String)
                _Name = value
                Me.OnPropertyChanged(New PropertyChangedEventArgs(NameOf(Name)))
            End Set
            Get
                Return _Name
            End Get
        End Property

        ''' <summary>
        ''' Tests each entry against both interfaces independently. An entry that implements both is
        ''' added twice, once as a statement view and once as a group view. An entry that implements
        ''' neither is skipped. New items are appended, so a second call adds to the existing items
        ''' instead of replacing them. An exception ends the loop, and the items added up to that
        ''' point stay in the list.
        ''' </summary>
        Public Sub AddChildren(ByRef statementOrGroupList As List(Of IFilterStatementOrGroup), MainView As ViewModel_FilterBitOnLayerPane)
            Try

                For Each expression As IFilterStatementOrGroup In statementOrGroupList
                    Dim statement As IFilterStatement = TryCast(expression, IFilterStatement)
                    Dim group As IFilterGroup = TryCast(expression, IFilterGroup)

                    If statement IsNot Nothing Then
                        Dim SingleExpressionStatementView As New ClsFilterStatementView(statement, MainView)
                        ' Add goes through the overridden InsertItem, so ParentFilterView is set
                        ' on every wrapped item.
                        Me.Add(SingleExpressionStatementView)
                    End If

                    If group IsNot Nothing Then
                        Dim GroupExpressionView As New ClsFilterGroupView(group, MainView)
                        Me.Add(GroupExpressionView)
                    End If
                Next
            Catch ex As Exception
                CustomMessageBox.Show(ex.Message, String.Format(CultureInfo.CurrentCulture, "{0} - {1}", "ClsFilterView", "AddChildren"), MessageBoxButton.OK, MessageBoxImage.Warning)
            End Try
        End Sub

        ''' <summary>
        ''' Both Add and Insert end up here. The base insert runs first and raises
        ''' CollectionChanged, and only then is the item's ParentFilterView pointed at this
        ''' collection.
        ''' </summary>
        Protected Overrides Sub InsertItem(index As Integer, item As ExpressionItem)
            MyBase.InsertItem(index, item)
            item.ParentFilterView = Me
        End Sub

        ''' <summary>
        ''' WPF bindings with data-error validation call this once per bound property. It returns an
        ''' empty string when there is no error.
        ''' </summary>
        Default Public ReadOnly Property Item(ByVal columnName As String) As String Implements IDataErrorInfo.Item
            Get
                Return Me.Validate(columnName)
            End Get
        End Property

        ''' <summary>
        ''' There is no object-level error. Only per-property messages from the indexer are
        ''' reported.
        ''' </summary>
        Public ReadOnly Property [Error]() As String Implements IDataErrorInfo.Error
            Get
                Return String.Empty
            End Get
        End Property

        ''' <summary>
        ''' Checks only the Name property; every other property name yields an empty string.
        ''' Example: with Name empty and a save in progress, it returns the enter-name message. With
        ''' Name empty and no save, it returns an empty string. With a non-empty Name containing a
        ''' character that is invalid in file names, it returns the enter-valid-name message.
        ''' </summary>
        Private Function Validate(propertyName As String) As String
            Dim errorMessage As String = String.Empty

            If propertyName = NameOf(Name) Then
                If String.IsNullOrEmpty(Me.Name) Then
                    If Me.IsSaveAsOperationInProgress Then
                        errorMessage = Localize.Message.Message_EnterFilterName
                    End If

                Else

                    ' Name is held to file-name character rules. Only characters are checked here,
                    ' not length or reserved names.
                    If Validiere.Filename.HasInvalidFileNameChars(Me.Name) Then
                        errorMessage = Localize.Message.Message_EnterValidFilterName
                    End If
                End If
            End If

            Return errorMessage
        End Function

    End Class

    ''' <summary>
    ''' Numeric editor for one filter statement. Its key and focus commands filter keystrokes and
    ''' commit whole numbers into Value. Writing to Value asks the pane to refresh its filter.
    ''' </summary>
    Public Class ClsNumericUpDownView
        Implements INotifyPropertyChanged

        Private Const ConstClassName As String = "ClsNumericUpDownView"

        Public Sub New(curExpressionView As ClsFilterStatementView)
            MyBase.New
            Try
                Me.FilterStatementView = curExpressionView
            Catch ex As Exception
                CustomMessageBox.Show(ex.Message, String.Format(CultureInfo.CurrentCulture, "{0} - Sub New()", ConstClassName), MessageBoxButton.OK, MessageBoxImage.Warning)
            End Try
        End Sub

        ''' <summary>
        ''' FilterBitOnLayerPaneView is reached through this statement view. Reading it while
        ''' FilterStatementView is Nothing throws, and UpdateFilter catches and shows that.
        ''' </summary>
        Public Property FilterStatementView As ClsFilterStatementView
        Public ReadOnly Property FilterBitOnLayerPaneView As ViewModel_FilterBitOnLayerPane
            Get
                Return Me.FilterStatementView.FilterBitOnLayerPaneView
            End Get
        End Property

        ''' <summary>
        ''' Starts Collapsed, so the editor stays hidden until a caller sets it.
        ''' </summary>
        Private _Visibility As Visibility = Visibility.Collapsed
        Public Property Visibility As Visibility
            Set(value As Visibility)
                _Visibility = value
                Me.OnPropertyChanged("Visibility")
            End Set
            Get
                Return _Visibility
            End Get
        End Property

        Private _Value As Object
        ''' <summary>
        ''' The setter stores the value, then runs the pane update, then notifies. A failed update
        ''' is shown in a message box but does not stop the notification.
        ''' </summary>
        Public Property Value As Object
            Set(value As Object)
                _Value = value
                Me.UpdateFilter()

                ' This notifies under the property name "Value".
                Me.OnPropertyChanged("Value")
            End Set
            Get
                Return _Value
            End Get
        End Property

        ''' <summary>
        ''' The command is created on first read and then cached, and its CanExecute is always True.
        ''' It swallows every key except the top-row and numpad digits and the listed editing and
        ''' navigation keys by marking the event handled. Example: minus or a decimal point is
        ''' blocked, so negative and fractional numbers cannot be typed. Modifier state is not
        ''' examined.
        ''' </summary>
        Protected _Command_PreviewKeyDown As RelayCommand(Of KeyEventArgs)
        Public ReadOnly Property Command_PreviewKeyDown As RelayCommand(Of KeyEventArgs)
            Get
                If _Command_PreviewKeyDown Is Nothing Then
                    _Command_PreviewKeyDown = New RelayCommand(Of KeyEventArgs)(Sub(e As KeyEventArgs)
                                                                                    Const ConstSubName As String = NameOf(Command_PreviewKeyDown)
                                                                                    Dim className As String = String.Format("{0} - {1}", ConstClassName, ConstSubName)

                                                                                    Try
                                                                                        ' These range checks rely on the digit members of
                                                                                        ' the WPF Key enumeration being consecutive.
                                                                                        Dim isDigit As Boolean = (e.Key >= Key.D0 AndAlso e.Key <= Key.D9) OrElse
                                                                                                                        (e.Key >= Key.NumPad0 AndAlso e.Key <= Key.NumPad9)

                                                                                        Dim isControl As Boolean = (e.Key = Key.Back OrElse
                                                                                                                    e.Key = Key.Delete OrElse
                                                                                                                    e.Key = Key.Tab OrElse
                                                                                                                    e.Key = Key.Left OrElse
                                                                                                                    e.Key = Key.Right OrElse
                                                                                                                    e.Key = Key.Enter)

                                                                                        If Not isDigit AndAlso Not isControl Then
                                                                                            e.Handled = True
                                                                                        End If

                                                                                    Catch ex As Exception
                                                                                        CustomMessageBox.Show(ex.Message, className, MessageBoxButton.OK, MessageBoxImage.Warning)
                                                                                    End Try
                                                                                End Sub, Function() True)
                End If
                Return _Command_PreviewKeyDown
            End Get
        End Property

        Protected _Command_KeyUp As RelayCommand(Of KeyEventArgs)
        ''' <summary>
        ''' Runs on every key release. It needs a NumericUpDown as the event source. The control's
        ''' last edited value is turned into text and must parse as an Integer under the current
        ''' culture. Example: 42 gives "42", which parses, so Value is set to 42 and the filter
        ''' updates. A value with a fractional part, or one outside the Int32 range, shows the
        ''' German "please enter a whole number" warning instead. Value receives the control's own
        ''' value, not the parsed intValue.
        ''' </summary>
        Public ReadOnly Property Command_KeyUp As RelayCommand(Of KeyEventArgs)
            Get
                If _Command_KeyUp Is Nothing Then
                    _Command_KeyUp = New RelayCommand(Of KeyEventArgs)(Sub(e As KeyEventArgs)
                                                                           Const ConstSubName As String = NameOf(Command_KeyUp)
                                                                           Dim className As String = String.Format("{0} - {1}", ConstClassName, ConstSubName)

                                                                           Try
                                                                               Dim upDown As NumericUpDown = TryCast(e.Source, NumericUpDown)
                                                                               ' Events raised by other controls are ignored.
                                                                               If upDown Is Nothing Then Return
                                                                               Dim textInput As String = upDown.LastEditingNumericValue.ToString()
                                                                               Dim intValue As Integer = 0

                                                                               If Integer.TryParse(textInput, intValue) Then
                                                                                   Value = upDown.LastEditingNumericValue

                                                                               Else
                                                                                   CustomMessageBox.Show("Bitte geben Sie eine ganze Zahl ein.", className, MessageBoxButton.OK, MessageBoxImage.Warning)
                                                                                   e.Handled = True
                                                                               End If

                                                                           Catch ex As Exception
                                                                               CustomMessageBox.Show(ex.Message, className, MessageBoxButton.OK, MessageBoxImage.Warning)
                                                                           End Try
                                                                       End Sub, Function() True)
                End If
                Return _Command_KeyUp
            End Get
        End Property

        Protected _Command_LostFocus As RelayCommand(Of RoutedEventArgs)
        ''' <summary>
        ''' Same parse-and-commit steps as Command_KeyUp. A value is therefore also committed when
        ''' the control loses focus, for example after a change made without a key release.
        ''' </summary>
        Public ReadOnly Property Command_LostFocus As RelayCommand(Of RoutedEventArgs)
            Get
                If _Command_LostFocus Is Nothing Then
                    _Command_LostFocus = New RelayCommand(Of RoutedEventArgs)(Sub(e As RoutedEventArgs)
                                                                                  Const ConstSubName As String = NameOf(Command_LostFocus)
                                                                                  Dim className As String = String.Format("{0} - {1}", ConstClassName, ConstSubName)
                                                                                  Try
                                                                                      Dim upDown As NumericUpDown = TryCast(e.Source, NumericUpDown)
                                                                                      If upDown Is Nothing Then Return
                                                                                      Dim textInput As String = upDown.LastEditingNumericValue.ToString()
                                                                                      Dim intValue As Integer = 0

                                                                                      If Integer.TryParse(textInput, intValue) Then
                                                                                          Value = upDown.LastEditingNumericValue

                                                                                      Else
                                                                                          CustomMessageBox.Show("Bitte geben Sie eine ganze Zahl ein.", className, MessageBoxButton.OK, MessageBoxImage.Warning)
                                                                                          e.Handled = True
                                                                                      End If

                                                                                  Catch ex As Exception
                                                                                      CustomMessageBox.Show(ex.Message, className, MessageBoxButton.OK, MessageBoxImage.Warning)
                                                                                  End Try

                                                                              End Sub, Function() True)
                End If
                Return _Command_LostFocus
            End Get
        End Property

        ''' <summary>
        ''' Returns True when the pane update completes and False after a caught exception. The
        ''' Value setter ignores the result.
        ''' </summary>
        Private Function UpdateFilter() As Boolean
            Dim ret As Boolean = False
            Try
                Me.FilterBitOnLayerPaneView.UpdateFilter()
                ret = True

            Catch ex As Exception
                CustomMessageBox.Show(ex.Message,
                                      String.Format(CultureInfo.CurrentCulture, "{0} - {1}()",
                                                    ConstClassName,
                                                    NameOf(UpdateFilter)),
                                      MessageBoxButton.OK, MessageBoxImage.Warning)
            End Try

            Return ret
        End Function

        ''' <summary>
        ''' Raised only through OnPropertyChanged. Callers pass the property name as a plain string.
        ''' </summary>
        Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged
        Public Sub OnPropertyChanged(value As String)
            RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(value))
        End Sub
    End Class

    ''' <summary>
    ''' Describes one selectable filter file. It carries the pane it belongs to and the name shown
    ''' for it.
    ''' </summary>
    Public Class ClsSelectedFilterView
        Implements INotifyPropertyChanged

        Public Sub New(FilterBitOnLayerPane As ViewModel_FilterBitOnLayerPane, FileInfo As IO.FileInfo, DisplayName As String)
            MyBase.New
            Try
                Me.FilterBitOnLayerPane = FilterBitOnLayerPane
                Me.FileInfo = FileInfo
                ' Without a given display name, the file name minus its extension is used. Replace
                ' removes every occurrence of the extension text. Example: "a.csv.csv" with
                ' extension ".csv" becomes "a".
                If String.IsNullOrEmpty(DisplayName) Then
                    Me.DisplayName = Me.FileInfo.Name.Replace(Me.FileInfo.Extension, "")
                Else
                    Me.DisplayName = DisplayName
                End If
            Catch ex As Exception
                CustomMessageBox.Show(ex.Message, String.Format(CultureInfo.CurrentCulture, "{0} - Sub New()", NameOf(ClsNumericUpDownView)), MessageBoxButton.OK, MessageBoxImage.Warning)
            End Try
        End Sub

        ''' <summary>
        ''' These are auto-properties, so setting them raises no PropertyChanged. Only explicit
        ''' OnPropertyChanged calls notify.
        ''' </summary>
        Public Property FileInfo As IO.FileInfo
        Public Property FilterBitOnLayerPane As ViewModel_FilterBitOnLayerPane
        Public Property DisplayName As String

        Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged
        Public Sub OnPropertyChanged(value As String)
            RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(value))
        End Sub
    End Class

    ''' <summary>
    ''' Text-entry counterpart of ClsNumericUpDownView for a filter statement. Writing Text asks the
    ''' pane to refresh its filter.
    ''' </summary>
    Public Class ClsTextboxView
        Implements INotifyPropertyChanged

        Public Sub New(curExpressionView As ClsFilterStatementView)

            MyBase.New

            Try
                Me.FilterStatementView = curExpressionView
            Catch ex As Exception
                CustomMessageBox.Show(ex.Message, String.Format(CultureInfo.CurrentCulture, "{0} - Sub New()", NameOf(ClsNumericUpDownView)), MessageBoxButton.OK, MessageBoxImage.Warning)
            End Try

        End Sub

        Public Property FilterStatementView As ClsFilterStatementView
        ''' <summary>
        ''' Reached through FilterStatementView, the same way as in ClsNumericUpDownView.
        ''' </summary>
        Public ReadOnly Property FilterBitOnLayerPaneView As ViewModel_FilterBitOnLayerPane
            Get
                Return Me.FilterStatementView.FilterBitOnLayerPaneView
            End Get
        End Property

        ''' <summary>
        ''' Hidden until a caller sets this.
        ''' </summary>
        Private _Visibility As Visibility = Visibility.Collapsed
        Public Property Visibility As Visibility
            Set(value As Visibility)
                _Visibility = value
                Me.OnPropertyChanged("Visibility")
            End Set
            Get
                Return _Visibility
            End Get
        End Property

        ''' <summary>
        ''' Setting Values only raises change notification. Unlike Text, it does not trigger a
        ''' filter update.
        ''' </summary>
        Private _Values As Object
        Public Property Values As Object
            Set(value As Object)
                _Values = value
                Me.OnPropertyChanged("Values")
            End Set
            Get
                Return _Values
            End Get
        End Property

        Private _Text As String
        ''' <summary>
        ''' Same order as the numeric Value setter: store the text, update the pane, then notify. A
        ''' failed update does not block the notification.
        ''' </summary>
        Public Property Text As String
            Set(value As String)

                _Text = value
                Me.UpdateFilter()

                Me.OnPropertyChanged("Text")
            End Set
            Get
                Return _Text
            End Get
        End Property

        ''' <summary>
        ''' Returns True when the pane update succeeds. The Text setter ignores the result.
        ''' </summary>
        Private Function UpdateFilter() As Boolean
            Dim ret As Boolean = False
            Try
                Me.FilterBitOnLayerPaneView.UpdateFilter()
                ret = True

            Catch ex As Exception
                CustomMessageBox.Show(ex.Message,
                                      String.Format(CultureInfo.CurrentCulture, "{0} - {1}()",
                                                    NameOf(ClsNumericUpDownView),
                                                    NameOf(UpdateFilter)),
                                      MessageBoxButton.OK, MessageBoxImage.Warning)
            End Try

            Return ret
        End Function

        ''' <summary>
        ''' Notification is raised only through OnPropertyChanged, using the name the caller passes.
        ''' </summary>
        Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged
        Public Sub OnPropertyChanged(value As String)
            RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(value))
        End Sub
    End Class

End Namespace
