Option Strict On
Option Explicit On
Option Infer Off
Imports Common.CommonEnumerations
Imports Common.PCDWrapper
Imports PCDLRN

' Look-ups the callers ask of ClsGiveMe beside those in ClsGiveMe.vb.
Partial Public Class ClsGiveMe

  ''' <summary>
  ''' The ID of the feature a dimension refers to: its Feat1, else the first reference field of the
  ''' dimension command. A feature of that name in the dimension's program gives its own spelling of
  ''' the ID (the program finds IDs regardless of case); otherwise the reference is returned as it is.
  ''' </summary>
  Public Shared Function FeatureIDFromDimensionRefID(sRefID As String, DimCmd As Command) As String
    If String.IsNullOrEmpty(sRefID) AndAlso DimCmd IsNot Nothing Then sRefID = DimCmd.GetText(ENUM_FIELD_TYPES.REF_ID, 1)
    If String.IsNullOrEmpty(sRefID) Then Return String.Empty
    Dim Cmds As Commands = If(DimCmd Is Nothing, Nothing, DimCmd.Parent)
    Dim FeatureCmd As Command = If(Cmds Is Nothing, Nothing, Cmds.Item(sRefID))
    If (FeatureCmd Is Nothing) OrElse (Not FeatureCmd.IsFeature) Then Return sRefID
    Return FeatureCmd.ID
  End Function

  ''' <summary>The vector point written for a feature ID (see Common.PCDWrapper.SharedClasses.ClsGiveMe).</summary>
  Public Shared Function VectorPointCommandFromPP(Cmds As ICommands, sID As String, Firma As ENUM_COMPANIES) As ClsCommandWrapper
    Return Common.PCDWrapper.SharedClasses.ClsGiveMe.VectorPointCommandFromPP(Cmds, sID, Firma)
  End Function

End Class
