' Edits one condition of a filter expression in a WPF pane: the object property to test, the
' comparison operation, the value or values to compare against, and the connector that joins it to
' the next condition. A property list is built by reflection over the type named in TypeName.
' Choosing a property loads the operations its type supports. Choosing an operation rebuilds the
' value input views and picks the match type. Nearly every selection change calls back into the
' owning pane's UpdateFilter. The second constructor can rebuild the editor from a stored
' IFilterStatement, and GetValue/OperationValues read the entered values back as typed objects.
#Region "Imports"

Imports System.Collections.ObjectModel
Imports System.ComponentModel
Imports System.Globalization
Imports System.Reflection
Imports System.Windows
Imports Common.Localization
Imports Common.WpfCustomControlLib
Imports CSVToPCDConverter_NS.BitOnLayer.Resources

Imports LambdaExpressionBuilder.Common
Imports LambdaExpressionBuilder.Interfaces
Imports LambdaExpressionBuilder.Resources

#End Region 'Imports


Namespace ViewModel

''' <summary>
''' Each instance owns its value views, operation list and connector list. Those views are
''' recreated, not reused, whenever the selected property or operation changes.
''' </summary>
Public Class ClsFilterStatementView
    Inherits ExpressionItem

#Region "Properties"

   ''' <summary>
   ''' Set only by the parameterised constructor, from the BitOnLayer resources. There is no setter,
   ''' so it stays Nothing when the parameterless constructor is used.
   ''' </summary>
   Private _LocalizedExpression As String


   Public ReadOnly Property LocalizedExpression() As String
      Get
         Return _LocalizedExpression
      End Get
   End Property


   ''' <summary>
   ''' Leaves the pane, the localizers and the property collection unset; only the other constructor
   ''' loads them.
   ''' </summary>
   Public Sub New()
   End Sub

