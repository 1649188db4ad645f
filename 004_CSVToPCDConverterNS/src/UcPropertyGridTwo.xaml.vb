' Keeps a property grid showing localized category names for whatever object is selected,
' rebuilding it whenever a RefreshPropertyGridMessage arrives. The three nested classes form a
' chain: the provider hands out a type descriptor, which wraps every property in a descriptor
' whose category is looked up in ResourceCSVConverter. Value access, property type and read-only
' state pass through to the original descriptor. After refreshing the type, the grid is cleared
' and then reassigned at Loaded priority, keeping the user's categorized setting.
Imports System.ComponentModel
Imports CommunityToolkit.Mvvm.Messaging
Imports CSVToPCDConverter_NS.Messages
Imports Common.Localization.CSVConverterView.Localize
Imports Common.Localization.CSVKonverter.Resources
Imports Common.WpfCustomControlLib.SimplePropertyGrid

''' <summary>
''' Interaktionslogik für UcPropertyGridTwo.xaml
''' </summary>
Public Class UcPropertyGridTwo

    ' Types that already have a LocalizedTypeDescriptionProvider registered.
    Private Shared ReadOnly _localizedTypes As New HashSet(Of Type)()

    ''' <summary>
    ''' WeakReferenceMessenger holds this control only weakly, so no unregister is needed; once the
    ''' control is collected it simply stops receiving messages.
    ''' </summary>
    Public Sub New()
        ' Dieser Aufruf ist für den Designer erforderlich.
        InitializeComponent()

        ' Every RefreshPropertyGridMessage triggers the same full rebuild; the message content is
        ' ignored.
        WeakReferenceMessenger.Default.Register(Of RefreshPropertyGridMessage)(Me, Sub()
                                                                                      RefreshPropertyGridControl()
                                                                                  End Sub)
    End Sub

    Private Sub RefreshPropertyGridControl()

        Debug.WriteLine($"UcPropertyGrid - {NameOf(RefreshPropertyGridControl)}")

        Try
            ' The named grid part may not exist yet, in which case there is nothing to refresh.
            If IsNothing(Me.PropertyGridControl) Then Exit Sub
            Dim tmpSelectedObject = Me.PropertyGridControl.SelectedObject

            ' With no selected object the grid is left untouched.
            If tmpSelectedObject Is Nothing Then Return

            Dim selectedType = tmpSelectedObject.GetType()

            ' Saved here because the reset below overwrites it before the object is reassigned.
            Dim categorized As Boolean = Me.PropertyGridControl.IsCategorized

            ' The provider, registered once per type, wraps the type's original provider and only
            ' changes categories; everything else is passed through to the wrapped descriptors.
            If _localizedTypes.Add(selectedType) Then
                TypeDescriptor.AddProvider(New LocalizedTypeDescriptionProvider(TypeDescriptor.GetProvider(selectedType)), selectedType)
            End If
            ' Clears TypeDescriptor's cached descriptors for the type, so new
            ' LocalizedPropertyDescriptor instances are built and re-read the category under the
            ' current UI culture.
            TypeDescriptor.Refresh(selectedType)

            ' Objekt-Refresh
            TypeDescriptor.Refresh(tmpSelectedObject)

            ' Reset
            Me.PropertyGridControl.SelectedObject = Nothing
            ' Nothing assigned to a Boolean is False, so this switches categorization off.
            Me.PropertyGridControl.IsCategorized = Nothing
            Me.PropertyGridControl.UpdateLayout()

            ' Zurück zur zuvor ausgewählten Einstellung
            Dispatcher.BeginInvoke(Sub()
                                       ' Runs after the cleared grid has been laid out, so
                                       ' reassigning the same object is a real change and the rows
                                       ' are rebuilt.
                                       Me.PropertyGridControl.IsCategorized = categorized
                                       Me.PropertyGridControl.SelectedObject = tmpSelectedObject
                                       Me.PropertyGridControl.RefreshLocalization()
                                       Me.PropertyGridControl.UpdateLayout()
                                   End Sub, Windows.Threading.DispatcherPriority.Loaded)
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Wraps whichever provider was registered for the type when it was first seen, so earlier
    ''' customizations stay in effect underneath.
    ''' </summary>
    Private Class LocalizedTypeDescriptionProvider
        Inherits TypeDescriptionProvider

        Private _parent As TypeDescriptionProvider

        Public Sub New(parent As TypeDescriptionProvider)
            MyBase.New(parent)
            _parent = parent
        End Sub

        Public Overrides Function GetTypeDescriptor(objectType As Type, instance As Object) As ICustomTypeDescriptor
            ' A fresh wrapper is returned on every call, so every property set obtained for the
            ' type is localized.
            Return New LocalizedTypeDescriptor(_parent.GetTypeDescriptor(objectType, instance))
        End Function

    End Class

    Private Class LocalizedTypeDescriptor
        Inherits CustomTypeDescriptor


        Public Sub New(parent As ComponentModel.ICustomTypeDescriptor)
            MyBase.New(parent)
        End Sub

        Public Overrides Function GetProperties() As PropertyDescriptorCollection
            Return WrapProperties(MyBase.GetProperties())
        End Function

        Public Overrides Function GetProperties(attributes() As Attribute) As PropertyDescriptorCollection
            Return WrapProperties(MyBase.GetProperties(attributes))
        End Function

        ''' <summary>
        ''' Keeps the order and count of the original properties and replaces each one with a
        ''' localized wrapper.
        ''' </summary>
        Private Function WrapProperties(properties As PropertyDescriptorCollection) As PropertyDescriptorCollection
            Dim wrapped As New List(Of PropertyDescriptor)()
            For Each prop As PropertyDescriptor In properties
                wrapped.Add(New LocalizedPropertyDescriptor(prop))
            Next
            Return New PropertyDescriptorCollection(wrapped.ToArray())
        End Function

    End Class

    Private Class LocalizedPropertyDescriptor
        Inherits PropertyDescriptor

        Private _baseDescriptor As PropertyDescriptor
        Private _localizedCategory As String

        ''' <summary>
        ''' The category is fixed at construction under the UI culture of that moment; a later
        ''' culture change needs new descriptors.
        ''' </summary>
        Public Sub New(baseDescriptor As ComponentModel.PropertyDescriptor)
            MyBase.New(baseDescriptor)
            _baseDescriptor = baseDescriptor
            _localizedCategory = GetLocalizedCategory(baseDescriptor)
        End Sub

        ''' <summary>
        ''' Tries the LocCategory resource key first, then the attribute's own Category, then the
        ''' descriptor's Category. For example, a key with no resource entry returns
        ''' originalCategory.Category.
        ''' </summary>
        Private Function GetLocalizedCategory(descriptor As PropertyDescriptor) As String
            Try
                Dim originalCategory = TryCast(descriptor.Attributes(GetType(CategoryAttribute)), CategoryAttribute)

                If TypeOf originalCategory Is LocCategory Then
                    Dim locCategoryAttribute = DirectCast(originalCategory, LocCategory)

                    ' The key is read from a private field by reflection; if that field is absent,
                    ' keyField is Nothing and the lookup falls back to the plain category.
                    Dim keyField = locCategoryAttribute.GetType().GetField("_key",
                                                                  Reflection.BindingFlags.Instance Or
                                                               Reflection.BindingFlags.NonPublic)

                    If keyField IsNot Nothing Then
                        Dim key = DirectCast(keyField.GetValue(locCategoryAttribute), String)
                        ' A Nothing key makes GetString throw ArgumentNullException, which the
                        ' Catch turns into the descriptor.Category fallback.
                        Dim localized = ResourceCSVConverter.ResourceManager.GetString(key, Threading.Thread.CurrentThread.CurrentUICulture)

                        If Not String.IsNullOrEmpty(localized) Then
                            Return localized
                        End If
                    End If
                End If

                If originalCategory IsNot Nothing Then
                    Return originalCategory.Category
                End If
            Catch ex As Exception

            End Try

            Return descriptor.Category
        End Function

        Public Overrides ReadOnly Property Category As String
            Get
                Return _localizedCategory
            End Get
        End Property

        ''' <summary>
        ''' Swaps each LocCategory for a plain CategoryAttribute with the localized text, so code
        ''' reading the attributes sees the same category as the Category property.
        ''' </summary>
        Public Overrides ReadOnly Property Attributes As AttributeCollection
            Get
                Dim baseAttributes = _baseDescriptor.Attributes
                Dim newAttributes As New List(Of Attribute)()

                For Each attr As Attribute In baseAttributes
                    If TypeOf attr Is LocCategory Then
                        newAttributes.Add(New CategoryAttribute(_localizedCategory))
                    Else
                        newAttributes.Add(attr)
                    End If
                Next

                Return New AttributeCollection(newAttributes.ToArray())
            End Get
        End Property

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

        ''' <summary>
        ''' Every value operation goes straight to the wrapped descriptor, so edits in the grid
        ''' change the real object.
        ''' </summary>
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

End Class
