Imports System.Reflection
Imports Common.Localization
Imports Common.Localization.CSVConverterView.Localize
Imports Common.Localization.CSVConverterView.ViewModel
Imports Common.Localization.CSVKonverter.Resources

''' <summary>
''' The texts 004 reads from Common.Localization, in the ways it reads them, and the switch of
''' language (ResourceCSVConverter.Culture, as ResxLocalizationService.ChangeCulture sets it).
''' One class, so the shared Culture is never switched by two tests at once.
''' </summary>
Public Class LocalizationTests
    Implements IDisposable

    ''' <summary>
    ''' Each member's LocDescription names its resource key through NameOf, so a renamed key breaks
    ''' the build instead of the lookup.
    ''' </summary>
    Private Enum Normteil
        <LocDescription(NameOf(ResourceCSVConverter.ENUM_STANDARDPART_HUTMUTTER))>
        HUTMUTTER
        <LocDescription(NameOf(ResourceCSVConverter.ENUM_STANDARDPART_CONE))>
        KEGEL
    End Enum

    Private Class Settings
        <LocCategory("Category_Elemente")>
        <LocDisplayname("Displayname_Suchlauf")>
        <LocDescription("Description_Suchlauf")>
        Public Property Suchlauf As Boolean
    End Class

    ''' <summary>
    ''' xUnit builds a new instance for each test, so every test starts under English, and Dispose
    ''' sets Culture back to Nothing, the thread's UI culture.
    ''' </summary>
    Public Sub New()
        ResourceCSVConverter.Culture = New CultureInfo("en")
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ResourceCSVConverter.Culture = Nothing
    End Sub

    <Fact>
    Public Sub Culture_switch_changes_the_texts_and_falls_back_to_English()
        Dim localize As New LocalizeCSV()
        Dim changed As New List(Of String)
        AddHandler TranslationSource.Instance.PropertyChanged, Sub(s, e) changed.Add(e.PropertyName)

        ResourceCSVConverter.Culture = New CultureInfo("de")
        ' A culture switch raises one change with an empty property name, which bindings take as
        ' all properties changed.
        Assert.Equal(New String() {""}, changed.ToArray())
        ' The indexer looks the text up by its resource key under the current Culture.
        Assert.Equal("Aus", TranslationSource.Instance("ENUM_FILTER_AUS"))
        Assert.Equal("Einstellungen", localize.Title.Einstellungen)
        Assert.Equal("Messprogramm wurde geöffnet", localize.MessageBoxLocalize.MessprogrammWurdeGeöffnet.Caption)

        ' Czech has no resources of its own: every text falls back to the neutral English one.
        ResourceCSVConverter.Culture = New CultureInfo("cs")
        Assert.Equal("Off", ResourceCSVConverter.ENUM_FILTER_AUS)
        Assert.Equal("Settings", localize.Title.Einstellungen)

        ' Nothing means the thread's UI culture.
        Dim previous = CultureInfo.CurrentUICulture
        ' The Finally restores the thread's UI culture, so later tests run under the culture they
        ' started with.
        Try
            ResourceCSVConverter.Culture = Nothing
            CultureInfo.CurrentUICulture = New CultureInfo("de-DE")
            Assert.Equal("Aus", ResourceCSVConverter.ENUM_FILTER_AUS)
        Finally
            CultureInfo.CurrentUICulture = previous
        End Try
    End Sub

    <Fact>
    Public Sub RefreshAllStrings_tells_the_bindings_of_every_group()
        Dim localize As New LocalizeCSV()
        Dim changed As New List(Of String)
        AddHandler localize.PropertyChanged, Sub(s, e) changed.Add("LocalizeCSV:" & e.PropertyName)
        AddHandler localize.Title.PropertyChanged, Sub(s, e) changed.Add("Title:" & e.PropertyName)

        localize.RefreshAllStrings()

        ' The group's change is raised before the container's own, both with an empty name, so
        ' every binding of the group refreshes.
        Assert.Equal(New String() {"Title:", "LocalizeCSV:"}, changed.ToArray())
    End Sub

    <Fact>
    Public Sub Property_grid_attributes_follow_the_culture()
        Dim pd = TypeDescriptor.GetProperties(GetType(Settings))("Suchlauf")
        Assert.Equal("Search run", pd.DisplayName)
        ResourceCSVConverter.Culture = New CultureInfo("de")
        ' The same descriptor gives the German name after the switch, so the attribute reads its
        ' text on each access and not once.
        Assert.Equal("Suchlauf", pd.DisplayName)
        Assert.Equal("Search run.", pd.Description)

        ' UcPropertyGrid reads the category key from the private field _key of LocCategory.
        Dim category = DirectCast(pd.Attributes(GetType(CategoryAttribute)), LocCategory)
        ' If the field is renamed, GetField returns Nothing and GetValue throws here.
        Dim key = GetType(LocCategory).GetField("_key", BindingFlags.Instance Or BindingFlags.NonPublic).GetValue(category)
        ' The stored key is resolved under the German Culture set above.
        Assert.Equal("Elemente", ResourceCSVConverter.ResourceManager.GetString(CStr(key), ResourceCSVConverter.Culture))
    End Sub

    <Fact>
    Public Sub Helper_EnumConverter_shows_and_reads_back_the_LocDescription_text()
        Dim converter As New Helper_EnumConverter(GetType(Normteil))
        ' ConvertToString gives the LocDescription text of the member under the current Culture,
        ' and ConvertFrom maps such a text back to the member.
        Assert.Equal("Cap nut", converter.ConvertToString(Normteil.HUTMUTTER))
        Assert.Equal(Normteil.KEGEL, converter.ConvertFrom("Cone"))

        ResourceCSVConverter.Culture = New CultureInfo("de")
        Assert.Equal("Hutmutter", converter.ConvertToString(Normteil.HUTMUTTER))
        ' After the switch the German text maps back to the member as well.
        Assert.Equal(Normteil.HUTMUTTER, converter.ConvertFrom("Hutmutter"))
        ' Text that is no description is read as a member name.
        Assert.Equal(Normteil.KEGEL, converter.ConvertFrom("KEGEL"))
    End Sub

End Class
