Imports System.ComponentModel
Imports System.Windows
Imports Common.MTObservableCollection
Imports Common.WpfCustomControlLib

Namespace ViewModel
    ''' <summary>
    ''' Special collection to manage the PO written Einstellpunkte list in ViewModel_FeaturesAndOperationsInExecutionOrder.
    ''' </summary>
    ''' <remarks>In the execution of the RELEASE of the PP command the property IsPOWrittenEinstellpunktPresent in ViewModel_FeaturesAndOperationsInExecutionOrder
    ''' is tested to know if the actions should be executed or not. If the list has at least a single PO Einstellpunkt then IsPOWrittenEinstellpunktPresent = TRUE. This process 
    ''' takes time that is required to add or remove each single element. This is the reason of this collection was created.</remarks>
    <EditorBrowsable(EditorBrowsableState.Always)>
    <Browsable(True)>
    <Bindable(True)>
    Public Class ViewModel_WrittenPOEinstellPunkte
        Inherits MTObservableCollection(Of ViewModel_FeatureAndOperation)

        ''' <summary>
        ''' Collection that keeps IsPOWrittenEinstellpunktPresent on the owner in step with whether
        ''' any written Einstellpunkt exists. The flag is recomputed on every single insert and
        ''' removal.
        ''' </summary>
        Private _VM_FeaturesAndOperations As ViewModel_FeaturesAndOperationsInExecutionOrder

        Public Property VM_FeaturesAndOperations As ViewModel_FeaturesAndOperationsInExecutionOrder
            Get
                Return _VM_FeaturesAndOperations
            End Get
            Set(value As ViewModel_FeaturesAndOperationsInExecutionOrder)
                _VM_FeaturesAndOperations = value
            End Set
        End Property

        ''' <summary>
        ''' The owner must be set before the first insert. The overrides write the flag on it.
        ''' </summary>
        Public Sub New(ByRef curVM_FeaturesAndOperations As ViewModel_FeaturesAndOperationsInExecutionOrder)
            Try
                VM_FeaturesAndOperations = curVM_FeaturesAndOperations
            Catch ex As Exception
                CustomMessageBox.Show(ex.Message,
                                  "ViewModel_WrittenPOEinstellPunkte - New()",
                                  MessageBoxButton.OK,
                                  MessageBoxImage.Warning)
            End Try
        End Sub

        Protected Overrides Sub InsertItem(index As Int32, item As ViewModel_FeatureAndOperation)
            Try
                ' The base insert happens first, so Count already includes the new item. If
                ' updating the flag fails, the item stays in the list and only a warning is shown.
                MyBase.InsertItem(index, item)

                If Me.Count > 0 Then
                    VM_FeaturesAndOperations.IsPOWrittenEinstellpunktPresent = True
                Else
                    VM_FeaturesAndOperations.IsPOWrittenEinstellpunktPresent = False
                End If

            Catch ex As Exception
                CustomMessageBox.Show(ex.Message,
                                  "ViewModel_WrittenPOEinstellPunkte - InsertItem()",
                                  MessageBoxButton.OK,
                                  MessageBoxImage.Warning)
            End Try
        End Sub

        Protected Overrides Sub RemoveItem(index As Integer)
            Try
                ' Count is taken after the removal. Removing the last entry sets the flag to
                ' False.
                MyBase.RemoveItem(index)

                If Me.Count > 0 Then
                    VM_FeaturesAndOperations.IsPOWrittenEinstellpunktPresent = True
                Else
                    VM_FeaturesAndOperations.IsPOWrittenEinstellpunktPresent = False
                End If

            Catch ex As Exception
                CustomMessageBox.Show(ex.Message,
                                  "ViewModel_WrittenPOEinstellPunkte - RemoveItem()",
                                  MessageBoxButton.OK,
                                  MessageBoxImage.Warning)
            End Try
        End Sub

        Protected Overrides Sub ClearItems()
            Try
                ' After clearing the list is empty, so the flag is set to False.
                MyBase.ClearItems()

                VM_FeaturesAndOperations.IsPOWrittenEinstellpunktPresent = False

            Catch ex As Exception
                CustomMessageBox.Show(ex.Message,
                                  "ViewModel_WrittenPOEinstellPunkte - ClearItems()",
                                  MessageBoxButton.OK,
                                  MessageBoxImage.Warning)
            End Try
        End Sub
    End Class
End Namespace
