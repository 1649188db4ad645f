' Holds WPF view models for showing measurement geometry, operands, the main window and
' feature-mapping candidates. ClsIppVectorPresenter copies a Vector3D, turns each coordinate into
' a bound display string, and keeps a change flag plus a list of reasons per axis in a Reason
' list. ClsOperandPresenter copies identity data from an Operand and reads localized tooltip texts
' from its owning feature presenter. ViewModel_MainWindow builds the status bar and window title.
' ViewModel_FeaturesToMap keeps ViewModel_FeatureToMap pairs and exposes a filtered view of them,
' sorted nearest first. Failures are caught and shown in a message box or sent over
' WeakReferenceMessenger rather than thrown to callers.
Option Explicit On

Imports System.ComponentModel
Imports System.Globalization
Imports System.Windows
Imports System.Windows.Data
Imports System.Windows.Input
Imports CommunityToolkit.Mvvm.Messaging
Imports Common.WpfCustomControlLib
Imports CSVToPCDConverter_NS.Messages
Imports IppDMSServiceLibraryNS.IppDmsNS

Namespace ViewModel
''' <summary>
''' Wraps a Vector3D for display: the inherited x, y, z hold the numbers, while sX, sY, sZ and the
''' labels are what the UI binds to.
''' </summary>
Public Class ClsIppVectorPresenter
    Inherits Vector3D
    Implements INotifyPropertyChanged

    Private FeatureAndOperationView As ViewModel_FeatureAndOperation

    ''' <summary>
    ''' Typed as String, so the Boolean passed to the constructor is stored as its text form and
    ''' turned back into a Boolean by the constructor's If test.
    ''' </summary>
    Private _IsVector As String
    Protected _xLabel As String = "X"
    Protected _yLabel As String = "Y"
    Protected _zLabel As String = "Z"
    Protected _sX As String
    Protected _sY As String
    Protected _sZ As String
    ''' <summary>
    ''' The constructor replaces this default with a width-aligned format for either a vector or a
    ''' point.
    ''' </summary>
    Protected _StringFormat As String = "{}{0:F3}"

    Private _Name As String

    Protected _IsChangeOnX As Boolean
    Protected _IsChangeOnXReason As Reason

    Protected _IsChangeOnY As Boolean
    Protected _IsChangeOnYReason As Reason

    Protected _IsChangeOnZ As Boolean
    Protected _IsChangeOnZReason As Reason

    Public Sub New()

    End Sub

    ''' <summary>
    ''' If given Nothing, it returns at once: the name, coordinates and formatted strings keep their
    ''' defaults, and the three Reason lists stay unset until ResetChangeStatus creates them.
    ''' </summary>
    Public Sub New(_Vector3D As Vector3D, sVectorName As String, _IsVector As Boolean)

        Try
            If _Vector3D Is Nothing Then Exit Sub

            Name = sVectorName

            IsVector = _IsVector

            If IsVector Then
                Me.xLabel = "I"
                Me.yLabel = "J"
                Me.zLabel = "K"

                ' Pads each component to 10 characters with 6 decimals, so 0.5 becomes "
                ' 0.500000". The point format gives 11 characters with 3 decimals, so 123.4567
                ' becomes "    123.457". String.Format uses the current culture, so the decimal
                ' separator follows it.
                StringFormat = "{0,10:F6}"   'This is for vector
            Else
                StringFormat = "{0,11:F3}"  'This is for a point
            End If

            ' The Specified flags are copied with the values, so the presenter keeps which
            ' components the source actually carried.
            Me.x = _Vector3D.x
            Me.xSpecified = _Vector3D.xSpecified
            ' sX, sY and sZ are only formatted here. Assigning x, y or z later does not refresh
            ' them.
            Me.sX = String.Format(StringFormat, Me.x)

            Me.y = _Vector3D.y
            Me.ySpecified = _Vector3D.ySpecified
            Me.sY = String.Format(StringFormat, Me.y)

            Me.z = _Vector3D.z
            Me.zSpecified = _Vector3D.zSpecified
            Me.sZ = String.Format(StringFormat, Me.z)

            ' Each axis gets its own empty Reason list, so the reason setters below can append to
            ' it.
            Me._IsChangeOnXReason = New Reason
            Me._IsChangeOnYReason = New Reason
            Me._IsChangeOnZReason = New Reason

        Catch ex As Exception
            CustomMessageBox.Show(ex.Message, "ClsIppVectorPresenter - Sub New()", MessageBoxButton.OK, MessageBoxImage.Warning)
        End Try

    End Sub

    ''' <summary>
    ''' Builds a new Point from the current x, y, z on every read.
    ''' </summary>
    Public ReadOnly Property NominalPoint As Common.Math.WAI.Point
        Get
            Return New Common.Math.WAI.Point(x, y, z)
        End Get
    End Property

    Public Property IsVector As String
        Get
            Return _IsVector
        End Get
        Set(value As String)
            _IsVector = value
        End Set
    End Property

    ''' <summary>X|I</summary>
    Public Property xLabel As String
        Get
            Return _xLabel
        End Get
        Set(ByVal value As String)
            _xLabel = value
            OnPropertyChanged("xLabel")
        End Set
    End Property

    ''' <summary>Y|J</summary>
    Public Property yLabel As String
        Get
            Return _yLabel
        End Get
        Set(ByVal value As String)
            _yLabel = value
            OnPropertyChanged("yLabel")
        End Set
    End Property

    ''' <summary>Z|K</summary>
    Public Property zLabel As String
        Get
            Return _zLabel
        End Get
        Set(ByVal value As String)
            _zLabel = value
            OnPropertyChanged("zLabel")
        End Set
    End Property

    ''' <summary>
    ''' This is the preformatted text for x. Setting it raises PropertyChanged, but it does not
    ''' parse the text back into x.
    ''' </summary>
    Public Property sX As String
        Get
            Return _sX
        End Get
        Set(ByVal value As String)
            _sX = value
            OnPropertyChanged("sX")
        End Set
    End Property

    Public Property sY As String
        Get
            Return _sY
        End Get
        Set(ByVal value As String)
            _sY = value
            OnPropertyChanged("sY")
        End Set
    End Property

    Public Property sZ As String
        Get
            Return _sZ
        End Get
        Set(ByVal value As String)
            _sZ = value
            OnPropertyChanged("sZ")
        End Set
    End Property
    Public Property StringFormat As String
        Get
            Return _StringFormat
        End Get
        Set(ByVal value As String)
            _StringFormat = value
            OnPropertyChanged("StringFormat")
        End Set
    End Property
    Public Property Name As String
        Get
            Return _Name
        End Get
        Set(value As String)
            _Name = value
        End Set
    End Property

    Public Property IsChangeOnX As Boolean
        Get
            Return _IsChangeOnX
        End Get
        Set(ByVal value As Boolean)
            _IsChangeOnX = value
            OnPropertyChanged("IsChangeOnX")
        End Set
    End Property
    ''' <summary>
    ''' Reading returns every stored reason joined by CRLF. Writing appends instead of replacing,
    ''' and an empty or Nothing value clears the list through Reason.Add. For example, setting "a",
    ''' then "b", gives "a" CRLF "b", and setting "" then gives "".
    ''' </summary>
    Public Property IsChangeOnXReason As String
        Get
            Return String.Join(vbCrLf, _IsChangeOnXReason)
        End Get
        Set(ByVal value As String)
            _IsChangeOnXReason.Add(value)
            OnPropertyChanged("IsChangeOnXReason")
        End Set
    End Property
    Public Property IsChangeOnY As Boolean
        Get
            Return _IsChangeOnY
        End Get
        Set(ByVal value As Boolean)
            _IsChangeOnY = value
            OnPropertyChanged("IsChangeOnY")
        End Set
    End Property
    ''' <summary>
    ''' Works like IsChangeOnXReason: it appends on set, clears on an empty value, and joins with
    ''' CRLF on get.
    ''' </summary>
    Public Property IsChangeOnYReason As String
        Get
            Return String.Join(vbCrLf, _IsChangeOnYReason)
        End Get
        Set(ByVal value As String)
            _IsChangeOnYReason.Add(value)
            OnPropertyChanged("IsChangeOnYReason")
        End Set
    End Property
    Public Property IsChangeOnZ As Boolean
        Get
            Return _IsChangeOnZ
        End Get
        Set(ByVal value As Boolean)
            _IsChangeOnZ = value
            OnPropertyChanged("IsChangeOnZ")
        End Set
    End Property
    ''' <summary>
    ''' Works like IsChangeOnXReason: it appends on set, clears on an empty value, and joins with
    ''' CRLF on get.
    ''' </summary>
    Public Property IsChangeOnZReason As String
        Get
            Return String.Join(vbCrLf, _IsChangeOnZReason)
        End Get
        Set(ByVal value As String)
            _IsChangeOnZReason.Add(value)
            OnPropertyChanged("IsChangeOnZReason")
        End Set
    End Property

    ''' <summary>
    ''' Swaps in new empty Reason lists and clears the three flags. PropertyChanged is raised for
    ''' the flags through their setters, but not for the reason properties. Returns True unless an
    ''' exception was caught.
    ''' </summary>
    Public Function ResetChangeStatus() As Boolean


        Dim bResult As Boolean = False

        Try
            ' The lists are replaced, not cleared, so a Reason instance obtained earlier keeps its
            ' old entries.
            Me._IsChangeOnXReason = New Reason
            Me._IsChangeOnYReason = New Reason
            Me._IsChangeOnZReason = New Reason

            IsChangeOnX = False
            IsChangeOnY = False
            IsChangeOnZ = False

            bResult = True

        Catch ex As Exception
            CustomMessageBox.Show(ex.Message, "ClsIppVectorPresenter - ResetChangeStatus()", MessageBoxButton.OK, MessageBoxImage.Warning)
        End Try

        Return bResult

    End Function


    ''' <summary>
    ''' Returns True as soon as any one axis flag is set. The X, Y, Z order only decides which check
    ''' ends the Try first.
    ''' </summary>
    Public Function IsChangeFeature() As Boolean

        Dim bResult As Boolean = False

        Try
            If IsChangeOnX Then
                bResult = True
                Exit Try
            End If

            If IsChangeOnY Then
                bResult = True
                Exit Try
            End If

            If IsChangeOnZ Then
                bResult = True
                Exit Try
            End If
        Catch ex As Exception
            CustomMessageBox.Show(ex.Message, "ClsIppVectorPresenter - IsChangeFeature()", MessageBoxButton.OK, MessageBoxImage.Warning)
        End Try

        Return bResult

    End Function


    ''' <summary>
    ''' Creates the COM object late-bound through its ProgID. Because this happens outside the Try,
    ''' a creation failure reaches the caller, while a failure during the assignments is shown and
    ''' the partly filled object is still returned.
    ''' </summary>
    Public Function ToPointData() As PCDLRN.PointData

        Dim pd = CType(CreateObject("PCDLRN.PointData"), PCDLRN.PointData)

        Try
            ' The presenter's x, y, z go into the I, J, K fields, whether this instance holds a
            ' vector or a point.
            pd.I = Me.x
            pd.J = Me.y
            pd.K = Me.z

        Catch ex As Exception
            CustomMessageBox.Show(ex.Message, "ClsIppVectorPresenter - ToPointData()", MessageBoxButton.OK, MessageBoxImage.Warning)
        End Try

        Return pd

    End Function

    ''' <summary>
    ''' Returns Nothing if the Point constructor throws, so callers must handle Nothing.
    ''' </summary>
    Public Function ToPoint() As Common.Math.WAI.Point

        Dim _Point As Common.Math.WAI.Point = Nothing

        Try
            _Point = New Common.Math.WAI.Point(Me.x, Me.y, Me.z)

        Catch ex As Exception
            CustomMessageBox.Show(ex.Message, "ClsIppVectorPresenter - ToPoint()", MessageBoxButton.OK, MessageBoxImage.Warning)
        End Try

        Return _Point

    End Function


