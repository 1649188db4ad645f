Imports Common.ProcessThePPCommands.ProcessThePPCommands

' State of CollectDimensionsWithTraceFields that spans several commands.
Partial Public Class ClsAnalyzeWrappedCommandNew

    ''' <summary>The dimension commands collected since the last dimension that opened a collection.</summary>
    Private PCDDimension As PCDCommandClass

    ''' <summary>True from a dimension that opens a collection until the first other command closes it.</summary>
    Private IsDimensionCollectionInProgress As Boolean

End Class
