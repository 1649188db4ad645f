' Wraps one PCDLRN Command for binding and adds a display ID, list position, image, attach PP and
' ToolKitID, with most setters raising PropertyChanged. ViewModel_PCDCommands.Add fills ID and
' Index from the command and its place in the list. Convert_ToViewModel_CSVFeature turns the
' command into a ViewModel_CSVFeature. It reuses the feature with the same ID from the shared
' ViewModel_CSVFeatures, or makes a new one, and then attaches this command's PP to it.
Imports System.ComponentModel
Imports System.Windows
Imports Common.ProcessINSFile.ProcessINSFile
Imports Common.WpfCustomControlLib.CustomMessageBox
Imports PCDLRN

Namespace ViewModel

#Region "PCD Command"

    Public Class ViewModel_PCDCommand
        Implements INotifyPropertyChanged

#Region "Construktor"

        ''' <summary>
        ''' VM_CSVFeatures must be set before conversion, which looks features up in it, and ID
        ''' stays Nothing until assigned.
        ''' </summary>
        Public Sub New(ByRef PCDCommand As Command, ByRef VM_AttachPP As ViewModel_AttachPP, VM_CSVFeatures As ViewModel_CSVFeatures)

            _PCDCommand = PCDCommand
            _VM_AttachPP = VM_AttachPP
            _VM_CSVFeatures = VM_CSVFeatures

        End Sub

#End Region 'Construktor

#Region "Properties"

        Protected _VM_CSVFeatures As ViewModel_CSVFeatures
        Protected _PCDCommand As Command
        Protected _Image As System.Windows.Media.Imaging.BitmapSource
        Protected _ID As String
        Protected _Index As Integer
        ''' <summary>
        ''' The constructor replaces this default instance with its argument, and a Nothing argument
        ''' makes PPName throw.
        ''' </summary>
        Protected _VM_AttachPP As New ViewModel_AttachPP
        Protected _ToolKitID As String = Nothing

        Public Property PCDCommand As Command
            Get
                Return _PCDCommand
            End Get
            Set(value As Command)
                _PCDCommand = value
                OnPropertyChanged("PCDCommand")
            End Set
        End Property
        ''' <summary>
        ''' Read from the wrapped command on each access, with no notice when PCDCommand is
        ''' replaced.
        ''' </summary>
        Public ReadOnly Property Type As OBTYPE
            Get
                Return _PCDCommand.Type
            End Get
        End Property
        Public Property Image As System.Windows.Media.Imaging.BitmapSource
            Get
                Return _Image
            End Get
            Set(value As System.Windows.Media.Imaging.BitmapSource)
                _Image = value
                OnPropertyChanged("Image")
            End Set
        End Property

        Public Property ID As String
            Get
                Return _ID
            End Get
            Set(value As String)
                _ID = value
                OnPropertyChanged("ID")
            End Set
        End Property
        ''' <summary>
        ''' Unlike the other setters, this one raises no change notice.
        ''' </summary>
        Public Property Index As Integer
            Get
                Return _Index
            End Get
            Set(value As Integer)
                _Index = value
            End Set
        End Property
        ''' <summary>
        ''' Setting VM_AttachPP raises a notice only for VM_AttachPP and not for PPName, which the
        ''' grouped view in ViewModel_PCDCommands uses.
        ''' </summary>
        Public ReadOnly Property PPName As String
            Get
                Return _VM_AttachPP.Name
            End Get
        End Property
        Public Property VM_AttachPP As ViewModel_AttachPP
            Get
                Return _VM_AttachPP
            End Get
            Set(value As ViewModel_AttachPP)
                _VM_AttachPP = value
                OnPropertyChanged("VM_AttachPP")
            End Set
        End Property
        Public Property ToolKitID As String
            Get
                Return _ToolKitID
            End Get
            Set(value As String)
                _ToolKitID = value
                OnPropertyChanged("ToolKitID")
            End Set
        End Property
        Public Property VM_CSVFeatures As ViewModel_CSVFeatures
            Get
                Return _VM_CSVFeatures
            End Get
            Set(value As ViewModel_CSVFeatures)
                _VM_CSVFeatures = value
                OnPropertyChanged("VM_CSVFeatures")
            End Set
        End Property

#End Region 'Properties

#Region "Methodes"

        ''' <summary>
        ''' Konvertiert ein ViewModel_PCDCommand in ein ViewModel_CSVFeature.
        ''' Wird im VM_CSVFeatures_TreeView gebraucht.
        ''' </summary>
        Public Function Convert_ToViewModel_CSVFeature() As ViewModel_CSVFeature

            ' This is the result only when an exception reaches the Catch.
            Convert_ToViewModel_CSVFeature = Nothing

            Try
                ' Ineinem ViewModel_CSVFeature aufteilen
                Dim oCSVFeature = New ClsCSVFeature
                ' The name, attach PP and ToolKitID are taken from this command, as is the ID
                ' used by the lookup below. An error goes to the Catch, which returns Nothing.
                oCSVFeature.CSVFeatureName = Me.ID

                ' When an existing feature is found, that same object is updated in place and
                ' returned, so other views holding it see the changes.
                Dim VM_CSVFeature As ViewModel_CSVFeature = Me.VM_CSVFeatures.FindByID_VMCSVFeature(Me.ID)

                If VM_CSVFeature Is Nothing Then
                    ' The new feature starts from oCSVFeature, which carries only the name.
                    VM_CSVFeature = New ViewModel_CSVFeature(oCSVFeature)
                End If

                ' Clearing first leaves exactly one attached PP, this command's, whatever the
                ' feature had before.
                VM_CSVFeature.VM_AttachPPs.Clear()
                VM_CSVFeature.VM_AttachPPs.Add(Me.VM_AttachPP)
                VM_CSVFeature.ToolKitID = Me.ToolKitID
                VM_CSVFeature.IsAlreadyPresentInPP = True

                Return VM_CSVFeature

            Catch ex As Exception
                Show(ex.Message, "Convert_ToViewModel_CSVFeature", MessageBoxButton.OK, MessageBoxImage.Warning)
            End Try

        End Function

#End Region 'Methodes

#Region "INotifyPropertyChanged"

        ' INotifyPropertyChanged
        Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged

        ' This method is called by the Set accessor of each property.
        Protected Overridable Sub OnPropertyChanged(propertyName As String)
            ' Handlers run synchronously on the thread that called the setter.
            RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(propertyName))
        End Sub

#End Region 'INotifyPropertyChanged

    End Class

#End Region 'PCD Command

End Namespace