#Region "PropertyChanged Handling"
    Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged

    ''' <summary>
    ''' Raises the event with the given name. The setters pass their own names as literal strings,
    ''' so renaming a property means updating its string too.
    ''' </summary>
    Protected Overridable Sub OnPropertyChanged(ByVal propertyName As String)

        RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(propertyName))
    End Sub
#End Region

End Class

'https://stackoverflow.com/questions/2371215/inherit-a-generic-list-t-class
Public Class Reason
    Inherits List(Of String)


    Public Sub New()

    End Sub

    ''' <summary>
    ''' Overloads hides List.Add only when the call goes through a Reason reference. An empty or
    ''' Nothing value clears all stored reasons instead of being added, and a call through a List(Of
    ''' String) reference uses the base Add, which skips this rule.
    ''' </summary>
    Public Overloads Sub Add(ByVal _sValue As String)

        If String.IsNullOrEmpty(_sValue) Then
            Me.Clear()
            Exit Sub
        End If

        MyBase.Add(_sValue)

    End Sub

End Class

Partial Public Class ClsOperandPresenter
    Inherits ClsIppBasePresenter


    Private FeatureAndOperationView As ViewModel_FeatureAndOperation

    ''' <summary>
    ''' These localized tooltip texts are read once in the constructor from the owning feature
    ''' presenter.
    ''' </summary>
    Private sAxisIsMissing As String
    Private sAxis As String

    Private Const ConstClassName As String = "ClsOperandPresenter"

    Private _uuid As String
    Public Property uuid As String
        Get
            Return _uuid
        End Get
        Set(ByVal value As String)
            _uuid = value
        End Set
    End Property

    Private _Index As String
    Public Property Index As String
        Get
            Return _Index
        End Get
        Set(ByVal value As String)
            _Index = value
        End Set
    End Property

    Private _Role As String
    Public Property Role As String
        Get
            Return _Role
        End Get
        Set(ByVal value As String)
            _Role = value
        End Set
    End Property

    ''' <summary>
    ''' Returns an empty string when there is no feature presenter, so bindings never get Nothing.
    ''' </summary>
    Public ReadOnly Property Name As String
        Get
            If Not IppDMSFeatureView Is Nothing Then
                Return IppDMSFeatureView.Name
            Else
                Return String.Empty
            End If

        End Get
    End Property

    ''' <summary>
    ''' Reads the type name from the feature presenter's IPEType. It is empty when there is no
    ''' presenter.
    ''' </summary>
    Public ReadOnly Property TypeName As String
        Get
            If Not IppDMSFeatureView Is Nothing Then
                Return IppDMSFeatureView.IPEType.Name
            Else
                Return String.Empty
            End If

        End Get
    End Property

    ''' <summary>
    ''' defines nullable attribute "index"
    ''' </summary>
    ''' <value>true if index is set (xx100), false if not set (xx000) and just an Operandelement (xx001|02|03 in xx1_0000)</value>
    Private _IndexSpecified As Boolean
    Public Property IndexSpecified As Boolean
        Get
            Return _IndexSpecified
        End Get
        Set(ByVal value As Boolean)
            _IndexSpecified = value
        End Set
    End Property


    ''' <summary>
    ''' The feature presenter is stored before the Try, so the error handler below can add its
    ''' SystemID and CSV feature to the message.
    ''' </summary>
    Public Sub New(ByRef _Operand As Operand, _IppDMSFeatureView As ClsIppDMSFeaturePresenter)
        Me.IppDMSFeatureView = _IppDMSFeatureView

        Try
            Me.FeatureAndOperationView = _IppDMSFeatureView.FeatureAndOperationPresenter

            Me.Operand = _Operand

            ' The uuid comes from the first IPE_Geometric_ref entry. An empty sequence (First) or
            ' an entry that is not a SuperID (DirectCast) throws and ends up in the Catch, leaving
            ' the remaining fields unset.
            Me.uuid = DirectCast(_Operand.IPE_Geometric_ref.First, SuperID).uuid

            ' The numeric Index is kept as text through CStr, and IndexSpecified records
            ' separately whether it was set.
            Me.Index = CStr(_Operand.Index)

            Me.IndexSpecified = _Operand.IndexSpecified

            Me.Role = _Operand.Role

            Me.sAxisIsMissing = FeatureAndOperationView.Localize.ToolTip.ChangeManager_AxisIsMissing
            Me.sAxis = FeatureAndOperationView.Localize.ToolTip.ChangeManager_Axis

        Catch ex As Exception
            Dim sCaption As String = String.Format("{0} - Sub New()", ConstClassName)
            Dim sMessage As String = String.Format("{0}{1}{2}{3} - {4}",
                                                   ex.Message,
                                                   Environment.NewLine,
                                                   Environment.NewLine,
                                                   Me.IppDMSFeatureView.SystemID,
                                                   Me.IppDMSFeatureView.CSVFeature.ToString)

            ' The error goes out as a messenger message instead of a direct message box, so
            ' whichever recipient is registered for SentMessagboxMessage decides how to show it.
            Dim Settings As New Common.BasisKlassen.Messages.SentMessagboxMessage(sMessage, sCaption, MessageBoxButton.OK, MessageBoxImage.Warning)
            WeakReferenceMessenger.Default.[Send](Settings)
        End Try

    End Sub

    Private _OperandsView As ListCollectionView
    Public ReadOnly Property OperandsView As ListCollectionView
        Get
            Return _OperandsView
        End Get
    End Property

    Private _Operand As Operand
    Public Property Operand As Operand
        Get
            Return _Operand
        End Get
        Set(ByVal value As Operand)
            _Operand = value
        End Set
    End Property

    Private _ReferencedFeatureView As ViewModel_FeatureAndOperation
    Public Property ReferencedFeatureView As ViewModel_FeatureAndOperation
        Get
            Return _ReferencedFeatureView
        End Get
        Set(ByVal value As ViewModel_FeatureAndOperation)
            _ReferencedFeatureView = value
        End Set
    End Property

