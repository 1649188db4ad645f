Namespace ViewModel

  ''' <summary>
  ''' ENUM to represent the type of the PC-DMIS commands.
  ''' </summary>
  Public Enum ENUM_COMMAND_TYPES

#Region "Enumerations"

    ''' <summary>
    ''' Unknown command.
    ''' </summary>
    Unknown

    ''' <summary>
    ''' All PC-DMIS commands are treated as unknown / unused / uninteresting commands by the CSV converter.
    ''' </summary>
    Commands

    ''' <summary>
    ''' Execute some external code (command or batch) before the measurement.
    ''' </summary>
    OnAboutToExecute

    ''' <summary>
    ''' All dimensions are store with a STR400 command.
    ''' </summary>
    Dimensions

    ''' <summary>
    ''' All features are store with a STR026 command.
    ''' </summary>
    Features

    ''' <summary>
    ''' All labels are store with a STR085 command.
    ''' </summary>
    Labels

    ''' <summary>
    ''' Input / Output text of the measurement pprogram.
    ''' </summary>
    Comments

    ''' <summary>
    ''' Input / Output text used in a FIDES report as comments for the measured values.
    ''' </summary>
    FidesComments

#End Region ' Enumerations

  End Enum ' ENUM_COMMAND_TYPES

End Namespace ' ViewModel
