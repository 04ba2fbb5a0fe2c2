Imports VB6 = Microsoft.VisualBasic.Compatibility.VB6

''' <summary>
''' Editable zero-based array copy of a DialingList's numbers; changes reach the dialing list only
''' through copyToDialingList.
''' </summary>
Friend Class ConfigureList
    Private mo_numbers() As PhoneNumber

    'loops through number collections and returns count of array - 1
    'if the array is uninitialized, return -1
    Private Function getNumbersArrayUbound() As Integer
        ' UBound raises an error on an uninitialized array; the handler turns that into -1, so
        ' count() returns 0 for an empty list.
        On Error GoTo err_handling
        Return UBound(mo_numbers)
err_handling:
        Return -1
    End Function

    Private Function checkNumberAlreadyInList(ByRef ao_number As PhoneNumber) As Integer
        Dim ll_duplicateIndex As Integer = -1
        Dim i As Integer

        For i = 0 To getNumbersArrayUbound()
            If ao_number.isEqual(mo_numbers(i)) Then
                ll_duplicateIndex = i
                Exit For
            End If
        Next

        Return ll_duplicateIndex
    End Function

    Public Function count() As Integer
        Return getNumbersArrayUbound() + 1
    End Function

    Public Function getPhoneNumberObject(ByVal al_index As Integer) As PhoneNumber
        Return mo_numbers(al_index)
    End Function

    ''' <summary>
    ''' Does not add a number that is already present; returns the existing position instead and
    ''' sets ab_isDuplicate to True.
    ''' </summary>
    Public Function addNumber(ByRef ao_number As PhoneNumber, ByRef ab_isDuplicate As Boolean) As Integer
        Dim ll_index As Integer
        Dim ll_duplicateIndex As Integer

        ab_isDuplicate = False
        ll_duplicateIndex = checkNumberAlreadyInList(ao_number)

        'if a duplicate exists, return the function with the duplicate array position
        If ll_duplicateIndex > -1 Then
            addNumber = ll_duplicateIndex
            ab_isDuplicate = True
        Else
            'else, add to the end of the array
            ll_index = getNumbersArrayUbound() + 1
            ReDim Preserve mo_numbers(ll_index)
            mo_numbers(ll_index) = ao_number

            addNumber = ll_index
        End If

    End Function

    ''' <summary>
    ''' al_index must be within 0 to count() - 1, as it is not checked here.
    ''' </summary>
    Public Sub removeNumber(ByVal al_index As Integer)
        Dim i As Integer
        Dim lo_emptyNumbers() As PhoneNumber

        'for every entry after the position to be deleted, move back into the deleted spot
        For i = al_index To getNumbersArrayUbound() - 1
            mo_numbers(i) = mo_numbers(i + 1)
        Next

        'set last array entry to nothing
        mo_numbers(getNumbersArrayUbound()) = Nothing

        'if 0 - 1 = -1, use an empty array
        '    else, move back one slot
        If getNumbersArrayUbound() - 1 = -1 Then
            ' With the last entry gone the array cannot be shrunk to a ubound of -1, so it is
            ' replaced with a copy of an empty local array instead.
            mo_numbers = lo_emptyNumbers
        Else
            ReDim Preserve mo_numbers(getNumbersArrayUbound() - 1)
        End If

    End Sub

    ''' <summary>
    ''' Returns the number's new index; the first entry stays at 0.
    ''' </summary>
    Public Function moveNumberUp(ByVal al_index As Integer) As Integer
        Dim l_index As Integer

        If al_index = 0 Then
            moveNumberUp = al_index
        Else
            l_index = al_index - 1

            moveNumber(al_index, l_index)

            moveNumberUp = l_index
        End If
    End Function

    Public Function moveNumberDown(ByVal al_index As Integer) As Integer
        Dim l_newpos As Integer

        ' The last entry cannot move further down and keeps its index.
        If al_index = getNumbersArrayUbound() Then
            moveNumberDown = al_index
        Else
            l_newpos = al_index + 1

            moveNumber(al_index, l_newpos)

            moveNumberDown = l_newpos
        End If

    End Function

    Public Function copyToDialingList(ByRef ao_dialingList As DialingList)
        Dim i As Integer

        ' The target is cleared first so it ends up holding exactly this list in this order.
        ao_dialingList.removeAllItemsFromObjectAndMenu()

        ' Setting the cache size to the item count keeps AddNumberToListBottom from evicting any
        ' entry during the copy, and SaveMenu stores it as the menu size.
        ao_dialingList.CacheSize = count()

        'add all numbers from configure numbers array to dialing list
        For i = 0 To getNumbersArrayUbound()
            'param: numbers object, savechanges = false, moveduplicatetobottom = false
            ao_dialingList.AddNumberToListBottom(mo_numbers(i), False, False)
        Next

        ' Saved once after all adds, since each add is made with saving turned off.
        ao_dialingList.SaveMenu()

    End Function

    Public Sub populateFromDialingList(ByRef ao_dialingList As DialingList)
        Dim i As Integer
        Dim b_isDuplicate As Boolean

        removeAllNumbers()

        ' The dialing list is 1-based while this array is 0-based; repeated numbers are collapsed
        ' by addNumber.
        For i = 1 To ao_dialingList.count
            addNumber(ao_dialingList.getPhoneNumberObj(i), b_isDuplicate)
        Next i

    End Sub

    Private Sub moveNumber(ByVal al_index As Integer, ByVal al_newpos As Integer)
        Dim o_temp As PhoneNumber

        'switch positions with array index and new index
        o_temp = mo_numbers(al_newpos)
        mo_numbers(al_newpos) = mo_numbers(al_index)
        mo_numbers(al_index) = o_temp
    End Sub

    Private Sub removeAllNumbers()
        Dim i As Integer

        'remove all numbers from the array
        For i = 0 To getNumbersArrayUbound()
            removeNumber(0)
        Next i
    End Sub

End Class