#Region "Shared Methods"

   ''' <summary>
   ''' The order of the steps matters. Properties and connectors are loaded first, then the stored
   ''' property, operation, values and connector are applied. Each selection setter rebuilds or
   ''' refreshes state that the following steps depend on.
   ''' </summary>
   Public Sub New(_StatementOrGroup As IFilterStatementOrGroup, FilterBitOnLayerPaneView As ViewModel_FilterBitOnLayerPane)
      MyBase.New()
      Try
         Me.FilterBitOnLayerPaneView = FilterBitOnLayerPaneView

         ' Both localizers are taken from the pane before any selection is made. The Boolean value
         ' views built when a property is selected read LocalizeBitOnLayer.
         Localize = Me.FilterBitOnLayerPaneView.CSVFeaturesPresenter.Localize
         _LocalizeBitOnLayer = FilterBitOnLayerPaneView.LocalizeBitOnLayer

         ' Must run before the property lookup below, which indexes the collection that
         ' LoadProperties creates. LoadConnectors preselects the first connector; the stored
         ' connector replaces it at the end.
         LoadProperties()
         LoadConnectors()

         _LocalizedExpression = BitOnLayerResource.Expression

         ' A group rather than a single statement stops here. Properties and connectors are
         ' loaded, but no property, operation or value is selected.
         Dim FilterStatement As IFilterStatement = TryCast(_StatementOrGroup, IFilterStatement)
         If FilterStatement Is Nothing Then Exit Sub

         ' Stored ids carry a type prefix that the collection keys here lack, e.g.
         ' "VM_BitOnLayer.X" becomes "X".
         Dim PropertyName = FilterStatement.PropertyId.Replace(String.Format("{0}.", "VM_BitOnLayer"), "")


         ' The setter runs LoadOperations, which selects the first supported operation and creates
         ' fresh value views for the property's type.
         SelectedPropertyItem = Properties(PropertyName)

         ' ClsOperation.Id holds the enum name, so it is compared with the stored operation's
         ' name. When there is not exactly one match, the first operation chosen by LoadOperations
         ' stays selected.
         Dim operations = OperationsCollection.Where(Function(o) String.Equals(o.Id, FilterStatement.Operation.ToString())).ToList()
         ' Selecting an operation recreates the value views. The stored values must therefore be
         ' written only after this line, or they would go into views that are about to be
         ' replaced.
         If operations.Count = 1 Then SelectedOperationsCollectionItem = operations.Item(0)

         ' A Nothing value, as stored for operations that take no values, leaves the value views
         ' as they are and the connector is still restored below.
         Dim objType As Type = If(FilterStatement.Value Is Nothing, Nothing, FilterStatement.Value.GetType())
         ' Non-Nothing only when the stored value is a list, as GetValue returns for two-value
         ' operations such as Between.
         Dim objList As IList = TryCast(FilterStatement.Value, IList)

         If objType Is Nothing Then
            ' No value to restore.
         ElseIf objType Is GetType(String) Then
            If objList IsNot Nothing Then Throw New Exception("Not yet supported GenericList for strings")

            ' Goes into the textbox view that CreateNewControl made visible for String properties.
            TextboxView.Text = CStr(FilterStatement.Value)

         ElseIf objType Is GetType(DateTime) Then
            ' The exception is caught below and shown as a warning, so the stored connector is not
            ' restored for this case.
            Throw New Exception("Not yet supported " & objType.ToString())
         ElseIf objType Is GetType(Integer) Then

            If objList IsNot Nothing Then
               For Each objValue As Object In objList
                  Select Case objList.IndexOf(objValue)
                     Case 0
                        NumericUpDownFirstValueView.Value = objValue
                     Case 1
                        NumericUpDownSecondValueView.Value = objValue
                  End Select
               Next
            Else
               ' A single Integer fills only the first numeric view.
               NumericUpDownFirstValueView.Value = FilterStatement.Value
            End If

         ElseIf objType Is GetType(Boolean) Then
            ' Boolean values are shown as the localized true and false strings. These are the same
            ' strings CreateNewControl puts into the combobox Values, so the selection matches an
            ' existing entry.
            If CBool(FilterStatement.Value) Then
               ComboboxEnumView.SelectedEnumItem = LocalizeBitOnLayer.BoolValueTrue
            Else
               ComboboxEnumView.SelectedEnumItem = LocalizeBitOnLayer.BoolValueFalse
            End If

         ElseIf objType.IsEnum Then
            ' For enum properties the combobox Values come from Enum.GetValues, so the stored enum
            ' value itself is selected.
            ComboboxEnumView.SelectedEnumItem = FilterStatement.Value

         ElseIf objType Is GetType(List(Of Integer)) Then
            ' Only a list of exactly two elements is restored, into the first and second numeric
            ' views. Any other count leaves the freshly created views as they are.
            Dim objListOfInt As List(Of Integer) = TryCast(FilterStatement.Value, List(Of Integer))
            If objListOfInt IsNot Nothing Then
               If objListOfInt.Count = 2 Then
                  NumericUpDownFirstValueView.Value = objListOfInt.Item(0)
                  NumericUpDownSecondValueView.Value = objListOfInt.Item(1)
               End If
            End If
         Else
            ' Any other value type ends construction here through the catch below, and the stored
            ' connector is not restored.
            Throw New Exception("Not yet supported Type: " & objType.ToString())
         End If


         ' LoadConnectors adds one item per Connector enum value, so at most one item can match
         ' the stored connector.
         SelectedItemConnectorCollection = ConnectorsCollection.Where(Function(x) x.Connector = FilterStatement.Connector).SingleOrDefault()


      Catch ex As Exception
         ' Any failure in the steps above is reported in a message box. The instance keeps
         ' whatever state was set up to that point.
         Dim caption As String = String.Format(CultureInfo.CurrentCulture, "{0} - Sub New()", NameOf(ClsFilterStatementView))
         CustomMessageBox.Show(ex.Message, caption, MessageBoxButton.OK, MessageBoxImage.Warning)
      End Try


   End Sub

#End Region 'Shared Methods

   Public Property Localize As CSVConverterView.ViewModel.LocalizeCSV


#End Region 'Properties


   Private _LocalizeBitOnLayer As BitOnLayer.Resources.ClsLocalizeBitOnLayer

   ''' <summary>
   ''' Supplies the BoolValueTrue and BoolValueFalse strings that stand for Boolean values in the
   ''' combobox.
   ''' </summary>
   Public ReadOnly Property LocalizeBitOnLayer() As BitOnLayer.Resources.ClsLocalizeBitOnLayer
      Get
         Return _LocalizeBitOnLayer
      End Get
   End Property

#Region "Construction and Destruction"

   Private _IndexInExpressionList As Integer


   ''' <summary>
   ''' Raises change notification so bindings follow when the pane renumbers its statements. It is
   ''' not read within this class.
   ''' </summary>
   Public Property IndexInExpressionList() As Integer
      Get
         Return _IndexInExpressionList
      End Get
      Set(ByVal value As Integer)
         _IndexInExpressionList = value
         OnPropertyChanged("IndexInExpressionList")
      End Set
   End Property

   Private _typeName As String = "CSVToPCDConverter_NS.ViewModel.ViewModel_BitOnLayer"

   <CategoryAttribute("Data")>
    Public Property TypeName() As String
      Get
         ' Assigning Nothing does not clear the name; the getter falls back to the default type
         ' name that LoadProperties resolves.
         Return If(_typeName, "CSVToPCDConverter_NS.ViewModel.ViewModel_BitOnLayer")
      End Get
      Set(ByVal value As String)
         _typeName = value
         OnPropertyChanged("TypeName")
      End Set
   End Property

   ''' <summary>
   ''' Receives every UpdateFilter call made by the selection setters in this class.
   ''' </summary>
   Public Property FilterBitOnLayerPaneView As ViewModel_FilterBitOnLayerPane

