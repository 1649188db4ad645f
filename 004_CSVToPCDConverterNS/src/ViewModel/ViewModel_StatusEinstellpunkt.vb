' Tracks whether one feature is chosen as an Einstellpunkt and whether it has been written to the
' part program as a PO vector point. Both setters work on the ViewModel_FeatureAndOperation given
' to the constructor: the selection is mirrored onto its feature item, and a write while selected
' adds it to the execution-order list of written Einstellpunkte.
Imports System.ComponentModel
Imports System.Windows
Imports Common.WpfCustomControlLib

Namespace ViewModel

    Public Class ViewModel_StatusEinstellpunkt
        Implements INotifyPropertyChanged

        <DebuggerBrowsable(DebuggerBrowsableState.Never)>
        Protected i_VM_FeatureAndOPR As ViewModel_FeatureAndOperation
        <DebuggerBrowsable(DebuggerBrowsableState.Never)>
        Protected _IsSelectedInEinstellpunkte As Boolean
        <DebuggerBrowsable(DebuggerBrowsableState.Never)>
        Protected _IsWrittenToPPAsPOVektorpunkt As Boolean

        ''' <summary>
        ''' Stores the view model as given. If it is Nothing, setting IsSelectedInEinstellpunkte
        ''' throws, because that setter dereferences it without a check.
        ''' </summary>
        Public Sub New(ByVal VM_FeatureAndOPR As ViewModel_FeatureAndOperation)

            Try
                i_VM_FeatureAndOPR = VM_FeatureAndOPR
            Catch ex As Exception
                CustomMessageBox.Show(ex.Message, "ViewModel_StatusEinstellpunkt - Sub New()",
                                      MessageBoxButton.OK,
                                      MessageBoxImage.Warning)
            End Try
        End Sub


        Public Property IsSelectedInEinstellpunkte As Boolean
            Get
                Return _IsSelectedInEinstellpunkte
            End Get
            Set(value As Boolean)
                _IsSelectedInEinstellpunkte = value
                i_VM_FeatureAndOPR.ICSVFeatureItem.IsSelectedAsAlignmentOrEinstellpunkt = value
                OnPropertyChanged("IsSelectedInEinstellpunkte")
            End Set
        End Property

        Public Property IsWrittenToPPAsPOVektorpunkt As Boolean
            Get
                Return _IsWrittenToPPAsPOVektorpunkt
            End Get
            Set(value As Boolean)
                _IsWrittenToPPAsPOVektorpunkt = value

                ' Adds the feature only if it is already selected. Setting True again adds it a
                ' second time, and setting False removes nothing from the list.
                If value = True AndAlso IsSelectedInEinstellpunkte Then
                    i_VM_FeatureAndOPR.VM_FeaturesAndOperationsInExecutionOrder.PO_WrittenEinstellpunkteList.Add(i_VM_FeatureAndOPR)
                End If

                OnPropertyChanged("IsWrittenToPPAsPOVektorpunkt")
            End Set
        End Property

        '****************************************************
        '* Standard NotifyPropertyChanged
        '*
        '*****************************************************
        Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged

        Protected Overridable Sub OnPropertyChanged(ByVal propertyName As String)
            RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(propertyName))
        End Sub

    End Class

End Namespace