End Class


''' <summary>
''' Owns the status bar presenter and the window title for the main window, and passes cursor
''' changes on through the messenger.
''' </summary>
Public Class ViewModel_MainWindow
    Implements INotifyPropertyChanged

    Private i_VM_CSVFeatures As ViewModel_CSVFeatures

    Private Const ConstClassName As String = "ViewModel_MainWindow"


#Region "Properties"

    Protected _Window As Window
    Public Property Window As Window
        Get
            Return _Window
        End Get
        Set(ByVal value As Window)
            _Window = value

            OnPropertyChanged("Window")
        End Set
    End Property

    Protected _Title As String
    Public Property Title As String
        Get
            Return _Title
        End Get
        Set(ByVal value As String)
            _Title = value

            OnPropertyChanged("Title")
        End Set
    End Property

    Protected _VM_StatusBar As Common.Presentation.StatusBarViewModel.ClsStatusBarPresenter
    Public Property VM_StatusBar As Common.Presentation.StatusBarViewModel.ClsStatusBarPresenter
        Get
            Return _VM_StatusBar
        End Get
        Set(value As Common.Presentation.StatusBarViewModel.ClsStatusBarPresenter)
            _VM_StatusBar = value
            OnPropertyChanged("VM_StatusBar")
        End Set
    End Property

    Protected _Cursor As Cursor
    Property Cursor As Cursor
        Get
            Return Me._Cursor
        End Get
        Set(value As Cursor)
            Me._Cursor = value

            OnPropertyChanged("Cursor")

        End Set
    End Property

    ''' <summary>
    ''' Reads the current thread's culture on every access, so it follows any later culture change
    ''' on that thread.
    ''' </summary>
    Public ReadOnly Property SelectedCultureInfo As CultureInfo
        Get
            Return System.Threading.Thread.CurrentThread.CurrentCulture
        End Get
    End Property

