' Keeps two dictionaries, one per direction, that are only changed together, so each first value
' maps to one second value and back. Lookups of an absent key return the type's default instead of
' throwing.
Namespace CrmCore

  ''' <summary>
  ''' A one-to-one map that can be read from either side.
  ''' </summary>
  Friend Class BiDirectionDictionary(Of TFirst, TSecond)
    Private ReadOnly _firstToSecond As New Dictionary(Of TFirst, TSecond)
    Private ReadOnly _secondToFirst As New Dictionary(Of TSecond, TFirst)

    ''' <summary>
    ''' This is the forward dictionary's live Values view, so it reflects later adds and removes.
    ''' </summary>
    Public ReadOnly Property SecondItems As IEnumerable(Of TSecond)
      Get
        Return _firstToSecond.Values
      End Get
    End Property

    ''' <summary>
    ''' Both sides are checked before either is added, so a rejected pair leaves both dictionaries
    ''' unchanged.
    ''' </summary>
    Public Sub Add(first As TFirst, second As TSecond)
      If _firstToSecond.ContainsKey(first) OrElse _secondToFirst.ContainsKey(second) Then
        Throw New ArgumentException("Duplicate first or second key")
      End If
      _firstToSecond.Add(first, second)
      _secondToFirst.Add(second, first)
    End Sub

    ''' <summary>
    ''' For a value type the default is indistinguishable from a stored one (Integer gives 0), so
    ''' use ContainsFirst to tell them apart.
    ''' </summary>
    Public Function GetByFirst(first As TFirst) As TSecond
      Dim second As TSecond = Nothing
      _firstToSecond.TryGetValue(first, second)
      Return second
    End Function

    Public Function GetBySecond(second As TSecond) As TFirst
      Dim first As TFirst = Nothing
      _secondToFirst.TryGetValue(second, first)
      Return first
    End Function

    ''' <summary>
    ''' The partner key comes from the forward dictionary, then both entries go; an absent or
    ''' Nothing key does nothing.
    ''' </summary>
    Public Sub RemoveByFirst(first As TFirst)
      Dim second As TSecond
      If first IsNot Nothing AndAlso _firstToSecond.TryGetValue(first, second) Then
        _firstToSecond.Remove(first)
        _secondToFirst.Remove(second)
      End If
    End Sub

    Public Sub RemoveBySecond(second As TSecond)
      Dim first As TFirst
      If second IsNot Nothing AndAlso _secondToFirst.TryGetValue(second, first) Then
        _secondToFirst.Remove(second)
        _firstToSecond.Remove(first)
      End If
    End Sub

    Public Function ContainsFirst(first As TFirst) As Boolean
      Return first IsNot Nothing AndAlso _firstToSecond.ContainsKey(first)
    End Function

    Public Function ContainsSecond(second As TSecond) As Boolean
      Return second IsNot Nothing AndAlso _secondToFirst.ContainsKey(second)
    End Function
  End Class

End Namespace
