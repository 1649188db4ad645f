' Shows the same kind of modal confirmation dialog as the create variant, but takes its texts from
' the update inspection-files comment localization group. The options are assembled in a delegate
' that runs through the main window's dispatcher. The caller waits for the user's answer, which
' comes back as a Boolean. On any exception the user sees a warning box and the result is False.
Imports System.Windows
Imports Common.WpfCustomControlLib
Imports CSVToPCDConverter_NS.ViewModel
Imports TaskDialogInterop

Public Class ClsTaskDialogUpdateInspectionFilesComment

  Public Shared Function Show(ByVal CSVFeaturesPresenter As ViewModel_CSVFeatures) As Boolean

    Const ModulName = "ClsTaskDialogUpdateInspectionFilesComment"
    ' The caption of the error box takes the form "ClsTaskDialogUpdateInspectionFilesComment -
    ' Show".
    Dim NameOfFunction As String = String.Format("{0} - {1}", ModulName, System.Reflection.MethodBase.GetCurrentMethod.Name)

    Try

      'Check for presenter beeing set
      If CSVFeaturesPresenter Is Nothing Then Throw New Exception("CSVFeaturesPresenter Is Nothing")

      'Run ON STA
      Dim stadelegate = Function() As Boolean
                          Dim tdres As TaskDialogResult

                          ' Only this group differs from the create dialog; the layout, icons,
                          ' buttons and expanded footer are otherwise identical.
                          Dim loc = CSVFeaturesPresenter.Localize.TaskDialogs.UpdateInspectionFilesComment

                          Dim tdo As New TaskDialogOptions() With {.AllowDialogCancellation = True,
                                                                   .Owner = Application.Current.MainWindow,
                                                                   .Title = CSVFeaturesPresenter.VM_MainWindow.Title,
                                                                   .MainInstruction = loc.MainInstruction,
                                                                   .Content = loc.Content,
                                                                   .CommandButtons = New String() {loc.CommandButtonFirst},
                                                                   .MainIcon = VistaTaskDialogIcon.Information,
                                                                   .CommonButtons = TaskDialogCommonButtons.OK,
                                                                   .ExpandToFooter = True,
                                                                   .FooterIcon = VistaTaskDialogIcon.Information,
                                                                   .FooterText = loc.FooterText,
                                                                   .ExpandedInfo = loc.ExpandedInfo,
                                                                   .ExpandedByDefault = True}

                          tdres = TaskDialog.Show(tdo)

                          ' Cancelling gives False, and so does any outcome other than command
                          ' button index 0, the only command button offered.
                          Return tdres.Result <> TaskDialogSimpleResult.Cancel AndAlso tdres.CommandButtonResult = 0

                        End Function

      'Run ON STA
      Dim ret As Boolean = False

      ' The synchronous dispatcher call makes the UI thread create and show the dialog, and ret is
      ' written before the method continues.
      Application.Current.MainWindow.Dispatcher.Invoke(
      Sub()
        ret = stadelegate()
      End Sub)

      Return ret

    Catch ex As Exception

      ' Failures are reported as a warning titled with NameOfFunction and then collapse to False,
      ' the same value as a refusal.
      CustomMessageBox.Show(ex.Message, NameOfFunction, MessageBoxButton.OK, MessageBoxImage.Warning)

      Return False

    End Try

  End Function

End Class
