Imports System.ComponentModel
Imports System.Windows
Imports Common.WpfCustomControlLib

Namespace Common.PCDCmdBuilder

    ''' <summary>
    ''' Base of the writers that put PO (alignment) points into a part program: the message shown when a
    ''' write fails, and the message that lists the points the writer could not place.
    ''' </summary>
    Public Class ClsWritePO

        ''' <summary>A message whose text the writer fills while it runs and the view shows.</summary>
        Public Class ClsMsgBoxWrapper
            Implements INotifyPropertyChanged

            Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged

            ''' <summary>The message of the running write.</summary>
            Public Shared ReadOnly Property MessageBox As New ClsMsgBoxWrapper

            Private _Content As Object
            Public Property Content As Object
                Get
                    Return _Content
                End Get
                Set(value As Object)
                    _Content = value
                    RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(NameOf(Content)))
                End Set
            End Property
        End Class

        ''' <summary>Shows the exception that stopped a write: its message and where it came from.</summary>
        Protected Shared Sub ShowMessageBoxOfUnhandledException(messageBoxCaption As String, ex As Exception)
            Trace.WriteLine($"{messageBoxCaption}: {ex}")
            CustomMessageBox.Show(ex.Message & Environment.NewLine & Environment.NewLine & ex.StackTrace,
                                  messageBoxCaption, MessageBoxButton.OK, MessageBoxImage.Error)
        End Sub

    End Class

End Namespace
