' Looks up part-program commands by names built from a feature's ID: four labels with the suffixes
' _S, _SK, _EK and _E, the feature itself, and a group command with the suffix _GRP. GetLabels
' returns True only when all four labels are found, and its _SK and _EK labels bound the range
' that GetDimension walks to find the first dimension of one specific type. A failed lookup shows
' a warning box and yields Nothing or False.
Imports System.Windows
Imports PCDLRN
Imports Common.WpfCustomControlLib

Friend Module Module_ReadFromPP

    Public Function GetLabels(VM_Feature As ViewModel.ViewModel_FeatureAndOperation, cmd As Command, ByRef Label_S As Command, ByRef Label_SK As Command, ByRef Label_EK As Command, ByRef Label_E As Command) As Boolean
        GetLabels = False
        Try
            With cmd.Parent
                ' The ByRef labels are assigned even when some are missing, so callers still
                ' receive whichever ones were found.
                Label_S = .Item(VM_Feature.ID & "_S")
                Label_SK = .Item(VM_Feature.ID & "_SK")
                Label_EK = .Item(VM_Feature.ID & "_EK")
                Label_E = .Item(VM_Feature.ID & "_E")
                If Not Label_S Is Nothing AndAlso
Not Label_SK Is Nothing AndAlso
Not Label_EK Is Nothing AndAlso
Not Label_E Is Nothing Then
                    GetLabels = True
                End If
            End With
        Catch ex As Exception
            CustomMessageBox.Show(ex.Message, "Module_ReadFromPP - GetLabels()", MessageBoxButton.OK, MessageBoxImage.Warning)
        End Try
    End Function

    Public Function GetFeature(VM_Feature As ViewModel.ViewModel_FeatureAndOperation, cmd As Command) As Command
        GetFeature = Nothing
        Try
            Dim Feat_Cmd As Command = cmd.Parent.Item(VM_Feature.ID)
            If Not Feat_Cmd Is Nothing Then
                GetFeature = Feat_Cmd
            End If
        Catch ex As Exception
            CustomMessageBox.Show(ex.Message, "Module_ReadFromPP - GetFeature()", MessageBoxButton.OK, MessageBoxImage.Warning)
        End Try
    End Function

    Public Function GetGroupCmd(VM_Feature As ViewModel.ViewModel_FeatureAndOperation, cmds As Commands) As Command
        GetGroupCmd = Nothing
        Try
            Dim Cmd As Command = cmds.Item(VM_Feature.ID + "_GRP")
            If Not Cmd Is Nothing Then
                GetGroupCmd = Cmd
            End If
        Catch ex As Exception
            CustomMessageBox.Show(ex.Message, "Module_ReadFromPP - GetGroupCmd()", MessageBoxButton.OK, MessageBoxImage.Warning)
        End Try
    End Function

    Public Function GetDimension(Label_SK As Command, Label_EK As Command) As Command
        GetDimension = Nothing
        Try
            Dim cmd As Command = Label_SK.Parent.Item(Label_SK.ID)
            ' The walk stops at the first command whose ID equals the _EK label's; the _SK label
            ' itself is never tested, because Next runs before each check.
            Do While Not String.Equals(cmd.ID, Label_EK.ID)
                cmd.Next()
                If cmd.IsDimension Then
                    Dim Type = cmd.Type
                    Select Case Type
                        ' Only this one type code counts; other dimensions between the labels are
                        ' passed over, and Nothing is returned if none matches before _EK.
                        Case CType(1000, OBTYPE)
                            GetDimension = cmd
                            Exit Function
                    End Select
                End If
            Loop
        Catch ex As Exception
            CustomMessageBox.Show(ex.Message, "Module_ReadFromPPShortOrLong - GetDimension()", MessageBoxButton.OK, MessageBoxImage.Warning)
        End Try
    End Function

End Module
