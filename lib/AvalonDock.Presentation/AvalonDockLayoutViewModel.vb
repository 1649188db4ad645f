Imports System.IO
Imports AvalonDock.Presentation.Interfaces
Imports AvalonDock.Presentation.Messages
Imports Common.BasisKlassen.RelayCommand
Imports CommunityToolkit.Mvvm.Messaging

Namespace AvalonDock.Presentation.AvalonDock.ViewModel

    ''' <summary>
    ''' Keeps the AvalonDock layout in the file ConstLayoutFileName in the owner's DirAppData. The view
    ''' does the serialization: saving asks it for the layout text, loading hands it the stored text.
    ''' </summary>
    Public Class AvalonDockLayoutViewModel

        Public Const ConstLayoutFileName As String = "AvalonDockLayout.xml"

        Private ReadOnly _Parent As ILayoutViewModelParent

        Public Sub New(_LayoutParent As ILayoutViewModelParent)
            _Parent = _LayoutParent
        End Sub

        Private ReadOnly Property LayoutFileName As String
            Get
                Return Path.Combine(_Parent.DirAppData, ConstLayoutFileName)
            End Get
        End Property

        Private _Command_SaveWorkspaceLayoutToString As RelayCommand
        ''' <summary>Writes the view's current layout to the layout file; without an answer the file stays as it is.</summary>
        Public ReadOnly Property Command_SaveWorkspaceLayoutToString As RelayCommand
            Get
                If _Command_SaveWorkspaceLayoutToString Is Nothing Then
                    _Command_SaveWorkspaceLayoutToString = New RelayCommand(
                        Sub()
                            Dim message = WeakReferenceMessenger.Default.Send(New GetXmlLayoutStringMessage())
                            If Not String.IsNullOrEmpty(message.LayoutXmlString) Then
                                File.WriteAllText(LayoutFileName, message.LayoutXmlString)
                            End If
                        End Sub)
                End If
                Return _Command_SaveWorkspaceLayoutToString
            End Get
        End Property

        Private _Command_LoadWorkspaceLayoutFromString As RelayCommand
        ''' <summary>Hands the stored layout to the view; without a layout file the view keeps its default layout.</summary>
        Public ReadOnly Property Command_LoadWorkspaceLayoutFromString As RelayCommand
            Get
                If _Command_LoadWorkspaceLayoutFromString Is Nothing Then
                    _Command_LoadWorkspaceLayoutFromString = New RelayCommand(
                        Sub()
                            Dim fileName = LayoutFileName
                            If File.Exists(fileName) Then
                                WeakReferenceMessenger.Default.Send(New LayoutLoadMessage(fileName, File.ReadAllText(fileName)))
                            Else
                                WeakReferenceMessenger.Default.Send(New LayoutResetMessage(fileName))
                            End If
                        End Sub)
                End If
                Return _Command_LoadWorkspaceLayoutFromString
            End Get
        End Property

    End Class

End Namespace