#End Region 'Properties

#Region "Methods"

    Public Sub New()

    End Sub

    ''' <summary>
    ''' Keeps the CSV features view model, builds the status bar from its VM_PCD, and puts the title
    ''' together from the localized main-form text.
    ''' </summary>
    Public Sub New(ByRef VM_CSVFeatures As ViewModel_CSVFeatures)

        Try

            i_VM_CSVFeatures = VM_CSVFeatures

            ' Assigned through the field, so no PropertyChanged is raised during construction.
            _VM_StatusBar = New Common.Presentation.StatusBarViewModel.ClsStatusBarPresenter(VM_CSVFeatures.VM_PCD)

            If System.Windows.Application.Current IsNot Nothing Then
                ' Registers the status bar under the "AppStatusBar" resource key so it can be
                ' found by that key. This step is skipped when no WPF Application is running.
                System.Windows.Application.Current.Resources("AppStatusBar") = _VM_StatusBar
            End If

            Title = Common.BasisKlassen.SharedMethods.WindowTitle.GetWindowTitle(Services.MiscViewModelLocalization.GetString("frmMainText"), True)

            ' Each active workspace mode adds its own suffix, so test and core view together give
            ' "... (-TESTVIEW) (-COREVIEW)".
            If VM_CSVFeatures.VM_AvalonWorkspace.IsTestView Then
                Title += " (-TESTVIEW)"
            End If

            If VM_CSVFeatures.VM_AvalonWorkspace.IsCoreView Then
                Title += " (-COREVIEW)"
            End If

            If VM_CSVFeatures.VM_AvalonWorkspace.IsPerformanceView Then
                Title += " (-PERFORMANCEVIEW)"
            End If

        Catch ex As Exception
            CustomMessageBox.Show(ex.Message, "ViewModel_MainWindow - Sub New()", MessageBoxButton.OK, MessageBoxImage.Warning)
        End Try

    End Sub

