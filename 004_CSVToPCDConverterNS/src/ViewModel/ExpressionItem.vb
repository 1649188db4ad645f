' Defines a bindable view-model entry for one filter expression. The interface fixes the members a
' filter view binds to, and the class stores them: a display label and tooltip, a Filter over
' ViewModel_FeatureAndOperation, and the owning ClsFilterView. Only ConnectorVisibility raises
' PropertyChanged, so a bound view picks up changes to the other properties only when it reads
' them again.
Imports System.ComponentModel
Imports System.Windows
Imports LambdaExpressionBuilder.Generics

Namespace ViewModel

    Public Interface IExpressionItem : Inherits INotifyPropertyChanged

        Property ParentFilterView As ClsFilterView
        Property Label As String
        Property ToolTip As String
        Property Filter As Filter(Of ViewModel_FeatureAndOperation)
        Property ConnectorVisibility As Visibility

    End Interface

    Public Class ExpressionItem : Implements IExpressionItem

        Property ParentFilterView As ClsFilterView Implements IExpressionItem.ParentFilterView

        Property Label As String Implements IExpressionItem.Label
            Get
                Return m_Label
            End Get
            Set(ByVal value As String)
                ' Setting the label raises no notification, unlike ConnectorVisibility.
                m_Label = value
            End Set
        End Property
        
        Property ToolTip As String Implements IExpressionItem.ToolTip
            Get
                Return m_ToolTip
            End Get
            Set(ByVal value As String)
                m_ToolTip = value
            End Set
        End Property

        Property Filter As Filter(Of ViewModel_FeatureAndOperation) Implements IExpressionItem.Filter
        Public Property ConnectorVisibility As Visibility Implements IExpressionItem.ConnectorVisibility
            Get
                Return m_ConnectorVisibility
            End Get
            Set(value As Visibility)
                m_ConnectorVisibility = value
                ' The string must match the property name exactly, or bindings to
                ' ConnectorVisibility will not refresh.
                OnPropertyChanged("ConnectorVisibility")
            End Set
        End Property


#Region " INotifyPropertyChanged Members "

        Public Event PropertyChanged As System.ComponentModel.PropertyChangedEventHandler Implements IExpressionItem.PropertyChanged

        ''' <summary>
        ''' This is public, so outside code can raise a notification under any property name it
        ''' passes.
        ''' </summary>
        Public Sub OnPropertyChanged(ByVal value As String)
            RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(value))
        End Sub

        Private m_Label As String
        Private m_ToolTip As String
        ''' <summary>
        ''' Defaults to Visible, so a new item shows its connector until something sets it
        ''' otherwise.
        ''' </summary>
        Private m_ConnectorVisibility As Visibility = Visibility.Visible

#End Region

    End Class

End Namespace
