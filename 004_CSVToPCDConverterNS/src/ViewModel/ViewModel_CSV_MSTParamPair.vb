' Wraps a parameter name/value pair for a tree view, exposing its fields as bindable properties
' that write straight through to the wrapped pair and raise change notifications. Each wrapper
' also keeps the parent MST view model and the owning CSV feature view model given at
' construction. A collection type holds these wrappers and finds one by parameter name, and a
' separate finder class runs the same search once, in its constructor. The change reasons are
' stored as a list on the pair and surfaced as one string.
Imports System.Windows
Imports System.Windows.Media
Imports Common.ProcessINSFile.ProcessINSFile
Imports CSVToPCDConverter_NS.ViewModel
Imports CSVConverter.DataAccessFromXMLFile
Imports Common.Math.vbHelper.Math
Imports CSVConverter.Common
Imports Common.WpfCustomControlLib
Imports Common.MTObservableCollection

Namespace ViewModel

    Public Class ViewModel_CSV_MSTParamPair

        Inherits ViewModelBase_TreeView

        Protected _VM_MST As ViewModel_CSV_MST
        Protected _VM_CSVFeature As ViewModel_CSVFeature

        ''' <summary>
        ''' Parent goes to the base constructor together with True and is also kept in _VM_MST for
        ''' the VM_MST property.
        ''' </summary>
        Sub New(ByRef ParamPair As oParamPair,
                ByRef Parent As ViewModel_CSV_MST,
                ByRef VM_ParentCSV As ViewModel_CSVFeature)

            MyBase.New(Parent, True)
            _ParamPair = ParamPair
            _VM_MST = Parent
            _VM_CSVFeature = VM_ParentCSV

        End Sub

        Public ReadOnly Property VM_MST As ViewModel_CSV_MST
            Get
                Return _VM_MST
            End Get
        End Property

        Public ReadOnly Property VM_CSVFeature As ViewModel_CSVFeature
            Get
                Return _VM_CSVFeature
            End Get
        End Property

        Public ReadOnly Property Image As DrawingImage
            Get
                ' The resource is looked up on every read, and CType throws if the stored resource
                ' is not a DrawingImage.
                Dim xx = System.Windows.Application.Current.Resources("DrawingImage_Measured_Circle")

                Return CType(xx, DrawingImage)
            End Get
        End Property

        Public Property ParamPair As oParamPair
            Get
                Return _ParamPair
            End Get
            Set(value As oParamPair)
                ' Only "ParamPair" is raised here, so bindings on ParamName, ParamValue and the
                ' other forwarding properties are not told that the pair behind them changed.
                _ParamPair = value
                OnPropertyChanged("ParamPair")
            End Set
        End Property

        Public Property ParamName() As String
            Get
                Return _ParamPair.ParamName
            End Get
            Set(value As String)
                _ParamPair.ParamName = value
                OnPropertyChanged("ParamName")
            End Set
        End Property

        Public Property ParamValue() As String
            Get
                Return _ParamPair.ParamValue
            End Get
            Set(value As String)
                _ParamPair.ParamValue = value
                OnPropertyChanged("ParamValue")
            End Set
        End Property

        Public Property ParamValueUnflipped() As String
            Get
                Return _ParamPair.ParamValueUnflipped
            End Get
            Set(value As String)
                _ParamPair.ParamValueUnflipped = value
                OnPropertyChanged("ParamValueUnflipped")
            End Set
        End Property

        Public Property IsChangeOn_ParamValue As Boolean
            Get
                Return _ParamPair.IsChangeOn_ParamValue
            End Get
            Set(value As Boolean)
                _ParamPair.IsChangeOn_ParamValue = value
                OnPropertyChanged("IsChangeOn_ParamValue")

            End Set
        End Property

        Public Property IsChangeOn_ParamValue_Reason As String
            Get
                ' Reasons are joined with CR LF, so the list "a", "b" reads as two lines; an empty
                ' list gives an empty string.
                Return String.Join(vbCrLf, _ParamPair.IsChangeOn_ParamValue_Reason)
            End Get
            Set(value As String)
                ' Setting does not replace the text: null or empty clears every reason, and any
                ' other value is appended, so setting "x" twice stores "x" twice.
                If String.IsNullOrEmpty(value) Then
                    _ParamPair.IsChangeOn_ParamValue_Reason.Clear
                Else
                    _ParamPair.IsChangeOn_ParamValue_Reason.Add(value)
                End If

                OnPropertyChanged("IsChangeOn_ParamValue_Reason")

            End Set
        End Property

        <DebuggerBrowsable(DebuggerBrowsableState.Never)>
        Private _ParamPair As oParamPair

    End Class

    Public Class ViewModel_CSV_MSTParamPairs

        Inherits MTObservableCollection(Of ViewModel_CSV_MSTParamPair)

        Sub New()

        End Sub

        ''' <summary>
        ''' Linear scan using ordinal, case-sensitive String.Equals, returning the first match or
        ''' Nothing. An exception during the loop is shown in a warning box instead of being
        ''' rethrown, and Found is returned as it stood.
        ''' </summary>
        Public Function FindByRoleName(RoleName As String) As ViewModel_CSV_MSTParamPair

            Dim Found As ViewModel_CSV_MSTParamPair = Nothing

            Try

                For Each par As ViewModel_CSV_MSTParamPair In Me

                    If String.Equals(par.ParamName, RoleName) Then

                        Found = par
                        Exit For

                    End If

                Next

            Catch ex As Exception
                Common.WpfCustomControlLib.CustomMessageBox.Show(ex.Message, NameOf(FindByRoleName), MessageBoxButton.OK, MessageBoxImage.Warning)
            End Try

            Return Found

        End Function

    End Class

    Public Class Finder_ViewModel_CSV_MSTParamPair

        Public Found As ViewModel_CSV_MSTParamPair
        Private mToFind As String

        ''' <summary>
        ''' Unlike FindByRoleName, the loop does not stop at a match, so with duplicate names Found
        ''' ends on the last one, and it stays Nothing when none match.
        ''' </summary>
        Sub New(ByVal lst As MTObservableCollection(Of ViewModel_CSV_MSTParamPair), tofind As String)

            mToFind = tofind

            For Each tx In lst

                If String.Equals(tx.ParamName, tofind) Then
                    Found = tx
                End If

            Next
        End Sub

    End Class

End Namespace