#End Region 'Methods

#Region "Methods"

    ''' <summary>
    ''' Sends a SwitchCursor message with the requested cursor. It does not assign this class's
    ''' Cursor property itself.
    ''' </summary>
    Public Sub SwitchTheCursor(_Cursor As Input.Cursor)

        Dim sCaption As String = String.Format("{0} - {1}", ConstClassName, "SwitchTheCursor")

        Try
            Dim Settings As New SwitchCursor(_Cursor)
            WeakReferenceMessenger.Default.[Send](Settings)

        Catch ex As Exception
            CustomMessageBox.Show(ex.Message, sCaption, MessageBoxButton.OK, MessageBoxImage.Warning)
        End Try

    End Sub
#End Region 'Methods

#Region "PropertyChanged Handling"
    Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged

    Protected Overridable Sub OnPropertyChanged(ByVal propertyName As String)

        RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(propertyName))
    End Sub
#End Region

End Class

''' <summary>
''' Keeps the candidate pairs for mapping, together with a filtered, sorted view of the ones still
''' available.
''' </summary>
Public Class ViewModel_FeaturesToMap
    Inherits Common.MTObservableCollection.MTObservableCollection(Of ViewModel_FeatureToMap)

    <DebuggerBrowsable(DebuggerBrowsableState.Never)>
    Protected _VM_ClosestFeature As ViewModel_FeatureToMap
    Public Property VM_ClosestFeature As ViewModel_FeatureToMap

        Get
            Return Me._VM_ClosestFeature
        End Get
        Set(value As ViewModel_FeatureToMap)
            Me._VM_ClosestFeature = value

            OnPropertyChanged(New PropertyChangedEventArgs("VM_ClosestFeature"))
        End Set
    End Property

    <DebuggerBrowsable(DebuggerBrowsableState.Never)>
    Protected _CollectionView_AvailableFeaturesForMapping As ListCollectionView
    Public Property CollectionView_AvailableFeaturesForMapping As ListCollectionView

        Get
            Return Me._CollectionView_AvailableFeaturesForMapping
        End Get
        Set(value As ListCollectionView)
            Me._CollectionView_AvailableFeaturesForMapping = value

            OnPropertyChanged(New PropertyChangedEventArgs("CollectionView_AvailableFeaturesForMapping"))
        End Set
    End Property




    Public Sub New()
        Try
            ' The view wraps this collection itself. Items pass FeatureAvailableForMapping and are
            ' ordered by ascending Distance, so the view's first item is the nearest available
            ' candidate.
            Me._CollectionView_AvailableFeaturesForMapping = New ListCollectionView(Me)
            Me._CollectionView_AvailableFeaturesForMapping.Filter = AddressOf FeatureAvailableForMapping

            Me._CollectionView_AvailableFeaturesForMapping.SortDescriptions.Add(New SortDescription("Distance", ListSortDirection.Ascending))
        Catch ex As Exception
            CustomMessageBox.Show(ex.Message, "ViewModel_FeaturesToMap - Sub New()", MessageBoxButton.OK, MessageBoxImage.Warning)
        End Try
    End Sub

    ''' <summary>
    ''' Keeps an item only if its feature is neither already used for mapping nor already present in
    ''' PP. Both conditions must be False for the item to be shown.
    ''' </summary>
    Public Function FeatureAvailableForMapping(de As Object) As Boolean
        Dim bResult As Boolean = False

        Dim _VM_FeatureToMap = TryCast(de, ViewModel_FeatureToMap)
        If _VM_FeatureToMap.IsUseForMappingAlready = False AndAlso _VM_FeatureToMap.VM_Feature.IsAlreadyPresentInPP = False Then
            bResult = True
        End If

        Return bResult
    End Function

