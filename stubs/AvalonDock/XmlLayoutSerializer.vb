' Part of the stand-in for AvalonDock (docking windows for WPF), which no registry here serves: saving
' and restoring a DockingManager's layout as XML. Serialize writes the panels, panes and contents
' (ContentId, Title, sizes, selected, active and hidden states); Deserialize builds that layout again
' and gives it to the manager. Each restored content gets the content of the current layout's content
' with the same ContentId; LayoutSerializationCallback may replace it or Cancel the element. A
' restored content left without content is dropped. Source items not in the restored layout are added
' again by the manager.

Imports System.ComponentModel
Imports System.Globalization
Imports System.IO
Imports System.Xml
Imports System.Xml.Linq
Imports AvalonDock.Layout

Namespace AvalonDock.Layout.Serialization

    Public Class LayoutSerializationCallbackEventArgs
        Inherits CancelEventArgs

        Public Sub New(model As LayoutContent, previousContent As Object)
            Me.Model = model
            Content = previousContent
        End Sub

        ''' <summary>The restored layout content (its ContentId tells which content it showed).</summary>
        Public ReadOnly Property Model As LayoutContent

        ''' <summary>The content to show in it.</summary>
        Public Property Content As Object

    End Class

    Public Class XmlLayoutSerializer

        Private Shared ReadOnly Invariant As CultureInfo = CultureInfo.InvariantCulture
        Private Shared ReadOnly LengthConverter As New GridLengthConverter()

        Public Sub New(manager As DockingManager)
            If manager Is Nothing Then Throw New ArgumentNullException(NameOf(manager))
            Me.Manager = manager
        End Sub

        Public ReadOnly Property Manager As DockingManager

        Public Event LayoutSerializationCallback As EventHandler(Of LayoutSerializationCallbackEventArgs)

