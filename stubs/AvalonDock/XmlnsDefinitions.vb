' Part of the stand-in for AvalonDock (docking windows for WPF), which no registry here serves: the two
' XAML namespace URIs under which the program's XAML reaches the docking types.

Imports System.Windows.Markup

<Assembly: XmlnsDefinition("http://schemas.xceed.com/wpf/xaml/avalondock", "AvalonDock")>
<Assembly: XmlnsDefinition("http://schemas.xceed.com/wpf/xaml/avalondock", "AvalonDock.Layout")>
<Assembly: XmlnsDefinition("http://schemas.xceed.com/wpf/xaml/avalondock", "AvalonDock.Controls")>
<Assembly: XmlnsDefinition("http://schemas.xceed.com/wpf/xaml/avalondock", "AvalonDock.Themes")>
<Assembly: XmlnsDefinition("https://github.com/Dirkster99/AvalonDock", "AvalonDock")>
<Assembly: XmlnsDefinition("https://github.com/Dirkster99/AvalonDock", "AvalonDock.Layout")>
<Assembly: XmlnsDefinition("https://github.com/Dirkster99/AvalonDock", "AvalonDock.Controls")>
<Assembly: XmlnsDefinition("https://github.com/Dirkster99/AvalonDock", "AvalonDock.Themes")>
