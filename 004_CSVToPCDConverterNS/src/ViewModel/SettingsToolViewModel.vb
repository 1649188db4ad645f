' Tool pane whose only action asks listeners to rebuild the property grid by broadcasting a
' RefreshPropertyGridMessage on the default weak-reference messenger. It returns True when the
' send completes, or shows an error dialog and returns False.
Imports System.Windows
Imports AvalonDock.Layout
Imports Common.Localization
Imports Common.Localization.CSVConverterView
Imports CommunityToolkit.Mvvm.Messaging
Imports WindowDialogServices

Namespace ViewModel
Public Class SettingsToolViewModel : Inherits AvalonDock.Presentation.ViewModel.ToolViewModel

    Private Const ConstClassName As String = "SettingsToolViewModel" 'Konstant für Klassennamen

    Sub New()

    End Sub


    Public Function RefreshPropertyGrid() As Boolean

        ' This default is returned when Send throws.
        RefreshPropertyGrid = False

        Try

            ' Recipients registered on WeakReferenceMessenger.Default receive the message without
            ' this class holding references to them.
            IMessengerExtensions.Send(WeakReferenceMessenger.[Default], New Messages.RefreshPropertyGridMessage())

            RefreshPropertyGrid = True
        Catch ex As Exception
            ' The caption is built from the current stack frame's method name, e.g.
            ' "SettingsToolViewModel - RefreshPropertyGrid()".
            Dim StrFkt As String = String.Format("{0} - {1}()", ConstClassName, New System.Diagnostics.StackTrace().GetFrame(0).GetMethod().Name)

            DialogService.ShowError(ex.Message, StrFkt)
        End Try

    End Function


End Class
End Namespace
