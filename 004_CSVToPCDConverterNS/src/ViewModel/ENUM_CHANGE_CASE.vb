Namespace ViewModel

  ''' <summary>
  ''' ENUM to represent the kind of case defined with a change.
  ''' </summary>
  Public Enum ENUM_CHANGE_CASE

#Region "Enumerations"

    ''' <summary>
    ''' The STR026 command is not defined.
    ''' </summary>
    IsUndefined

    ''' <summary>
    ''' No change found.
    ''' </summary>
    IsNoChangeFound

    ''' <summary>
    ''' The feature is not found.
    ''' </summary>
    IsFeatureNotFound

    ''' <summary>
    ''' The BH old is defined with the change.
    ''' </summary>
    IsOldBH

#End Region ' Enumerations

  End Enum ' ENUM_CHANGE_CASE

End Namespace ' ViewModel
