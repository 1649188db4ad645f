Imports CSVToPCDConverter_NS.Helper

Public Class BindingErrorListenerTests

    <Fact>
    Public Sub WriteLine_PropertyNotFoundMessage_NamesTheViewModelType()
        Dim listener As New BindingErrorListener()
        ' The trace line has several quoted names ('object', 'ViewModel_CSVFeature', 'TextBlock',
        ' 'String'); the test expects exactly one parsed entry whose view-model type is the data
        ' item, not the target element.
        listener.WriteLine("BindingExpression path error: 'PartName' property not found on 'object' ''ViewModel_CSVFeature' (HashCode=4711)'. BindingExpression:Path=PartName; DataItem='ViewModel_CSVFeature' (HashCode=4711); target element is 'TextBlock' (Name=''); target property is 'Text' (type 'String')")
        Dim info = listener.GetParsedErrors().Single()
        Assert.Equal("ViewModel_CSVFeature", info.ViewModelType)
        Assert.True(info.IsPropertyNotFound)
    End Sub

End Class
