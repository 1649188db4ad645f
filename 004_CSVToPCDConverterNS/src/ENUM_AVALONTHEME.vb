''' <summary>
''' Themes of the AvalonDock control.
''' </summary>
Public Enum ENUM_AVALONTHEME

#Region "Enumerations"

  AERO = 1

  VS2010 = 2

  METRO = 3

  EXPRESSION_DARK = 4

  EXPRESSION_LIGHT = 5

  LIGHTGOLDENRODYELLOW = 6

  ''' <summary>
  ''' UNDEFINED is the default of an unset value, but AvalonWorkspace starts at AERO instead.
  ''' </summary>
  UNDEFINED = 0

#End Region ' Enumerations

End Enum ' ENUM_AVALONTHEME
