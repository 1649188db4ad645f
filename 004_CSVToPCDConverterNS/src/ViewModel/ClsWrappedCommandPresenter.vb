' Presents one wrapped part-program command to WPF bindings. The WrappedCommand setter raises
' change notifications for itself and for ID, I, Uid and AlignmentIDFromWrappedCommands, because
' those read-only properties read straight through the wrapper. All of those properties therefore
' need WrappedCommand to be set. IsSelected is a notifying flag, equality between two presenters
' is decided by the Hi and Lo parts of the command UID, and Command_RemoveItem is created on first
' access and then reused.
Imports System.Windows
Imports Common.PCDWrapper
Imports Common.WpfCustomControlLib
Imports CommunityToolkit.Mvvm.ComponentModel
Imports Common.Helper
Namespace ViewModel

    Public Class ClsWrappedCommandPresenter
        Inherits ObservableObject

#Region "Fields und Objects"

        Private _WrappedCommand As ClsCommandWrapper
        Private Const ConstClassName As String = "ClsWrappedCommandPresenter"

        Private ReadOnly CSVFeaturePresenter As ViewModel_CSVFeatures

#End Region

#Region "Properties"
        Public Property WrappedCommand As ClsCommandWrapper
            Get
                Return _WrappedCommand
            End Get
            Set(ByVal value As ClsCommandWrapper)

                ' Notifications are raised only when a different wrapper object is assigned;
                ' assigning the same reference again raises nothing.
                If Not _WrappedCommand Is value Then

                    _WrappedCommand = value

                    OnPropertyChanged("WrappedCommand")
                    OnPropertyChanged("ID")
                    OnPropertyChanged("I")
                    OnPropertyChanged("Uid")
                    OnPropertyChanged("AlignmentIDFromWrappedCommands")
                End If

            End Set
        End Property
#End Region