#End Region 'Construction and Destruction

#Region "Properties"

   Private _NumericUpDownFirstValueView As ClsNumericUpDownView

   ''' <summary>
   ''' Replaced by CreateNewControl on every rebuild. The change notification lets bindings switch
   ''' to the new instance.
   ''' </summary>
   Public Property NumericUpDownFirstValueView() As ClsNumericUpDownView
      Get
         Return _NumericUpDownFirstValueView
      End Get
      Set(ByVal value As ClsNumericUpDownView)
         _NumericUpDownFirstValueView = value
         OnPropertyChanged("NumericUpDownFirstValueView")
      End Set
   End Property

   Private _ComboboxEnumView As ClsComboboxView

   Public Property ComboboxEnumView() As ClsComboboxView
      Get
         Return _ComboboxEnumView
      End Get
      Set(ByVal value As ClsComboboxView)
         _ComboboxEnumView = value
         OnPropertyChanged("ComboboxEnumView")
      End Set
   End Property

   Private _NumericUpDownSecondValueView As ClsNumericUpDownView

   ''' <summary>
   ''' Shown only when the selected operation accepts two or more values.
   ''' </summary>
   Public Property NumericUpDownSecondValueView() As ClsNumericUpDownView
      Get
         Return _NumericUpDownSecondValueView
      End Get
      Set(ByVal value As ClsNumericUpDownView)
         _NumericUpDownSecondValueView = value
         OnPropertyChanged("NumericUpDownSecondValueView")
      End Set
   End Property

   Private _TextboxView As ClsTextboxView

   Public Property TextboxView() As ClsTextboxView
      Get
         Return _TextboxView
      End Get

      Set(ByVal value As ClsTextboxView)
         _TextboxView = value
         OnPropertyChanged("TextboxView")
      End Set
   End Property

   Private _properties As LambdaExpressionBuilder.Interfaces.IPropertyCollection

   ''' <summary>
   ''' LoadProperties writes the backing field directly, so loading it raises no change
   ''' notification.
   ''' </summary>
   Public Property Properties() As LambdaExpressionBuilder.Interfaces.IPropertyCollection
      Get
         Return _properties
      End Get
      Set(ByVal value As LambdaExpressionBuilder.Interfaces.IPropertyCollection)
         _properties = value
         OnPropertyChanged("Properties")
      End Set
   End Property

   Private _SupportedOperations As Array

   Public Property SupportedOperations() As Array
      Get
         Return _SupportedOperations
      End Get
      Set(ByVal value As Array)
         _SupportedOperations = value
         OnPropertyChanged("SupportedOperations")
      End Set
   End Property

   Private _OperationProperties As LambdaExpressionBuilder.Interfaces.IPropertyCollection

   Public Property OperationProperties() As LambdaExpressionBuilder.Interfaces.IPropertyCollection
      Get
         Return _OperationProperties
      End Get
      Set(ByVal value As LambdaExpressionBuilder.Interfaces.IPropertyCollection)
         _OperationProperties = value
         OnPropertyChanged("OperationProperties")
      End Set
   End Property

   Private _SupportedOperationList As List(Of Operation)

   ''' <summary>
   ''' Filled by LoadOperations from OperationHelper.SupportedOperations for the selected property's
   ''' type.
   ''' </summary>
   Public Property SupportedOperationList() As List(Of Operation)
      Get
         Return _SupportedOperationList
      End Get
      Set(ByVal value As List(Of Operation))
         _SupportedOperationList = value
         OnPropertyChanged("SupportedOperationList")
      End Set
   End Property

   Private _AllowedMatchTypesArray As Array

   ''' <summary>
   ''' Filled by LoadMatchTypes for the selected operation.
   ''' </summary>
   Public Property AllowedMatchTypesArray() As Array
      Get
         Return _AllowedMatchTypesArray
      End Get
      Set(ByVal value As Array)
         _AllowedMatchTypesArray = value
         OnPropertyChanged("AllowedMatchTypesArray")
      End Set
   End Property

   ''' <summary>
   ''' Strips the type prefix, e.g. an Id of "VM_BitOnLayer.X" yields "X". LoadOperations uses this
   ''' value as its key into the property collection.
   ''' </summary>
   Public ReadOnly Property SelectedPropertyID() As String
      Get
         Dim result As String = String.Empty

         If SelectedPropertyItem IsNot Nothing Then result = SelectedPropertyItem.Id.Replace("VM_BitOnLayer.", "")

         Return result
      End Get
   End Property

   Private _SelectedPropertyItem As LambdaExpressionBuilder.Resources.Property

   Public Property SelectedPropertyItem() As LambdaExpressionBuilder.Resources.Property
      Get
         Return _SelectedPropertyItem
      End Get
      Set(ByVal value As LambdaExpressionBuilder.Resources.Property)
         ' The operations and value views are rebuilt for the new property's type before the pane
         ' refreshes. Rebuilding also discards any values entered for the previous property.
         _SelectedPropertyItem = value
         LoadOperations()
         UpdateFilter()
         OnPropertyChanged("SelectedPropertyItem")
      End Set
   End Property

   Private _SelectedOperationItem As Object

   ''' <summary>
   ''' Changing this only refreshes the pane. Rebuilding the value views goes through
   ''' SelectedOperationsCollectionItem.
   ''' </summary>
   Public Property SelectedOperationItem() As Object
      Get
         Return _SelectedOperationItem
      End Get
      Set(ByVal value As Object)
         _SelectedOperationItem = value
         UpdateFilter()
         OnPropertyChanged("SelectedOperationItem")
      End Set
   End Property

   ''' <summary>
   ''' Requires an operation item to be selected, because SelectedOperation reads it directly.
   ''' </summary>
   Public ReadOnly Property SelectedOperationID() As String
      Get
         Return SelectedOperation.ToString()
      End Get
   End Property

   Public ReadOnly Property SelectedConnectorID() As String
      Get
         Return SelectedConnector.ToString()
      End Get
   End Property

   Private _SelectedItemConnectorCollection As ClsConnector

   Public Property SelectedItemConnectorCollection() As ClsConnector
      Get
         Return _SelectedItemConnectorCollection
      End Get
      Set(ByVal value As ClsConnector)
         _SelectedItemConnectorCollection = value
         ' Keeps SelectedConnector in step with the chosen item, which in turn refreshes the pane.
         ' The value must not be Nothing, since its Connector is read straight away.
         SelectedConnector = value.Connector
         OnPropertyChanged("SelectedItemConnectorCollection")
      End Set
   End Property

   ''' <summary>
   ''' Starts as an empty collection; LoadConnectors replaces it as a whole.
   ''' </summary>
   Private _ConnectorsCollection As ObservableCollection(Of ClsConnector) = New ObservableCollection(Of ClsConnector)()

   Public Property ConnectorsCollection() As ObservableCollection(Of ClsConnector)
      Get
         Return _ConnectorsCollection
      End Get
      Set(ByVal value As ObservableCollection(Of ClsConnector))
         _ConnectorsCollection = value
         OnPropertyChanged("ConnectorsCollection")
      End Set
   End Property

   Private _SelectedOperationsCollectionItem As ClsOperation

   Public Property SelectedOperationsCollectionItem() As ClsOperation
      Get
         Return _SelectedOperationsCollectionItem
      End Get
      Set(ByVal value As ClsOperation)
         _SelectedOperationsCollectionItem = value
         ' Assigning Nothing, for example when a bound list clears its selection, only stores it
         ' and skips the rebuild and refresh.
         If value IsNot Nothing Then
            LoadValueControls()
            UpdateFilter()
         End If

         OnPropertyChanged("SelectedOperationsCollectionItem")

      End Set
   End Property

   ''' <summary>
   ''' Requires an operation item to be selected. GetValue, OperationValues and LoadMatchTypes all
   ''' read the operation through this property.
   ''' </summary>
   Public ReadOnly Property SelectedOperation() As Operation
      Get
         Return SelectedOperationsCollectionItem.Operation
      End Get
   End Property

   Private _SelectedMatchTypeItem As LambdaExpressionBuilder.Common.MatchType

   Public Property SelectedMatchTypeItem() As LambdaExpressionBuilder.Common.MatchType
      Get
         Return _SelectedMatchTypeItem
      End Get
      Set(ByVal value As LambdaExpressionBuilder.Common.MatchType)
         ' Changing this refreshes the pane but does not change the number of value views, because
         ' those calls use the MatchType property below.
         _SelectedMatchTypeItem = value
         UpdateFilter()
         OnPropertyChanged("SelectedMatchTypeItem")
      End Set
   End Property

   Private _SelectedConnector As LambdaExpressionBuilder.Common.Connector

   Public Property SelectedConnector() As LambdaExpressionBuilder.Common.Connector
      Get
         Return _SelectedConnector
      End Get
      Set(ByVal value As LambdaExpressionBuilder.Common.Connector)
         _SelectedConnector = value
         UpdateFilter()
         OnPropertyChanged("SelectedConnector")
      End Set
   End Property

   ''' <summary>
   ''' Always Undefined, and it is what both NumberOfValuesAcceptable calls in this class receive.
   ''' </summary>
   Public ReadOnly Property MatchType() As LambdaExpressionBuilder.Common.MatchType
      Get
         Return LambdaExpressionBuilder.Common.MatchType.Undefined
      End Get
   End Property

   Public ReadOnly Property Connector() As LambdaExpressionBuilder.Common.Connector
      Get
         ' Parses the enum name back into the enum, giving the same value as SelectedConnector.
         Return CType([Enum].Parse(GetType(LambdaExpressionBuilder.Common.Connector), SelectedConnector.ToString()), LambdaExpressionBuilder.Common.Connector)
      End Get
   End Property

   Private _ThisPropertyType As Type

   Public Property ThisPropertyType() As Type
      Get
         Return _ThisPropertyType
      End Get
      Set(ByVal value As Type)
         _ThisPropertyType = value
      End Set
   End Property

   Private _OperationsCollection As ObservableCollection(Of ClsOperation) = New ObservableCollection(Of ClsOperation)()

   Public Property OperationsCollection() As ObservableCollection(Of ClsOperation)
      Get
         Return _OperationsCollection
      End Get
      Set(ByVal value As ObservableCollection(Of ClsOperation))
         _OperationsCollection = value
         OnPropertyChanged("OperationsCollection")
      End Set
   End Property

#End Region 'Properties

#Region "Classes"

   ''' <summary>
   ''' One connector choice for binding. Id is the enum name, Name is the description from the
   ''' Connectors resources, and Connector is the enum value itself.
   ''' </summary>
   Public Class ClsConnector

      Public Sub New(sId As String, sName As String, oConnector As LambdaExpressionBuilder.Common.Connector)
         Me.Id = sId
         Me.Name = sName
         Me.Connector = oConnector
      End Sub

      Public Property Id() As String
      Public Property Name() As String
      Public Property Connector As LambdaExpressionBuilder.Common.Connector

   End Class

   ''' <summary>
   ''' One operation choice for binding. Id is the enum name that the constructor matches stored
   ''' operations against, and Name is the localized description.
   ''' </summary>
   Public Class ClsOperation

      Public Sub New(sId As String, sName As String, oOperation As LambdaExpressionBuilder.Common.Operation)
         Me.Id = sId
         Me.Name = sName
         Me.Operation = oOperation
      End Sub

      Public Property Id() As String
      Public Property Name() As String
      Public Property Operation As LambdaExpressionBuilder.Common.Operation

   End Class

#End Region 'Classes

#Region "Methods"

   ''' <summary>
   ''' Lists every value of the Connector enum with its resource description and selects the first.
   ''' Selecting it sets SelectedConnector and refreshes the pane.
   ''' </summary>
   Public Sub LoadConnectors()
      Try
         Dim ConnectorCollection = New ObservableCollection(Of ClsConnector)


         For Each oConnector As LambdaExpressionBuilder.Common.Connector In CType([Enum].GetValues(GetType(LambdaExpressionBuilder.Common.Connector)), LambdaExpressionBuilder.Common.Connector())
            Dim sId As String = oConnector.ToString
            Dim sDescription As String = oConnector.GetDescription(BitOnLayer.Resources.Connectors.ResourceManager)
            Dim oExpConn = New ClsConnector(sId, sDescription, oConnector)
            ConnectorCollection.Add(oExpConn)
         Next
         ' The whole collection is swapped in at once, so bindings get a single change
         ' notification instead of one per item.
         ConnectorsCollection = ConnectorCollection

         If ConnectorsCollection.Count > 0 Then SelectedItemConnectorCollection = ConnectorsCollection.Item(0)
      Catch ex As Exception
         Dim caption As String = String.Format(CultureInfo.CurrentCulture, "{0} - {1}()", NameOf(ClsFilterStatementView), "LoadConnectors")
         CustomMessageBox.Show(ex.Message, caption, MessageBoxButton.OK, MessageBoxImage.Warning)

      End Try

   End Sub

   ''' <summary>
   ''' Returns what GetValue reads from the views, or Nothing when the selected operation accepts no
   ''' values. For example, a count of 0 yields Nothing even though GetValue still runs.
   ''' </summary>
   Public Function OperationValues() As Object
      Dim result As Object = Nothing
      Try

         Dim numberOfValues As Integer = New LambdaExpressionBuilder.Helpers.OperationHelper().NumberOfValuesAcceptable(SelectedOperation,
                                                                                                  MatchType)
         ' A count of -1 from the helper is treated as one value, the same way LoadValueControls
         ' treats it.
         If numberOfValues = -1 Then numberOfValues = 1

         Dim objValueslist As Object = GetValue()

         If numberOfValues > 0 Then result = objValueslist
      Catch ex As Exception
         Dim caption As String = String.Format(CultureInfo.CurrentCulture, "{0} - {1}()", NameOf(ClsFilterStatementView), "OperationValues")
         CustomMessageBox.Show(ex.Message, caption, MessageBoxButton.OK, MessageBoxImage.Warning)

      End Try
      Return result

   End Function

   ''' <summary>
   ''' Resolves TypeName by reflection and builds the property collection with display names from
   ''' the BitOnLayer resources.
   ''' </summary>
   Public Sub LoadProperties()
      Try
         ' Passing True makes an unknown type name throw. The catch then reports it and
         ' _properties keeps its previous content.
         Dim instanceType = Type.GetType(TypeName, True)
         _properties = New LambdaExpressionBuilder.Resources.PropertyCollection(instanceType, BitOnLayerResource.ResourceManager)

         _properties.ToList()
      Catch ex As Exception
         Dim caption As String = String.Format(CultureInfo.CurrentCulture, "{0} - {1}()", NameOf(ClsFilterStatementView), "LoadProperties")
         CustomMessageBox.Show(ex.Message, caption, MessageBoxButton.OK, MessageBoxImage.Warning)

      End Try

   End Sub

   ''' <summary>
   ''' Reads the visible views into a value of the selected property's type. One value is returned
   ''' unwrapped; two values come back as a typed list; no property or no value gives Nothing.
   ''' </summary>
   Private Function GetValue() As Object
      Dim result As Object = Nothing

      Try

         If SelectedPropertyItem Is Nothing Then
            result = Nothing
         Else
            Dim objProperty As LambdaExpressionBuilder.Resources.Property = _properties(SelectedPropertyItem.Id)
            ' Nullable properties are handled by their underlying type, e.g. a property of type
            ' Integer? is read as Integer.
            Dim objPropertyType As Type = If(Nullable.GetUnderlyingType(objProperty.Info.PropertyType), objProperty.Info.PropertyType)
            ' A List(Of T) of the property type is created, so a two-value result has the same
            ' element type that the constructor checks when it restores values.
            Dim objValues As IList = CType(Activator.CreateInstance(GetType(List(Of )).MakeGenericType(objPropertyType)), IList)

            If (objPropertyType Is GetType(String)) Then
               objValues.Add(TextboxView.Text)
            ElseIf (objPropertyType Is GetType(DateTime)) Then
               Throw New Exception("Not yet supported " & objPropertyType.ToString)
            ElseIf (objPropertyType Is GetType(Integer)) Then
               objValues.Add(Convert.ToInt32(NumericUpDownFirstValueView.Value))
               ' Only Between takes the second numeric view. For example, 3 and 7 give a List(Of
               ' Integer) of 3 and 7, while other operations give just 3.
               Select Case SelectedOperation
                  Case Operation.Between
                     objValues.Add(Convert.ToInt32(NumericUpDownSecondValueView.Value))
               End Select
            ElseIf (objPropertyType Is GetType(Double) OrElse
                    objPropertyType Is GetType(Single) OrElse
                    objPropertyType Is GetType(Decimal)) Then
               ' The numeric view value passes through Decimal and is then converted to the
               ' property's own type, e.g. 2.5 becomes Single 2.5 for a Single property.
               objValues.Add(Convert.ChangeType(Convert.ToDecimal(NumericUpDownFirstValueView.Value), objPropertyType, CultureInfo.CurrentCulture))
               Select Case SelectedOperation
                  Case Operation.Between
                     objValues.Add(Convert.ChangeType(Convert.ToDecimal(NumericUpDownSecondValueView.Value), objPropertyType, CultureInfo.CurrentCulture))
               End Select
            ElseIf (objPropertyType Is GetType(Boolean)) Then
               Dim boolVal As Boolean = False
               ' Tries the shown text as a plain Boolean first. Otherwise only text equal to the
               ' localized true string gives True, and any other selection gives False.
               If Boolean.TryParse(CStr(ComboboxEnumView.SelectedEnumItem), boolVal) Then
                  objValues.Add(boolVal)
               Else
                  If Object.Equals(ComboboxEnumView.SelectedEnumItem, LocalizeBitOnLayer.BoolValueTrue) Then boolVal = True
                  objValues.Add(boolVal)
               End If


            ElseIf (objPropertyType.IsEnum) Then
               If ComboboxEnumView.SelectedEnumItem IsNot Nothing Then
                  ' Converts the selected item back to the property's enum type. With no
                  ' selection, the list stays empty and the result is Nothing.
                  objValues.Add([Enum].ToObject(objProperty.Info.PropertyType, ComboboxEnumView.SelectedEnumItem))
               End If
            End If

            ' With a single element, e.g. a list holding 5, the value 5 itself is returned rather
            ' than the list.
            If objValues.Count > 0 Then
               If objValues.Count = 1 Then
                  result = objValues(0)
               Else
                  result = objValues
               End If
            Else
               result = Nothing
            End If

         End If
      Catch ex As Exception
         Dim caption As String = String.Format(CultureInfo.CurrentCulture, "{0} - {1}()", NameOf(ClsFilterStatementView), "GetValue")
         CustomMessageBox.Show(ex.Message, caption, MessageBoxButton.OK, MessageBoxImage.Warning)
      End Try
      Return result

   End Function

   ''' <summary>
   ''' Rebuilds the operation choices for the selected property's type and selects the first one.
   ''' That selection recreates the value views and refreshes the pane.
   ''' </summary>
   Private Sub LoadOperations()
      Try
         Dim type As Type = _properties.Item(SelectedPropertyID).Info.PropertyType

         'The type variable contains the type of property

         Dim operationHelper As LambdaExpressionBuilder.Helpers.OperationHelper = New LambdaExpressionBuilder.Helpers.OperationHelper()

         ' The helper decides which operations fit the property's declared type.
         SupportedOperationList = operationHelper.SupportedOperations(type)


         'Create the ObservableCollection for the operations
         Dim newOperations As ObservableCollection(Of ClsOperation) =
                 New ObservableCollection(Of ClsOperation)

         'Populate the ObservableCollection with the operations
         For Each supportedOperation As Operation In SupportedOperationList
            Dim sId As String = supportedOperation.ToString
            Dim sDescription As String = supportedOperation.GetDescription(BitOnLayer.Resources.Operations.ResourceManager)

            Dim oExpConn = New ClsOperation(sId, sDescription, supportedOperation)

            newOperations.Add(oExpConn)

         Next
         OperationsCollection = newOperations

         ' Selecting the first operation already runs LoadValueControls and UpdateFilter through
         ' the setter.
         If OperationsCollection.Count > 0 Then SelectedOperationsCollectionItem = OperationsCollection.Item(0)
         ' Runs again after the selection, so the value views are rebuilt once more for the chosen
         ' operation.
         LoadValueControls()
      Catch ex As Exception
         Dim caption As String = String.Format(CultureInfo.CurrentCulture, "{0} - {1}()", NameOf(ClsFilterStatementView), "LoadOperations")
         CustomMessageBox.Show(ex.Message, caption, MessageBoxButton.OK, MessageBoxImage.Warning)
      End Try
   End Sub

   ''' <summary>
   ''' Resets the match type for the selected operation, then recreates the value views sized to the
   ''' number of values the operation accepts.
   ''' </summary>
   Private Sub LoadValueControls()
      Try

         LoadMatchTypes()

         'Get the number of values
         Dim numberOfValues As Integer = New LambdaExpressionBuilder.Helpers.OperationHelper().NumberOfValuesAcceptable(SelectedOperationsCollectionItem.Operation, MatchType)

         ' A count of -1 from the helper is treated as a single value.
         If numberOfValues = -1 Then numberOfValues = 1

         'Create new controls
         CreateNewControl(numberOfValues)

      Catch ex As Exception
         Dim caption As String = String.Format(CultureInfo.CurrentCulture, "{0} - {1}()", NameOf(ClsFilterStatementView), "LoadValueControls")
         CustomMessageBox.Show(ex.Message, caption, MessageBoxButton.OK, MessageBoxImage.Warning)
      End Try
   End Sub

   ''' <summary>
   ''' Replaces all four value views with new instances and makes only the ones that fit the
   ''' property type visible. The returned control is Nothing on every path; callers rely only on
   ''' these side effects.
   ''' </summary>
   Private Function CreateNewControl(ByVal numberOfValues As Integer) As System.Windows.Controls.Control
      Dim objResult As System.Windows.Controls.Control = Nothing

      Try

         Dim objPropertyInfo As PropertyInfo = _properties.Item(SelectedPropertyItem.Id).Info

         Dim objPropertyType As Type = If(Nullable.GetUnderlyingType(objPropertyInfo.PropertyType), objPropertyInfo.PropertyType)
         Dim oNewControl As System.Windows.Controls.Control = Nothing

         ' New instances mean any previously entered values are discarded, which is why the
         ' constructor restores stored values only after the last rebuild.
         NumericUpDownFirstValueView = New ClsNumericUpDownView(Me)
         NumericUpDownSecondValueView = New ClsNumericUpDownView(Me)
         ComboboxEnumView = New ClsComboboxView(Me)
         TextboxView = New ClsTextboxView(Me)

         ' Boolean and enum properties share the combobox. Boolean lists the localized true and
         ' false strings, and GetValue and the constructor map those strings back to Boolean
         ' values.
         If objPropertyType.IsEnum OrElse objPropertyType Is GetType(Boolean) Then

            If (objPropertyType Is GetType(Boolean)) Then
               ComboboxEnumView.Values = {LocalizeBitOnLayer.BoolValueTrue, LocalizeBitOnLayer.BoolValueFalse}
            Else
               ComboboxEnumView.Values = System.Enum.GetValues(objPropertyType)
            End If
            ComboboxEnumView.Visibility = Windows.Visibility.Visible
            ' The first entry is preselected, so a Boolean property starts as the localized true
            ' string.
            ComboboxEnumView.SelectedEnumItem = DirectCast(ComboboxEnumView.Values, Array).GetValue(0)
            Return Nothing

         ElseIf (objPropertyType Is GetType(String)) Then
            TextboxView.Visibility = Windows.Visibility.Visible
            Return Nothing

         ElseIf (objPropertyType Is GetType(DateTime)) Then
            ' DateTime gets no visible view, and GetValue raises an exception for it.
            Return Nothing

         ElseIf (objPropertyType Is GetType(Integer) OrElse
                 objPropertyType Is GetType(Double) OrElse
                 objPropertyType Is GetType(Single) OrElse
                 objPropertyType Is GetType(Decimal)) Then
            ' Visibility follows the accepted count, e.g. Between accepting 2 shows both numeric
            ' views, while 1 shows only the first.
            If numberOfValues >= 1 Then
               NumericUpDownFirstValueView.Visibility = Windows.Visibility.Visible
            End If

            If numberOfValues >= 2 Then
               NumericUpDownSecondValueView.Visibility = Windows.Visibility.Visible
            End If
            Return Nothing

         Else

            ' Any other type refreshes the pane and then ends in the exception below, because no
            ' control is ever assigned.
            UpdateFilter()

            If oNewControl Is Nothing Then
               Throw New Exception("Type not supported")
            Else
               Return oNewControl
            End If
         End If


      Catch ex As Exception
         Dim caption As String = String.Format(CultureInfo.CurrentCulture, "{0} - {1}()", NameOf(ClsFilterStatementView), "CreateNewControl")
         CustomMessageBox.Show(ex.Message, caption, MessageBoxButton.OK, MessageBoxImage.Warning)
      End Try
      Return objResult

   End Function

   ''' <summary>
   ''' Publishes the match types allowed for the selected operation and selects the first, which
   ''' refreshes the pane. An empty list leaves the previous selection as it is.
   ''' </summary>
   Private Sub LoadMatchTypes()
      Try
         Dim allowedMatchTypes As List(Of LambdaExpressionBuilder.Common.MatchType) =
                 New LambdaExpressionBuilder.Helpers.OperationHelper().AllowedMatchTypes(SelectedOperation)

         AllowedMatchTypesArray = allowedMatchTypes.ToArray()

         'Set the SelectedMatchType property to primitive value according to required logic
         If allowedMatchTypes.Count > 0 Then SelectedMatchTypeItem = allowedMatchTypes(0)
      Catch ex As Exception
         Dim caption As String = String.Format(CultureInfo.CurrentCulture, "{0} - {1}()", NameOf(ClsFilterStatementView), "LoadMatchTypes")
         CustomMessageBox.Show(ex.Message, caption, MessageBoxButton.OK, MessageBoxImage.Warning)

      End Try
   End Sub


   ''' <summary>
   ''' Every selection setter ends here, so the pane's filter is rebuilt after each change,
   ''' including several times during construction.
   ''' </summary>
   Private Sub UpdateFilter()
      Try
         FilterBitOnLayerPaneView.UpdateFilter()
      Catch ex As Exception
         Dim caption As String = String.Format(CultureInfo.CurrentCulture, "{0} - {1}()", NameOf(ClsNumericUpDownView), "UpdateFilter")
         CustomMessageBox.Show(ex.Message, caption, MessageBoxButton.OK, MessageBoxImage.Warning)
      End Try
   End Sub
#End Region 'Methods

End Class
End Namespace
