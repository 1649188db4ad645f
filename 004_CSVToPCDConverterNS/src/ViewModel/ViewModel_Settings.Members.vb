Namespace ViewModel

    Partial Public Class ViewModel_Settings

        ''' <summary>The kind of measurement the files of an import are for (ViewModel_Commands.OnExecute_ImportSpecificFiles).</summary>
        Public Property Feature As Common.ACS.TypesOfMess = Common.ACS.TypesOfMess.StandardMeasurement

    End Class

End Namespace
