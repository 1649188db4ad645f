Namespace ViewModel

    ''' <summary>
    ''' Can-execute handlers of the standard-part and write-button commands declared in
    ''' ViewModel_CSVFeature.LookupsAndCommands.vb.
    ''' </summary>
    Partial Public Class ViewModel_CSVFeature

        ''' <summary>
        ''' AssignStandardPart reads the standard-parts document through the feature's row in the
        ''' execution-order list, so both must exist.
        ''' </summary>
        Private Function CanAssignStandardPart() As Boolean
            Return VM_FeatOrOPR IsNot Nothing AndAlso
                   VM_FeatOrOPR.VM_FeaturesAndOperationsInExecutionOrder IsNot Nothing AndAlso
                   VM_CSVFeatures IsNot Nothing AndAlso
                   VM_CSVFeatures.VM_StandardParts_LayoutDocument IsNot Nothing
        End Function

        ''' <summary>
        ''' The NORRALOR write buttons pass the deep-hole feature as parameter and write into the
        ''' active part program, so both are needed.
        ''' </summary>
        Private Function CanWriteFromButton(obj As Object) As Boolean
            Return TypeOf obj Is ViewModel_CSVFeature AndAlso
                   VM_PCD IsNot Nothing AndAlso VM_PCD.IsPPAccessible
        End Function

    End Class

End Namespace
