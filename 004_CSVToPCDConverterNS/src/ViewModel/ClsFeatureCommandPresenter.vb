' Wraps one feature command for WPF binding together with a flag marking it as the highest point,
' raising PropertyChanged whenever either is set.
Imports System.ComponentModel
Imports System.Windows
Imports Common.PCDWrapper
Imports Common.WpfCustomControlLib

Namespace ViewModel
  Public Class ClsFeatureCommandPresenter : Implements INotifyPropertyChanged

    ''' <summary>
    ''' A string literal rather than NameOf, so renaming the class leaves this caption unchanged.
    ''' </summary>
    Private Const ConstClassName As String = "ClsFeatureCommandPresenter"

    Private _WFeaturureCommand As ClsFeatureCommandWrapper
    Public Property WFeaturureCommand As ClsFeatureCommandWrapper
      Get
        Return _WFeaturureCommand
      End Get
      Set(value As ClsFeatureCommandWrapper)
        _WFeaturureCommand = value
        ' Names passed to OnPropertyChanged must match the property names exactly, umlaut
        ' included, or bound views won't refresh.
        OnPropertyChanged("WFeaturureCommand")
      End Set
    End Property

    Private _IsHöchsterPunkt As Boolean
    Public Property IsHöchsterPunkt As Boolean
      Get
        Return _IsHöchsterPunkt
      End Get
      Set(value As Boolean)
        _IsHöchsterPunkt = value
        OnPropertyChanged("IsHöchsterPunkt")
      End Set
    End Property


    Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged
    Protected Overridable Sub OnPropertyChanged(ByVal propertyName As String)
      RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(propertyName))
    End Sub

    Public Sub New()
    End Sub

    Public Sub New(_FeaturureCommandWrapped As ClsFeatureCommandWrapper)

      Dim CurrentMethodName = $"{ConstClassName} - Sub New()"

      Try
        ' Assigning through the property raises PropertyChanged, though no handler can be attached
        ' yet during construction.
        WFeaturureCommand = _FeaturureCommandWrapped

      Catch ex As Exception
        CustomMessageBox.Show(ex.Message, CurrentMethodName, MessageBoxButton.OK, MessageBoxImage.Warning)
      End Try

    End Sub


  End Class

End Namespace
