' Hosts a property grid that rebuilds itself whenever a RefreshPropertyGridMessage arrives, so
' that property categories show localized text. On each message, RefreshPropertyGridControl
' registers LocalizedTypeDescriptionProvider once per selected object's type and clears the
' TypeDescriptor caches. It then detaches the object and re-attaches it later through the
' dispatcher. The provider hands out LocalizedTypeDescriptor, which wraps every property in
' LocalizedPropertyDescriptor. That descriptor resolves its category text once when built and
' passes value access to the original descriptor. The set of registered types is Shared, so
' registration is counted across all instances of the control.
Imports System.ComponentModel
Imports System.Windows.Controls
Imports Common.Localization.CSVConverterView.Localize
Imports CommunityToolkit.Mvvm.Messaging
Imports CSVToPCDConverter_NS.Messages

Class UcPropertyGrid
    Inherits UserControl

    ' Types that already have a LocalizedTypeDescriptionProvider registered.
    Private Shared ReadOnly _localizedTypes As New HashSet(Of Type)()

    ''' <summary>
    ''' Registration goes through WeakReferenceMessenger, so the messenger holds the control only
    ''' weakly; the handler ignores the message content.
    ''' </summary>
    Sub New()

        ' Dieser Aufruf ist für den Designer erforderlich.
        ' Fügen Sie Initialisierungen nach dem InitializeComponent()-Aufruf hinzu.
        InitializeComponent()

        'Register RefreshPropertyGridMessage() 
        WeakReferenceMessenger.Default.Register(Of RefreshPropertyGridMessage)(Me,
                                                                                Sub(recipient, message)
                                                                                    RefreshPropertyGridControl()
                                                                                End Sub)

    End Sub

    ''' <summary>
    ''' Rebuilds the grid in two phases: it clears caches and detaches the object synchronously,
    ''' then restores the object and view mode in a deferred dispatcher call.
    ''' </summary>
    Private Sub RefreshPropertyGridControl()

        Dim MethodeName As String = String.Format("{0} - {1}", "UcPropertyGrid", "RefreshPropertyGridControl")

        ' Returns early when there is no grid or no selected object, so no provider is registered
        ' in those cases.
        If PropertyGridControl Is Nothing Then Exit Sub

        Try
            Dim selectedObj = PropertyGridControl.SelectedObject
            If selectedObj Is Nothing Then Exit Sub

            Dim objType = selectedObj.GetType()

            ' Expansion-State merken
            Dim isCategorized = PropertyGridControl.IsCategorized

            ' The provider, registered once per type, wraps the type's original provider, so the
            ' existing descriptors stay underneath the localized ones.
            If _localizedTypes.Add(objType) Then
                ' The current provider is read before AddProvider, so the new provider wraps the
                ' existing one and not itself; on a second refresh for the same type, Add returns
                ' False and this is skipped.
                Dim provider = New LocalizedTypeDescriptionProvider(
                TypeDescriptor.GetProvider(objType))
                TypeDescriptor.AddProvider(provider, objType)
            End If

            ' PropertyDescriptor-Cache leeren
            TypeDescriptor.Refresh(objType)
            ' Both the type-level and instance-level caches are cleared, so the next property
            ' query builds fresh LocalizedPropertyDescriptor objects that resolve categories in
            ' the current UI culture.
            TypeDescriptor.Refresh(selectedObj)

            ' ========== UI-Update ==========
            ' WICHTIG: NICHT kurz vorher gucken!!!!!!
            PropertyGridControl.SelectedObject = Nothing

            ' Switching to the flat view and forcing a layout pass makes the grid drop its old
            ' category layout before the object is shown again.
            PropertyGridControl.IsCategorized = False
            PropertyGridControl.UpdateLayout()


            ' Runs at Loaded priority, after the pending layout work, and restores the categorized
            ' mode captured before it was switched off.
            Me.Dispatcher.BeginInvoke(
            Sub()
                PropertyGridControl.IsCategorized = isCategorized
                PropertyGridControl.SelectedObject = selectedObj

                PropertyGridControl.RefreshLocalization()

                PropertyGridControl.UpdateLayout()
            End Sub,
            Windows.Threading.DispatcherPriority.Loaded)

        Catch ex As Exception

        End Try

    End Sub

