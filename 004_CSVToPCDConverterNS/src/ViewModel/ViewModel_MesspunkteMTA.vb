' Holds ViewModel_CSVFeature measuring points and links each one added to the
' ViewModel_FunktionsmassMTA passed with it.
Imports System.Windows
Imports Common.MTObservableCollection
Imports Common.ProcessINSFile.ProcessINSFile
Imports Common.WpfCustomControlLib.CustomMessageBox

Namespace ViewModel

    Public Class ViewModel_MesspunkteMTA
        Inherits MTObservableCollection(Of ViewModel_CSVFeature)

#Region "Construktor"

        Public Sub New()
            MyBase.New()
        End Sub

#End Region 'Construktor

#Region "Properties"

#End Region 'Properties

#Region "Methodes"

        ''' <summary>
        ''' Returns True only after both the add and the link succeed. If the link fails, the item
        ''' stays in the collection unlinked and a warning replaces the exception.
        ''' </summary>
        Public Overloads Function Add(ByRef Item As ViewModel_CSVFeature, ByRef VM_FunktionsmassMTA As ViewModel_FunktionsmassMTA) As Boolean
            Add = False
            Try
                MyBase.Add(Item)

                Item.VM_FunktionsmassMTA = VM_FunktionsmassMTA

                Add = True
            Catch ex As Exception
                Show(ex.Message, "ViewModel_Messpunkte - Add()", MessageBoxButton.OK, MessageBoxImage.Warning)
            End Try
        End Function

#End Region 'Methodes

    End Class

End Namespace