End Class

''' <summary>
''' Pairs the feature to be mapped with one candidate feature and the distance between them, which
''' sorts the candidates.
''' </summary>
Public Class ViewModel_FeatureToMap
    Implements INotifyPropertyChanged

#Region "Members"

    <DebuggerBrowsable(DebuggerBrowsableState.Never)>
    Protected _VM_FeatureToBeMapped As ViewModel_FeatureAndOperation
    <DebuggerBrowsable(DebuggerBrowsableState.Never)>
    Protected _VM_Feature As ViewModel_FeatureAndOperation
    <DebuggerBrowsable(DebuggerBrowsableState.Never)>
    Protected _Distance As Double

#End Region ' Members

#Region "Properties"

    Public Sub New()

    End Sub

    ''' <summary>
    ''' Only stores the three values. No PropertyChanged is raised while constructing.
    ''' </summary>
    Public Sub New(ByRef FeatureToBeMapped As ViewModel_FeatureAndOperation, ByRef MappedFeature As ViewModel_FeatureAndOperation, DistanceBetween As Double)

        Try

            Me._VM_Feature = MappedFeature
            Me._VM_FeatureToBeMapped = FeatureToBeMapped
            Me._Distance = DistanceBetween

        Catch ex As Exception
            CustomMessageBox.Show(ex.Message, "ViewModel_FeatureToMap - Sub New()", MessageBoxButton.OK, MessageBoxImage.Warning)
        End Try
    End Sub

    Public Property VM_FeatureToBeMapped As ViewModel_FeatureAndOperation
        Get
            Return Me._VM_FeatureToBeMapped
        End Get
        Set(value As ViewModel_FeatureAndOperation)
            Me._VM_FeatureToBeMapped = value

            OnPropertyChanged("VM_FeatureToBeMapped")
        End Set
    End Property

    Public Property VM_Feature As ViewModel_FeatureAndOperation
        Get
            Return Me._VM_Feature
        End Get
        Set(value As ViewModel_FeatureAndOperation)

            Me._VM_Feature = value

            OnPropertyChanged("VM_Feature")
        End Set
    End Property

    ''' <summary>
    ''' This is the sort key of CollectionView_AvailableFeaturesForMapping.
    ''' </summary>
    Public Property Distance As Double
        Get
            Return Me._Distance
        End Get
        Set(value As Double)

            Me._Distance = value

            OnPropertyChanged("Distance")
        End Set
    End Property
    ''' <summary>
    ''' Has no backing field. It reads and writes IsAlreadyUsedForMapping on VM_Feature, so marking
    ''' one pair marks the shared feature for every pair that references it, yet only this pair
    ''' raises PropertyChanged. It throws if VM_Feature is Nothing.
    ''' </summary>
    Public Property IsUseForMappingAlready As Boolean
        Get
            Return VM_Feature.IsAlreadyUsedForMapping
        End Get
        Set(value As Boolean)

            VM_Feature.IsAlreadyUsedForMapping = value
            OnPropertyChanged("IsUseForMappingAlready")
        End Set
    End Property
#End Region 'Properties


#Region "PropertyChanged Handling"
    Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged

    ''' <summary>
    ''' Not Overridable here, unlike the same helper in the other presenters in this file.
    ''' </summary>
    Protected Sub OnPropertyChanged(ByVal propertyName As String)

        RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(propertyName))
    End Sub
#End Region


End Class


End Namespace
