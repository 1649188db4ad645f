Imports System.Collections.ObjectModel
Imports System.ComponentModel
Imports System.Threading
Imports Common.BasisKlassen
Imports Common.PCDWrapper

Namespace Common.PCDCommandsMVVM

    ''' <summary>
    ''' A group of wrapped commands shown as one node of the commands tree: the header (e.g. the command
    ''' type), how many commands it holds and the commands themselves.
    ''' </summary>
    Public Class PCDCommandGroup
        Public Sub New(_Header As String, _Commands As IEnumerable(Of ClsCommandWrapper))
            Header = _Header
            CollectCommandGroupTypes = New ObservableCollection(Of ClsCommandWrapper)(If(_Commands, Enumerable.Empty(Of ClsCommandWrapper)()))
        End Sub

        Public ReadOnly Property Header As String
        Public ReadOnly Property CollectCommandGroupTypes As ObservableCollection(Of ClsCommandWrapper)
        Public ReadOnly Property Anzahl As Integer
            Get
                Return CollectCommandGroupTypes.Count
            End Get
        End Property
    End Class

End Namespace

Namespace Common.PCDCommandsMVVM.ViewModel_TreeView

    ''' <summary>A node of the commands tree: the wrapped command it shows, its child nodes and the selected node below it.</summary>
    Public Class ViewModel_TreeView_Base
        Implements INotifyPropertyChanged

        Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged

        Public Sub New()
        End Sub

        Public Sub New(_wPCDCmd As ClsCommandWrapper)
            wPCDCmd = _wPCDCmd
        End Sub

        Public Property wPCDCmd As ClsCommandWrapper
        Public ReadOnly Property Children As New ObservableCollection(Of ViewModel_TreeView_Base)

        Private _SelectedObject As ViewModel_TreeView_Base
        Public Property SelectedObject As ViewModel_TreeView_Base
            Get
                Return _SelectedObject
            End Get
            Set(value As ViewModel_TreeView_Base)
                _SelectedObject = value
                OnPropertyChanged(NameOf(SelectedObject))
            End Set
        End Property

        Protected Sub OnPropertyChanged(_Name As String)
            RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(_Name))
        End Sub

        Public Overrides Function ToString() As String
            Return If(wPCDCmd Is Nothing, String.Empty, $"{wPCDCmd.ID} ({wPCDCmd.Type})")
        End Function
    End Class

    ''' <summary>The commands of a part program as a tree: one child node per command, in program order.</summary>
    Public Class ViewModel_PCDCommands
        Inherits ViewModel_TreeView_Base

        Public Sub New(_WrappedPP As ClsPPWrapper, _Progress As IProgress(Of ClsStatusBarInfo), _CancellationToken As CancellationToken)
            WrappedPP = _WrappedPP
            Dim cmds = _WrappedPP.PP.Commands
            Dim info As ClsStatusBarInfo = If(_Progress Is Nothing, Nothing, New ClsStatusBarInfo(cmds.Count))
            For n As Integer = 1 To cmds.Count
                _CancellationToken.ThrowIfCancellationRequested()
                Dim cmd = cmds.Item(n)
                Children.Add(New ViewModel_TreeView_Base(New ClsCommandWrapper(cmd, cmds, n - 1, New ClsUID(cmd, cmds))))
                info?.ReportProgressAbsoluteInUpdateInterval(_Progress, n, cmds.Count)
            Next
        End Sub

        Public ReadOnly Property WrappedPP As ClsPPWrapper

        Private _IsModified As Boolean
        ''' <summary>Whether the part program was changed since the tree was read.</summary>
        Public Property IsModified As Boolean
            Get
                Return _IsModified
            End Get
            Set(value As Boolean)
                _IsModified = value
                OnPropertyChanged(NameOf(IsModified))
            End Set
        End Property
    End Class

End Namespace

Namespace Common.PCDCommandsMVVM.Converters

    ''' <summary>Hands the values of a MultiBinding on as one array (e.g. as a command parameter).</summary>
    Public Class ConverterMultiValue
        Implements System.Windows.Data.IMultiValueConverter

        Public Function Convert(values() As Object, targetType As Type, parameter As Object, culture As Globalization.CultureInfo) As Object Implements System.Windows.Data.IMultiValueConverter.Convert
            Return values.Clone()
        End Function

        Public Function ConvertBack(value As Object, targetTypes() As Type, parameter As Object, culture As Globalization.CultureInfo) As Object() Implements System.Windows.Data.IMultiValueConverter.ConvertBack
            Return TryCast(value, Object())
        End Function
    End Class

End Namespace
