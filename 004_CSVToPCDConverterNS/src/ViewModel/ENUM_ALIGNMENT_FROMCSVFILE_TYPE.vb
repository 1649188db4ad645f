Namespace ViewModel

  ''' <summary>
  ''' Information about the needed data to create an alignment from the CSV file.
  ''' </summary>
  Public Enum ENUM_ALIGNMENT_FROMCSVFILE_TYPE

#Region "Enumerations"

    ''' <summary>
    ''' Not defined.
    ''' </summary>
    NOT_DEFINED

    ''' <summary>
    ''' With iterations.
    ''' </summary>
    ITERATION

    ''' <summary>
    ''' With RPS.
    ''' </summary>
    RPS

    ''' <summary>
    ''' With 3-2-1 alignment..
    ''' </summary>
    DREI_ZWEI_EINS

#End Region ' Enumerations

  End Enum ' ENUM_ALIGNMENT_FROMCSVFILE_TYPE

End Namespace ' ViewModel
