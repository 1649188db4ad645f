' Provides two WPF binding helpers. DispatcherTimerView wraps a UI timer handle and a workspace
' view model. XAML can bind through it to the handle's enabled state, to a second, workspace-owned
' timer's enabled state and interval, and to the workspace's feature-and-operation collection
' view. Its setters push values straight into the timers and settings, then raise PropertyChanged.
' The workspace must be set, normally by the constructor, before any workspace-backed property is
' read or written. BindingProxy is a Freezable holding one Data dependency property, the common
' pattern for giving resources a bound DataContext value.
Imports System.ComponentModel
Imports System.Windows
Imports CSVToPCDConverter_NS.ViewModel.Services

Namespace ViewModel

    ''' <summary>
    ''' Keeps no timer state of its own except the PP enable flag and the two request flags.
    ''' Everything else is read from or written to the handle and the workspace on each access.
    ''' </summary>
    Public Class DispatcherTimerView
        Implements INotifyPropertyChanged

        ''' <summary>
        ''' Backing field for DispatcherTimer. The property neither validates nor notifies, so
        ''' replacing the handle after binding leaves IsEnabled bindings showing the old handle's
        ''' state until something raises IsEnabled.
        ''' </summary>
        Private _DispatcherTimer As IUITimerHandle

        ''' <summary>
        ''' Constructor
        ''' </summary>
        Public Sub New(ByRef VM_AvalonWorkspace As ViewModel_Workspace, _DispatcherTimer As IUITimerHandle)
            ' The field is assigned directly instead of through VM_AvalonWorkspace, so no
            ' PropertyChanged is raised while the object is still being constructed. The ByRef
            ' parameter is only read.
            _VM_AvalonWorkspace = VM_AvalonWorkspace
            Me.DispatcherTimer = _DispatcherTimer
        End Sub

        Public Property DispatcherTimer As IUITimerHandle
            Get
                Return _DispatcherTimer
            End Get
            Set(value As IUITimerHandle)
                _DispatcherTimer = value
            End Set
        End Property

        Public ReadOnly Property CollectionView_FeaturesAndOperations As System.Windows.Data.ListCollectionView
            Get
                ' Evaluated on every read and never cached. If the feature view model or its
                ' execution-order list is Nothing, the result is Nothing, so bindings must
                ' tolerate a null view. VM_AvalonWorkspace itself must not be Nothing here.
                If VM_AvalonWorkspace.VM_CSVFeatures IsNot Nothing AndAlso
                    VM_AvalonWorkspace.VM_CSVFeatures.VM_FeaturesAndOperationsInExecutionOrder IsNot Nothing Then
                    ' In VB, assigning to the property's own name inside Get sets the implicit
                    ' return variable, so the next line returns that value instead of reading the
                    ' property again.
                    CollectionView_FeaturesAndOperations = VM_AvalonWorkspace.VM_CSVFeatures.VM_FeaturesAndOperationsInExecutionOrder.CollectionView_FeatureAndOperation
                    Return CollectionView_FeaturesAndOperations
                End If
                Return Nothing
            End Get
        End Property

        ''' <summary>
        ''' Hidden from debugger variable windows; the public VM_AvalonWorkspace property shows the
        ''' same object.
        ''' </summary>
        <DebuggerBrowsable(DebuggerBrowsableState.Never)>
        Protected _VM_AvalonWorkspace As ViewModel_Workspace
        Public Property VM_AvalonWorkspace As ViewModel_Workspace
            Get
                Return _VM_AvalonWorkspace
            End Get
            Set(value As ViewModel_Workspace)
                ' This notifies only its own name. CollectionView_FeaturesAndOperations and the PP
                ' properties that read through the workspace get no change notification from this
                ' setter.
                _VM_AvalonWorkspace = value
                OnPropertyChanged("VM_AvalonWorkspace")
            End Set
        End Property

        ''' <summary>
        ''' Plain auto-properties with no change notification. IsUpdateOnUIRequested is also
        ''' overwritten whenever IsEnabled is set, so it mirrors the last enabled value written
        ''' through this class.
        ''' </summary>
        Public Property IsUpdateOnUIRequested As Boolean
        Public Property IsAutoLoadMRRequested As Boolean

        ''' <summary>
        ''' One of the dispatchers Properties: IsEnabled
        ''' </summary>
        ''' <returns></returns>
        <DebuggerBrowsable(DebuggerBrowsableState.Never)>
        Public Property IsEnabled As Boolean
            Get
                ' Reads the live state of the handle, so a change made directly on the handle
                ' shows here on the next read but raises no PropertyChanged. Requires
                ' DispatcherTimer to be set.
                Return DispatcherTimer.IsEnabled
            End Get
            Set(value As Boolean)
                ' The timer is switched first, the request flag is copied next, and listeners are
                ' notified last, so an IsEnabled handler sees both values already updated.
                DispatcherTimer.IsEnabled = value
                IsUpdateOnUIRequested = value
                OnPropertyChanged("IsEnabled")
            End Set
        End Property

        Protected _IsEnabled_DispatcherTimerPP As Boolean
        ''' <summary>
        ''' Enable or disable the dipatcher for INS and PP-Status handling
        ''' </summary>
        ''' <returns></returns>
        Public Property IsEnabled_DispatcherTimerPP As Boolean
            Get
                ' Returns the last value written through this property, not the state of
                ' DispatcherTimer_PP, so the two can differ if the timer is toggled elsewhere.
                ' Starts as False.
                Return _IsEnabled_DispatcherTimerPP
            End Get
            Set(value As Boolean)
                _IsEnabled_DispatcherTimerPP = value
                ' Both branches write the same Boolean as value to the workspace timer.
                If value Then
                    VM_AvalonWorkspace.DispatcherTimer_PP.IsEnabled = True
                Else
                    VM_AvalonWorkspace.DispatcherTimer_PP.IsEnabled = False
                End If
                OnPropertyChanged("IsEnabled_DispatcherTimerPP")
            End Set
        End Property
        ''' <summary>
        ''' TotalSeconds is rounded to whole seconds. An interval set from 90 is 1 min 30.010 s and
        ''' reads back as 90.
        ''' </summary>
        Public Property Interval_DispatcherTimerPP As Integer
            Get
                ' Reads through to the workspace timer each time, so an interval set elsewhere is
                ' reflected here.
                Return CInt(Math.Round(VM_AvalonWorkspace.DispatcherTimer_PP.Interval.TotalSeconds))
            End Get
            Set(value As Integer)
                VM_AvalonWorkspace.DispatcherTimer_PP.Interval = New TimeSpan(0, 0, 0, value, 10)
                ' The settings store whole seconds only, without the extra 10 milliseconds. The
                ' timer is updated first, so if VM_CSVFeatures or VM_CSVSettings is Nothing this
                ' line throws after the timer has already changed.
                VM_AvalonWorkspace.VM_CSVFeatures.VM_CSVSettings.IntervalTimer_PP = value
                OnPropertyChanged("Interval_DispatcherTimerPP")
            End Set
        End Property

        Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged
#Region "INPC"
        ''' <summary>
        ''' Public, so outside code can raise notifications for this object, for example for
        ''' CollectionView_FeaturesAndOperations, which has no setter here.
        ''' </summary>
        Public Overridable Sub OnPropertyChanged(propertyName As String)
            RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(propertyName))
        End Sub
#End Region
    End Class


    ''' <summary>
    ''' Allows Bindings to LoadXML_FromLines.
    ''' e.g. XML_PCDBefehle.xml and XAML/View_PCDBefehle.xaml
    ''' Approach: http://stackoverflow.com/questions/11623635/c-sharp-loading-xaml-templates-from-external-xml-file
    ''' And as stated in the question, the top of your XAML code should resemble the following:
    '''        <Windows.Resources> 
    '''                <ResourceDictionary>                        
    '''                    <ResourceDictionary.MergedDictionaries>                           
    '''                        <!--Raw file opened in write mode-->                            
    '''                        <XamlReader x:Key="XamlPCDBefehle"
    '''                             x:FactoryMethod="System.Windows.Markup.XamlReader.Parse">                                
    '''                            <x:Arguments>                                  
    '''                                <sys:String 
    '''                                         
    '''                                         xmlns="http://schemas.microsoft.com/winfx/2006/xaml/presentation"
    '''                                         xmlns:x="http://schemas.microsoft.com/winfx/2006/xaml"
    '''                                         xmlns:sys="clr-namespace:System;assembly=mscorlib"
    '''                                         xmlns:vsm="clr-namespace:System.Windows;assembly=PresentationFramework">                                    
    '''                                    <![CDATA[                                      
    '''                                    <ResourceDictionary>
    '''                                    <DataTemplate x:Key="PCDBefehle" DataType="PCDBefehle"> 
    '''                                    <StackPanel>
    '''                                    <!--.....-->
    '''                                    </StackPanel>
    '''                                    </DataTemplate>
    '''                                    </ResourceDictionary>
    '''                                    ]]>        
    '''                                </sys:String>                               
    '''                            </x:Arguments>                                   
    '''                        </XamlReader>                  
    '''                     </ResourceDictionary.MergedDictionaries>
    '''                </ResourceDictionary>
    '''         </Window.Resources>
    ''' </summary>
    Public Class BindingProxy
        Inherits Freezable

#Region "Memberfields"
        ' http://stackoverflow.com/questions/8660172/binding-data-temp-from-codebehind-in-xaml-with-freezable/14412933#14412933
        Public Shared ReadOnly DataProperty As DependencyProperty = DependencyProperty.Register("Data", GetType(Object), GetType(BindingProxy), New UIPropertyMetadata(Nothing))
        ' Using a DependencyProperty as the backing store for Data.This enables animation, styling, binding, etc...
#End Region 'Memberfields

        ''' <summary>
        ''' Freezable calls this to create a new empty instance when it clones. It must return the
        ''' derived type so copies are still BindingProxy objects.
        ''' </summary>
        Protected Overrides Function CreateInstanceCore() As Freezable
            Return New BindingProxy()
        End Function

        ''' <summary>
        ''' CLR wrapper over DataProperty. Bindings and styles go through the dependency property
        ''' system directly, so these accessors must stay plain GetValue and SetValue calls with no
        ''' extra logic.
        ''' </summary>
        Public Property Data() As Object
            Get
                Return GetValue(DataProperty)
            End Get
            Set(value As Object)
                SetValue(DataProperty, value)
            End Set
        End Property
    End Class

End Namespace