#Region "Constructors"
        ''' <summary>
        ''' Leaves WrappedCommand, MessprogrammPresenter and CSVFeaturePresenter as Nothing.
        ''' WrappedCommand must be assigned before ID, I, Uid or AlignmentIDFromWrappedCommands are
        ''' read.
        ''' </summary>
        Public Sub New()

        End Sub

        ''' <summary>
        ''' The CSV features presenter is read from the given program presenter, so a Nothing
        ''' program presenter or a Nothing Messprogramm throws here. The exception is shown in a
        ''' message box, and CSVFeaturePresenter stays Nothing, although WrappedCommand and
        ''' MessprogrammPresenter may already be set.
        ''' </summary>
        Public Sub New(ByVal _WrappedCommand As ClsCommandWrapper, ByVal _MessprogrammPresenter As ClsAktivesMessprogrammPresenter)
            Dim methodCodeName As String = String.Format("{0} - {1}", ConstClassName, "Sub New()")

            Try

                Me.WrappedCommand = _WrappedCommand
                Me.MessprogrammPresenter = _MessprogrammPresenter
                Me.CSVFeaturePresenter = Me.MessprogrammPresenter.Messprogramm.CSVFeaturesPresenter

            Catch ex As Exception
                CustomMessageBox.Show(ex.Message, methodCodeName, MessageBoxButton.OK, MessageBoxImage.Warning)
            End Try
        End Sub


#End Region

#Region "Properties"
        Private _MessprogrammPresenter As ClsAktivesMessprogrammPresenter
        Public Property MessprogrammPresenter As ClsAktivesMessprogrammPresenter
            Get
                Return _MessprogrammPresenter
            End Get
            Set(ByVal value As ClsAktivesMessprogrammPresenter)
                _MessprogrammPresenter = value
            End Set
        End Property

        ''' <summary>
        ''' Jedes Kommando innerhalb des PP imploziert die Command(s).
        ''' </summary>
        Public ReadOnly Property ID As String
            Get
                ' A command whose ID is Nothing or empty is shown by its command type name
                ' instead; ToString returns this same value.
                If String.IsNullOrEmpty(Me.WrappedCommand.ID) Then
                    Return Me.WrappedCommand.Type.ToString
                Else
                    Return Me.WrappedCommand.ID
                End If
            End Get
        End Property

        Public ReadOnly Property AlignmentIDFromWrappedCommands As String
            Get
                Return Me.WrappedCommand.AlignmentIDFromWrappedCommands
            End Get
        End Property

        Public ReadOnly Property I As String
            Get
                Return CStr(Me.WrappedCommand.I)
            End Get
        End Property

        Public ReadOnly Property Uid As ClsUID
            Get
                Return Me.WrappedCommand.Uid
            End Get
        End Property

        ''' <summary>
        ''' This protected backing field is hidden from the debugger's variable view, so only
        ''' IsSelected appears there.
        ''' </summary>
        <DebuggerBrowsable(DebuggerBrowsableState.Never)>
        Protected _IsSelected As Boolean

        ''' <summary>
        ''' Für die Neusortierung der Messungen, siehe Klasse ClsViewExecute Methode InsertMeasureToolInPP()
        ''' </summary>
        Public Property IsSelected As Boolean
            Get
                Return _IsSelected
            End Get
            Set(ByVal value As Boolean)
                ' Raises IsSelected on every assignment, even when the value does not change.
                _IsSelected = value
                OnPropertyChanged("IsSelected")
            End Set
        End Property

#End Region

#Region "Methods"

        ''' <summary>
        ''' Two presenters are equal only when both exist, both UIDs exist, and the Hi and Lo parts
        ''' of the UIDs match. Every other case returns False, including a case where an exception
        ''' is caught and shown.
        ''' </summary>
        Private Function Equals(ByVal _CommandPresenter As ClsWrappedCommandPresenter) As Boolean
            Dim bolRetValue As Boolean = False
            Dim conMethodeNamePat As String = String.Format("{0} - {1}", ConstClassName, NameOf(Equals))

            Try

                If Not Me Is Nothing AndAlso Not _CommandPresenter Is Nothing Then

                    Dim searchThisUid As ClsUID = Me.Uid
                    Dim withThisUid As ClsUID = _CommandPresenter.Uid

                    If Not searchThisUid Is Nothing AndAlso Not withThisUid Is Nothing Then
                        If searchThisUid.Hi = withThisUid.Hi AndAlso searchThisUid.Lo = withThisUid.Lo Then
                            Return True
                        End If
                    End If
                End If

            Catch ex As Exception
                CustomMessageBox.Show(ex.Message, conMethodeNamePat, MessageBoxButton.OK, MessageBoxImage.Warning)
            End Try

            Return bolRetValue
        End Function

        Public Overrides Function ToString() As String
            Return (Me.ID).ToString
        End Function


#End Region

#Region "Relay Commands"

        Protected _Command_RemoveItem As Common.Helper.nRelayCommand.RelayCommand
        Public ReadOnly Property Command_RemoveItem As Common.Helper.nRelayCommand.RelayCommand
            Get
                Dim Method As String = String.Format("{0}- {1}", ConstClassName, NameOf(Command_RemoveItem))

                ' Created once and cached. The command can always execute, and its action only
                ' writes a trace line naming the command and the class.
                If _Command_RemoveItem Is Nothing Then
                    _Command_RemoveItem = New Common.Helper.nRelayCommand.RelayCommand(Sub()
                                                                                           Try
                                                                                               System.Diagnostics.Trace.WriteLine($"{NameOf(Command_RemoveItem)} - {ConstClassName}")
                                                                                           Catch ex As Exception
                                                                                               CustomMessageBox.Show(ex.Message, Method, MessageBoxButton.OK, MessageBoxImage.Warning)
                                                                                           End Try
                                                                                       End Sub,
                                                                                         Function() True)
                End If

                Return _Command_RemoveItem
            End Get
        End Property

#End Region

    End Class
End Namespace
