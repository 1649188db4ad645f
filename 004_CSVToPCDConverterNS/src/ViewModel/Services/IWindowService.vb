Option Strict On
Option Explicit On
Option Infer Off

Imports System.Windows

Namespace ViewModel.Services

    ''' <summary>
    ''' Zentrale Fensteröffnung, severity by: Location etc.
    ''' </summary>
    Public Interface IWindowService

        ''' <summary>
        ''' Create strongly typed window 
        ''' </summary>
        Sub ShowDialog(Of TWindow As {New, Window})(Optional configure As Action(Of TWindow) = Nothing)

        ''' <summary>
        ''' Factory variant 
        ''' </summary>
        Sub ShowDialog(Of TWindow As Window)(ByVal factory As Func(Of TWindow), Optional configure As Action(Of TWindow) = Nothing)

        ''' <summary>
        ''' Gleiche Logik wei Show() liefert jedoch bool?
        ''' </summary>
        ''' <typeparam name="TWindow"></typeparam>
        ''' <param name="factory"></param>
        ''' <param name="configure"></param>
        ''' <returns></returns>
        Function ShowDialogWithResult(Of TWindow As Window)(ByVal factory As Func(Of TWindow), Optional configure As Action(Of TWindow) = Nothing) As Boolean?

    End Interface

End Namespace
