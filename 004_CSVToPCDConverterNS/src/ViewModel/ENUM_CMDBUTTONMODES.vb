Namespace ViewModel

  ''' <summary>
  ''' The CommandParameter of the feature commands that write to PC-DMIS: Flipped writes the feature
  ''' with its vector flipped.
  ''' </summary>
  Public Enum ENUM_CMDBUTTONMODES
    Normal
    Flipped
  End Enum

End Namespace
