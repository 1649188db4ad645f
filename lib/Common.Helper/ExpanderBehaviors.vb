Imports System.Collections
Imports System.IO
Imports System.Runtime.Serialization.Json

Namespace Common.Helper.UIBehaviours.ExpanderBehaviors

    ''' <summary>An item whose expander state the view keeps.</summary>
    Public Interface IHasIsExpanded
        Property IsExpanded As Boolean
    End Interface

    ''' <summary>
    ''' While suppressed (Begin/End may nest), expander states are kept in memory only and not written to disk,
    ''' e.g. while a change of the selection opens and closes groups.
    ''' </summary>
    Public NotInheritable Class PersistGroupExpandedStateBehavior
        ''' <summary>
        ''' Shared by every caller and thread: the number of BeginSuppressPersist calls not yet
        ''' matched by EndSuppressPersist, so nested Begin/End pairs only lift the suppression at
        ''' the outermost End.
        ''' </summary>
        Private Shared _SuppressCount As Integer

        Public Shared ReadOnly Property IsPersistSuppressed As Boolean
            Get
                ' Volatile.Read makes a thread see the count last written by Interlocked on
                ' another thread; persisting is suppressed while the count is above zero.
                Return Threading.Volatile.Read(_SuppressCount) > 0
            End Get
        End Property

        Public Shared Sub BeginSuppressPersist()
            Threading.Interlocked.Increment(_SuppressCount)
        End Sub

        Public Shared Sub EndSuppressPersist()
            ' An End without a matching Begin would push the count below zero, and a later Begin
            ' would then not suppress. So the count is reset to 0 in that case: count 0, End gives
            ' -1 and is reset to 0, then Begin gives 1 and suppresses.
            If Threading.Interlocked.Decrement(_SuppressCount) < 0 Then Threading.Interlocked.Exchange(_SuppressCount, 0)
        End Sub
    End Class

    ''' <summary>
    ''' Expanded state per group name, kept in a JSON file ({"Group":true,...}). It is read when the store is
    ''' created and written after every change, unless persisting is suppressed.
    ''' </summary>
    Public Class PersistentExpanderStateStore
        Implements IDictionary(Of Object, Boolean)

        Private ReadOnly _FilePath As String
        ''' <summary>
        ''' Keys are objects, but only their ToString() form reaches the file, and keys read back
        ''' are strings. A non-string key that is saved and reloaded is found again only by its
        ''' string.
        ''' </summary>
        Private ReadOnly _States As New Dictionary(Of Object, Boolean)

        Public Sub New(_FilePath As String)
            Me._FilePath = _FilePath
            If File.Exists(_FilePath) Then
                Using fs = File.OpenRead(_FilePath)
                    ' The file is a flat JSON object of string keys to booleans, and each key is
                    ' stored as a String; loading does not call Save.
                    For Each kvp In DirectCast(Serializer.ReadObject(fs), Dictionary(Of String, Boolean))
                        _States(kvp.Key) = kvp.Value
                    Next
                End Using
            End If
        End Sub

        ''' <summary>%LOCALAPPDATA%\<paramref name="_AppName"/>\<paramref name="_FileName"/></summary>
        Public Shared Function GetDefaultFilePath(_AppName As String, _FileName As String) As String
            ' Path.Combine gives LocalAppData\AppName\FileName; the folder is created on the first
            ' save, not here.
            Return Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.LocalApplicationData), _AppName, _FileName)
        End Function

        ''' <summary>
        ''' One serializer serves reads and writes; UseSimpleDictionaryFormat gives {"Group":true}
        ''' rather than a list of Key/Value objects.
        ''' </summary>
        Private Shared ReadOnly Property Serializer As New DataContractJsonSerializer(GetType(Dictionary(Of String, Boolean)),
                                                                                     New DataContractJsonSerializerSettings With {.UseSimpleDictionaryFormat = True})

        Private Sub Save()
            ' When suppressed or without a path, the change stays in memory; the next unsuppressed
            ' save writes the whole dictionary, this change included.
            If PersistGroupExpandedStateBehavior.IsPersistSuppressed OrElse String.IsNullOrEmpty(_FilePath) Then Exit Sub
            ' GetFullPath lets a relative file name still yield a folder to create;
            ' CreateDirectory does nothing when the folder exists.
            Directory.CreateDirectory(Path.GetDirectoryName(Path.GetFullPath(_FilePath)))
            ' Two keys with the same ToString() would make ToDictionary throw here.
            Dim data = _States.ToDictionary(Function(kvp) kvp.Key.ToString(), Function(kvp) kvp.Value)
            ' File.Create truncates, so the file is rewritten whole on each save.
            Using fs = File.Create(_FilePath)
                Serializer.WriteObject(fs, data)
            End Using
        End Sub

        Default Public Property Item(key As Object) As Boolean Implements IDictionary(Of Object, Boolean).Item
            Get
                ' An unknown key throws KeyNotFoundException; TryGetValue suits groups that may be
                ' new.
                Return _States(key)
            End Get
            Set(value As Boolean)
                _States(key) = value
                ' Every set writes the file, even when the value is unchanged.
                Save()
            End Set
        End Property

        Public ReadOnly Property Keys As ICollection(Of Object) Implements IDictionary(Of Object, Boolean).Keys
            Get
                Return _States.Keys
            End Get
        End Property

        Public ReadOnly Property Values As ICollection(Of Boolean) Implements IDictionary(Of Object, Boolean).Values
            Get
                Return _States.Values
            End Get
        End Property

        Public ReadOnly Property Count As Integer Implements ICollection(Of KeyValuePair(Of Object, Boolean)).Count
            Get
                Return _States.Count
            End Get
        End Property

        Public ReadOnly Property IsReadOnly As Boolean Implements ICollection(Of KeyValuePair(Of Object, Boolean)).IsReadOnly
            Get
                Return False
            End Get
        End Property

        Public Sub Add(key As Object, value As Boolean) Implements IDictionary(Of Object, Boolean).Add
            ' A duplicate key throws before Save, so the file stays as it was.
            _States.Add(key, value)
            Save()
        End Sub

        Public Sub Add(item As KeyValuePair(Of Object, Boolean)) Implements ICollection(Of KeyValuePair(Of Object, Boolean)).Add
            Add(item.Key, item.Value)
        End Sub

        Public Sub Clear() Implements ICollection(Of KeyValuePair(Of Object, Boolean)).Clear
            _States.Clear()
            ' Clearing writes an empty JSON object.
            Save()
        End Sub

        Public Sub CopyTo(array() As KeyValuePair(Of Object, Boolean), arrayIndex As Integer) Implements ICollection(Of KeyValuePair(Of Object, Boolean)).CopyTo
            ' The cast reaches Dictionary's explicit ICollection implementation.
            DirectCast(_States, ICollection(Of KeyValuePair(Of Object, Boolean))).CopyTo(array, arrayIndex)
        End Sub

        Public Function ContainsKey(key As Object) As Boolean Implements IDictionary(Of Object, Boolean).ContainsKey
            Return _States.ContainsKey(key)
        End Function

        Public Function Contains(item As KeyValuePair(Of Object, Boolean)) As Boolean Implements ICollection(Of KeyValuePair(Of Object, Boolean)).Contains
            Return DirectCast(_States, ICollection(Of KeyValuePair(Of Object, Boolean))).Contains(item)
        End Function

        Public Function Remove(key As Object) As Boolean Implements IDictionary(Of Object, Boolean).Remove
            Dim removed = _States.Remove(key)
            ' Only a real removal writes the file.
            If removed Then Save()
            Return removed
        End Function

        Public Function Remove(item As KeyValuePair(Of Object, Boolean)) As Boolean Implements ICollection(Of KeyValuePair(Of Object, Boolean)).Remove
            ' Removes only when both the key and the value match.
            Return Contains(item) AndAlso Remove(item.Key)
        End Function

        Public Function TryGetValue(key As Object, ByRef value As Boolean) As Boolean Implements IDictionary(Of Object, Boolean).TryGetValue
            ' Reads never touch the file.
            Return _States.TryGetValue(key, value)
        End Function

        Public Function GetEnumerator() As IEnumerator(Of KeyValuePair(Of Object, Boolean)) Implements IEnumerable(Of KeyValuePair(Of Object, Boolean)).GetEnumerator
            ' Enumerates the inner dictionary directly, so changing the store during enumeration
            ' throws as it does for Dictionary.
            Return _States.GetEnumerator()
        End Function

        Private Function GetEnumerator1() As IEnumerator Implements IEnumerable.GetEnumerator
            Return _States.GetEnumerator()
        End Function

    End Class

End Namespace