#Region "Serialize"

        ''' <summary>
        ''' Only the root panel's tree is written, straight under LayoutRoot. AvalonDock's own
        ''' serializer wraps the panel in a RootPanel element and also saves the side anchor groups,
        ''' floating windows and hidden anchorables, none of which are written here.
        ''' </summary>
        Public Sub Serialize(writer As TextWriter)
            Dim root = Manager.Layout
            Dim doc As New XElement("LayoutRoot")
            If root?.RootPanel IsNot Nothing Then doc.Add(Write(root.RootPanel))
            Using xml = XmlWriter.Create(writer, New XmlWriterSettings With {.Indent = True, .CloseOutput = False})
                doc.WriteTo(xml)
            End Using
        End Sub

        Private Shared Function Write(element As LayoutElement) As XElement
            Dim x As New XElement(element.GetType().Name)
            Dim group = TryCast(element, LayoutGroupBase)
            If group IsNot Nothing Then
                If Not String.IsNullOrEmpty(group.Name) Then x.SetAttributeValue("Name", group.Name)
                x.SetAttributeValue("DockWidth", LengthConverter.ConvertToInvariantString(group.DockWidth))
                x.SetAttributeValue("DockHeight", LengthConverter.ConvertToInvariantString(group.DockHeight))
            End If
            If TypeOf element Is LayoutPanel Then x.SetAttributeValue("Orientation", DirectCast(element, LayoutPanel).Orientation)
            If TypeOf element Is LayoutAnchorablePaneGroup Then x.SetAttributeValue("Orientation", DirectCast(element, LayoutAnchorablePaneGroup).Orientation)

            Dim content = TryCast(element, LayoutContent)
            If content IsNot Nothing Then
                x.SetAttributeValue("ContentId", content.ContentId)
                x.SetAttributeValue("Title", content.Title)
                x.SetAttributeValue("IsSelected", content.IsSelected)
                x.SetAttributeValue("IsActive", content.IsActive)
                x.SetAttributeValue("CanClose", content.CanClose)
                Dim anchorable = TryCast(element, LayoutAnchorable)
                If anchorable IsNot Nothing Then
                    x.SetAttributeValue("IsHidden", anchorable.IsHidden)
                    x.SetAttributeValue("CanHide", anchorable.CanHide)
                    x.SetAttributeValue("AutoHideMinWidth", anchorable.AutoHideMinWidth.ToString(Invariant))
                    x.SetAttributeValue("AutoHideMinHeight", anchorable.AutoHideMinHeight.ToString(Invariant))
                End If
            End If

            Dim container = TryCast(element, ILayoutContainer)
            If container IsNot Nothing Then
                For Each child In container.Children.OfType(Of LayoutElement)()
                    x.Add(Write(child))
                Next
            End If
            Return x
        End Function

#End Region

#Region "Deserialize"

        Public Sub Deserialize(reader As TextReader)
            Dim doc = XDocument.Load(reader)
            If doc.Root Is Nothing OrElse doc.Root.Name.LocalName <> "LayoutRoot" Then Throw New InvalidDataException("The text is no saved layout.")

            ' Only a LayoutPanel directly under LayoutRoot is read. A file saved by AvalonDock
            ' keeps its panel in a RootPanel element, so such a file loads here as an empty
            ' LayoutPanel.
            Dim panelElement = doc.Root.Elements("LayoutPanel").FirstOrDefault()
            Dim panel = If(panelElement Is Nothing, New LayoutPanel(), DirectCast(Read(panelElement), LayoutPanel))
            Dim newRoot As New LayoutRoot With {.RootPanel = panel}

            ' The contents of the current layout, by ContentId.
            Dim previous = If(Manager.Layout Is Nothing, New List(Of LayoutContent),
                              Manager.Layout.Descendents().OfType(Of LayoutContent)().ToList())
            For Each restored In newRoot.Descendents().OfType(Of LayoutContent)().ToList()
                Dim match = previous.FirstOrDefault(Function(p) p.ContentId IsNot Nothing AndAlso p.ContentId = restored.ContentId)
                Dim args As New LayoutSerializationCallbackEventArgs(restored, match?.Content)
                RaiseEvent LayoutSerializationCallback(Me, args)
                If args.Cancel OrElse args.Content Is Nothing Then
                    restored.Parent?.RemoveChild(restored)
                Else
                    restored.Content = args.Content
                End If
            Next

            Manager.Layout = newRoot
            Dim active = newRoot.Descendents().OfType(Of LayoutContent)().FirstOrDefault(Function(c) c.IsActive)
            If active IsNot Nothing Then Manager.ActiveContent = active.Content
        End Sub

        Private Shared Function Read(x As XElement) As LayoutElement
            Dim element As LayoutElement
            Select Case x.Name.LocalName
                Case "LayoutPanel" : element = New LayoutPanel With {.Orientation = ReadOrientation(x)}
                Case "LayoutAnchorablePaneGroup" : element = New LayoutAnchorablePaneGroup With {.Orientation = ReadOrientation(x)}
                Case "LayoutDocumentPane" : element = New LayoutDocumentPane()
                Case "LayoutAnchorablePane" : element = New LayoutAnchorablePane()
                Case "LayoutDocument" : element = New LayoutDocument()
                Case "LayoutAnchorable" : element = New LayoutAnchorable()
                Case Else : Throw New InvalidDataException($"Unknown layout element '{x.Name.LocalName}'.")
            End Select

            Dim group = TryCast(element, LayoutGroupBase)
            If group IsNot Nothing Then
                If x.Attribute("Name") IsNot Nothing Then group.Name = CStr(x.Attribute("Name"))
                If x.Attribute("DockWidth") IsNot Nothing Then group.DockWidth = CType(LengthConverter.ConvertFromInvariantString(CStr(x.Attribute("DockWidth"))), GridLength)
                If x.Attribute("DockHeight") IsNot Nothing Then group.DockHeight = CType(LengthConverter.ConvertFromInvariantString(CStr(x.Attribute("DockHeight"))), GridLength)
            End If

            Dim content = TryCast(element, LayoutContent)
            If content IsNot Nothing Then
                content.ContentId = CStr(x.Attribute("ContentId"))
                content.Title = CStr(x.Attribute("Title"))
                content.CanClose = ReadBoolean(x, "CanClose", True)
                Dim anchorable = TryCast(element, LayoutAnchorable)
                If anchorable IsNot Nothing Then
                    anchorable.CanHide = ReadBoolean(x, "CanHide", True)
                    anchorable.SetHiddenFromLayout(ReadBoolean(x, "IsHidden", False))
                    If x.Attribute("AutoHideMinWidth") IsNot Nothing Then anchorable.AutoHideMinWidth = Double.Parse(CStr(x.Attribute("AutoHideMinWidth")), Invariant)
                    If x.Attribute("AutoHideMinHeight") IsNot Nothing Then anchorable.AutoHideMinHeight = Double.Parse(CStr(x.Attribute("AutoHideMinHeight")), Invariant)
                End If
                content.IsSelected = ReadBoolean(x, "IsSelected", False)
                content.IsActive = ReadBoolean(x, "IsActive", False)
            End If

            For Each childElement In x.Elements()
                Dim child = Read(childElement)
                Select Case True
                    Case TypeOf element Is LayoutPanel : DirectCast(element, LayoutPanel).Children.Add(child)
                    Case TypeOf element Is LayoutAnchorablePaneGroup : DirectCast(element, LayoutAnchorablePaneGroup).Children.Add(DirectCast(child, LayoutAnchorablePane))
                    Case TypeOf element Is LayoutDocumentPane : DirectCast(element, LayoutDocumentPane).Children.Add(DirectCast(child, LayoutContent))
                    Case TypeOf element Is LayoutAnchorablePane : DirectCast(element, LayoutAnchorablePane).Children.Add(DirectCast(child, LayoutAnchorable))
                    Case Else : Throw New InvalidDataException($"'{x.Name.LocalName}' holds no elements.")
                End Select
            Next
            Return element
        End Function

        Private Shared Function ReadOrientation(x As XElement) As Orientation
            Dim value = CStr(x.Attribute("Orientation"))
            Return If(value Is Nothing, Orientation.Horizontal, DirectCast([Enum].Parse(GetType(Orientation), value), Orientation))
        End Function

        Private Shared Function ReadBoolean(x As XElement, name As String, defaultValue As Boolean) As Boolean
            Dim a = x.Attribute(name)
            Return If(a Is Nothing, defaultValue, Boolean.Parse(a.Value))
        End Function

#End Region

    End Class

End Namespace