#Region "PropertyGrid provider to override the names of properties and descriptions"

    ''' <summary>
    ''' Each GetTypeDescriptor call returns a new LocalizedTypeDescriptor over the parent provider's
    ''' descriptor for the same type and instance.
    ''' </summary>
    Private Class LocalizedTypeDescriptionProvider
        Inherits TypeDescriptionProvider

        Private ReadOnly _parent As TypeDescriptionProvider

        Public Sub New(parent As TypeDescriptionProvider)
            MyBase.New(parent)
            _parent = parent
        End Sub

        Public Overrides Function GetTypeDescriptor(objectType As Type, instance As Object) As ICustomTypeDescriptor
            Return New LocalizedTypeDescriptor(_parent.GetTypeDescriptor(objectType, instance))
        End Function

    End Class

    ''' <summary>
    ''' Forwards everything to the parent descriptor except the property lists, which are wrapped.
    ''' </summary>
    Private Class LocalizedTypeDescriptor
        Inherits CustomTypeDescriptor

        Public Sub New(parent As ICustomTypeDescriptor)
            MyBase.New(parent)
        End Sub

        Public Overrides Function GetProperties() As PropertyDescriptorCollection
            Return WrapProperties(MyBase.GetProperties())
        End Function

        Public Overrides Function GetProperties(attributes() As Attribute) As PropertyDescriptorCollection
            Return WrapProperties(MyBase.GetProperties(attributes))
        End Function

        ''' <summary>
        ''' Keeps the count and order of the input; an empty collection yields an empty one, and
        ''' each call creates new wrappers.
        ''' </summary>
        Private Function WrapProperties(properties As PropertyDescriptorCollection) As PropertyDescriptorCollection
            Dim l As New List(Of PropertyDescriptor)

            For Each p As PropertyDescriptor In properties
                l.Add(New LocalizedPropertyDescriptor(p))
            Next

            Return New PropertyDescriptorCollection(l.ToArray())
        End Function

    End Class

    Private Class LocalizedPropertyDescriptor
        Inherits PropertyDescriptor

        Private ReadOnly _baseDescriptor As PropertyDescriptor

        Private ReadOnly _localizedCategory As String

        Public Sub New(baseDescriptor As PropertyDescriptor)
            ' The base constructor copies name and attributes from the wrapped descriptor, so
            ' members not overridden here keep the original values.
            MyBase.New(baseDescriptor)
            _baseDescriptor = baseDescriptor

            ' The category is fixed at construction, so a culture change only shows after new
            ' descriptors are built, as happens after TypeDescriptor.Refresh.
            _localizedCategory = GetLocalizedCategory(baseDescriptor)
        End Sub

        ''' <summary>
        ''' Tries in order: the resource text for a LocCategory key, then the attribute's own
        ''' Category, then descriptor.Category. For example, a key with no resource entry returns
        ''' null from GetString and falls back to catAttr.Category; any exception also ends at
        ''' descriptor.Category.
        ''' </summary>
        Private Shadows Function GetLocalizedCategory(descriptor As PropertyDescriptor) As String
            Try
                Dim catAttr = TryCast(descriptor.Attributes(GetType(CategoryAttribute)), CategoryAttribute)
                If TypeOf catAttr Is LocCategory Then
                    Dim locAttrib = CType(catAttr, LocCategory)
                    ' Reads the non-public instance field "_key" by reflection; if the field does
                    ' not exist, fieldInfo is Nothing and the attribute's own category is used.
                    Dim fieldInfo = locAttrib.GetType().GetField("_key", Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic)
                    If fieldInfo IsNot Nothing Then
                        Dim key = CStr(fieldInfo.GetValue(locAttrib))
                        ' The lookup uses the calling thread's current UI culture.
                        Dim localized = Common.Localization.CSVKonverter.Resources.ResourceCSVConverter.ResourceManager.GetString(key, Threading.Thread.CurrentThread.CurrentUICulture)
                        If Not String.IsNullOrEmpty(localized) Then
                            Return localized
                        End If
                    End If
                End If

                If catAttr IsNot Nothing Then
                    Return catAttr.Category
                End If
            Catch
            End Try

            Return descriptor.Category
        End Function

        Public Overrides ReadOnly Property Category As String
            Get
                Return _localizedCategory
            End Get
        End Property

        'Translate aktivate
        Public Overrides ReadOnly Property Attributes As AttributeCollection
            Get
                ' Original-Attribute holen
                Dim baseAttributes = _baseDescriptor.Attributes

                ' Liste für neue Attribute
                Dim newAttributes As New List(Of Attribute)

                ' Original-Attribute durchgehen
                For Each attr As Attribute In baseAttributes
                    ' Only LocCategory is replaced, by a plain CategoryAttribute with the resolved
                    ' text; other attributes keep their order, and a new collection is built on
                    ' every access.
                    If TypeOf attr Is LocCategory Then
                        ' Durch lokalisierten CategoryAttribute ersetzen
                        newAttributes.Add(New CategoryAttribute(_localizedCategory))
                    Else
                        ' Andere Attribute unverändert übernehmen
                        newAttributes.Add(attr)
                    End If
                Next

                ' Neue AttributeCollection erstellen
                Return New AttributeCollection(newAttributes.ToArray())
            End Get
        End Property

        ''' <summary>
        ''' This member and the ones below pass straight through to the wrapped descriptor, so the
        ''' wrapper changes only category metadata, not values.
        ''' </summary>
        Public Overrides ReadOnly Property ComponentType As Type
            Get
                Return _baseDescriptor.ComponentType
            End Get
        End Property

        Public Overrides ReadOnly Property IsReadOnly As Boolean
            Get
                Return _baseDescriptor.IsReadOnly
            End Get
        End Property

        Public Overrides ReadOnly Property PropertyType As Type
            Get
                Return _baseDescriptor.PropertyType
            End Get
        End Property

        Public Overrides Function CanResetValue(component As Object) As Boolean
            Return _baseDescriptor.CanResetValue(component)
        End Function

        Public Overrides Function GetValue(component As Object) As Object
            Return _baseDescriptor.GetValue(component)
        End Function

        Public Overrides Sub ResetValue(component As Object)
            _baseDescriptor.ResetValue(component)
        End Sub

        Public Overrides Sub SetValue(component As Object, value As Object)
            _baseDescriptor.SetValue(component, value)
        End Sub

        Public Overrides Function ShouldSerializeValue(component As Object) As Boolean
            Return _baseDescriptor.ShouldSerializeValue(component)
        End Function

    End Class

#End Region

End Class
