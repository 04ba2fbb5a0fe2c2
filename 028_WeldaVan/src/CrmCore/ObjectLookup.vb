' Keeps a three-way association where each value is stored under a first key, and that first key
' can also be reached from a second key. _d1 pairs first keys with values and _d2 pairs second
' keys with first keys, so every lookup that starts or ends with a second key passes through _d2
' before or after _d1. Add must be given all three parts together so both dictionaries stay in
' step.
Namespace CrmCore
Friend Class ObjectLookup(Of TFirst, TSecond, TValue)
    Private _d1 As BiDirectionDictionary(Of TFirst, TValue)
    Private _d2 As BiDirectionDictionary(Of TSecond, TFirst)
    Public Sub New()
        _d1 = New BiDirectionDictionary(Of TFirst, TValue)()
        _d2 = New BiDirectionDictionary(Of TSecond, TFirst)()

    End Sub

    Public ReadOnly Property Values() As IEnumerable(Of TValue)
        Get
            Return _d1.SecondItems
        End Get
    End Property
    Public Sub Add(key1 As TFirst, key2 As TSecond, value As TValue)
        _d1.Add(key1, value)
        _d2.Add(key2, key1)
    End Sub

    Public Function GetValue(key As TFirst) As TValue
        Return _d1.GetByFirst(key)
    End Function

    Public Function GetValue(key As TSecond) As TValue
        Return _d1.GetByFirst(_d2.GetByFirst(key))
    End Function

    Public Function GetFirst(value As TValue) As TFirst
        Return _d1.GetBySecond(value)
    End Function

    Public Function GetFirst(second As TSecond) As TFirst
        Return _d2.GetByFirst(second)
    End Function
    Public Function GetSecond(value As TValue) As TSecond
        Return _d2.GetBySecond(GetFirst(value))
    End Function

    Public Function GetSecond(first As TFirst) As TSecond
        Return _d2.GetBySecond(first)
    End Function


    Public Sub Remove(first As TFirst)
        _d2.RemoveBySecond(first)
        _d1.RemoveByFirst(first)
    End Sub
    Public Sub Remove(second As TSecond)
        ' The first key is read from _d2 before the _d2 entry is removed; swapping the two lines
        ' would leave nothing to find it by.
        _d1.RemoveByFirst(_d2.GetByFirst(second))
        _d2.RemoveByFirst(second)
    End Sub

    Public Function ContainsKey(first As TFirst) As Boolean
        Return _d1.ContainsFirst(first)
    End Function
    Public Function ContainsKey(second As TSecond) As Boolean
        Return _d2.ContainsFirst(second)
    End Function
End Class
End Namespace
