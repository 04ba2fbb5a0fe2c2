''' <summary>
''' Recent-number list kept in a 1-based Collection of DialingListEntry, saved under RegistryAppName
''' and RegistrySectionName and optionally shown as a systray submenu.
''' </summary>
<System.Runtime.InteropServices.ProgId("DialingList_NET.DialingList")> Public Class DialingList
    Private Const REG_NUMBER As String = "Number"
    Private Const REG_OBJECT_ID As String = "ObjectID"
    Private Const REG_OBJECT_TYPE As String = "ObjectType"
    Private Const REG_ADD_PHONE_DESC As String = "AddPhoneDesc"
    Private Const REG_MENU_SIZE As String = "MenuSize"
    Private Const REG_RECENT_NUMBER_TYPE = "RecentNumberType"
    Private Const REG_DATE_AND_TIME = "DateAndTime"

    Private ml_systrayIndex As Integer
    Private ms_name As String
    Private ml_systrayParentIndex As Integer

    Private ms_registryAppName As String
    Private ms_registrySectionName As String
    Private mo_numbers As Collection
    Private ml_cacheSize As Integer
    Private mb_updateSysTrayMenu As Boolean

    'structure to store the phone number object and related parameters
    Public Structure DialingListEntry
        Dim o_number As PhoneNumber
        Dim l_index As Integer
    End Structure

    Public ReadOnly Property MenuIndex() As Integer
        Get
            MenuIndex = ml_systrayIndex
        End Get
    End Property

    Public WriteOnly Property RegistrySectionName() As String
        Set(ByVal value As String)
            ms_registrySectionName = value
        End Set
    End Property

    Public WriteOnly Property RegistryAppName() As String
        Set(ByVal value As String)
            ms_registryAppName = value
        End Set
    End Property

    Public Property Name() As String
        Get
            Name = ms_name
        End Get
        Set(ByVal value As String)
            ' The name can only be set while still unset and before the list is added to the
            ' system tray.
            If ms_name = "" And ml_systrayIndex = 0 Then
                ms_name = value
            Else
                Err.Raise(3001, "DialingList.Name (Let)", "Cannot change name once list is added to the system tray.")
            End If
        End Set
    End Property

    Public WriteOnly Property ParentItem() As Integer
        Set(ByVal value As Integer)
            If ml_systrayIndex = 0 Then
                ml_systrayParentIndex = value
            Else
                Err.Raise(3002, "DialingList.ParentItem (Let)", "Cannot change parent once list is added to system tray")
            End If

        End Set
    End Property

    ''' <summary>
    ''' A value of 0 makes AddNumberToListBottom clear the list; LoadMenu replaces this value with
    ''' the saved menu size.
    ''' </summary>
    Public WriteOnly Property CacheSize() As Integer
        Set(ByVal value As Integer)
            ml_cacheSize = value
        End Set
    End Property

    Public Sub AddToSystemTray()
        go_logger.WriteLine("start AddToSystemTray()", "crmtapi")
        ml_systrayIndex = AddSystrayMenuItem(ms_name, ml_systrayParentIndex)
        go_logger.WriteLine("systray menu index: " & ml_systrayIndex, "crmtapi")

        ' Menu items are only created and removed when the tray returned a positive index;
        ' otherwise entries are kept without menu items.
        If ml_systrayIndex > 0 Then
            mb_updateSysTrayMenu = True
        End If
        go_logger.WriteLine("end AddToSystemTray()", "crmtapi")
    End Sub

    'Adds a phone number object to the bottom of the dialing list.
    'ao_number parameter specifies the phone number object.
    'ab_saveChanges parameter specifies if the new change should be saved
    'in the registry.
    Public Sub AddNumberToListBottom(ByRef ao_number As PhoneNumber, _
            ByVal ab_saveChanges As Boolean, ByVal ab_moveDuplicateToBottom As Object)

        'Added to not run into problems when the dialing list
        'hasn't been initialized before this function was called.
        If mo_numbers Is Nothing Then
            mo_numbers = New Collection
        End If

        If ab_moveDuplicateToBottom Then
            MsgBox("Warning: Move Duplicates to Bottom not Implemented")
            checkNumberAlreadyInList(ao_number)
        End If

        ' With a cache size of 0 the list is emptied and the new number is not kept.
        If ml_cacheSize = 0 Then
            removeAllItemsFromObjectAndMenu()
            Exit Sub
        End If

        ' Only item 1 is removed per add, e.g. with a cache size of 10 and 10 entries item 1 goes
        ' and the new number becomes item 10.
        If mo_numbers.Count >= ml_cacheSize Then
            removeItemFromObjectAndMenu(1)
        End If

        Dim o_entry As New DialingListEntry
        o_entry.o_number = ao_number

        'add the number to the array and the menu
        If mb_updateSysTrayMenu Then
            ' The label is numbered by the new position, e.g. with 3 entries it starts with "4. ".
            Dim ls_numberDesc As String = mo_numbers.Count + 1 & ". " & ao_number.toString_Renamed()
            o_entry.l_index = AddSystrayMenuItem(ls_numberDesc, ml_systrayIndex)
        End If

        mo_numbers.Add(o_entry)

        If ab_saveChanges Then SaveMenu()
    End Sub

    'Adds a phone number object to the top of the dialing list array.
    'ao_number parameter specifies the phone number object.
    'ab_moveDuplicateToTop parameter specifies if the duplicate exists,
    'then the originally existing number should be moved to the top.  In this
    'case, the configure numbers don't match the prior call so TAPI adds a new
    'object to the array that matches the configure numbers object.
    'In order to prevent the number from being in the array twice, remove
    'the existing object from the array before adding the new one.
    Public Sub AddNumberToListTop(ByRef ao_number As PhoneNumber, ByVal ab_moveDuplicateToTop As Object)
        Dim l_dupIndex As Integer

        If ab_moveDuplicateToTop Then
            ' Returns a 1-based position, matching removeItemFromObjectAndMenu.
            l_dupIndex = checkNumberAlreadyInList(ao_number)

            'if a duplicate exists, remove from array
            If l_dupIndex > -1 Then removeItemFromObjectAndMenu(l_dupIndex)
        End If

        ' The current list must be saved before clearing, because LoadMenu rebuilds the remaining
        ' entries from the registry after the new number is placed first.
        SaveMenu()

        removeAllItemsFromObjectAndMenu()
        AddNumberToListBottom(ao_number, False, False)

        ' Reads saved positions 1 to cache size - 1 after the new item, so when the list was full
        ' the last saved entry is dropped.
        LoadMenu()
        SaveMenu()
    End Sub

    'Compares the passed number object with the existing object array.
    'If a duplicate exists, the function returns the array position of the
    'duplicate object.
    'If the number does not exist in the array, the function returns -1.
    Private Function checkNumberAlreadyInList(ByRef ao_number As PhoneNumber) As Integer
        Dim ll_duplicateIndex As Integer = -1
        Dim li_incr As Integer

        ' Returns a 1-based position or -1; mo_numbers must already exist.
        For li_incr = 1 To mo_numbers.Count
            If ao_number.isEqual(mo_numbers.Item(li_incr).o_number) Then
                ll_duplicateIndex = li_incr
                Exit For
            End If
        Next

        Return ll_duplicateIndex
    End Function

    Private Sub removeItemFromObjectAndMenu(ByVal al_itemno As Integer)
        If mb_updateSysTrayMenu Then RemoveSystemTrayMenuItem(mo_numbers(al_itemno).l_index)
        mo_numbers.Remove(al_itemno)
    End Sub

    Public Sub removeAllItemsFromObjectAndMenu()
        Dim li_incr As Integer

        ' Always removes item 1; the bound is read once, so every item is removed.
        For li_incr = 1 To mo_numbers.Count
            removeItemFromObjectAndMenu(1)
        Next
    End Sub

    Public Sub SaveMenu()
        Dim l_pos As Integer
        Dim o_phone As PhoneNumber

        ' The whole section is removed first so entries from a longer earlier list do not remain,
        ' e.g. 4Number and 5Number after shrinking from 5 to 3 entries.
        deleteRegSection(ms_registryAppName, ms_registrySectionName)

        ' The cache size is stored rather than the item count; LoadMenu uses it to decide how many
        ' positions to read.
        SaveSetting(ms_registryAppName, ms_registrySectionName, REG_MENU_SIZE, CStr(ml_cacheSize))

        For l_pos = 1 To mo_numbers.Count
            o_phone = mo_numbers.Item(l_pos).o_number

            SaveSetting(ms_registryAppName, ms_registrySectionName, getRegKeyName(REG_NUMBER, l_pos), _
                    o_phone.Number)

            SaveSetting(ms_registryAppName, ms_registrySectionName, getRegKeyName(REG_ADD_PHONE_DESC, l_pos), _
                    o_phone.AddPhoneDesc)

            SaveSetting(ms_registryAppName, ms_registrySectionName, getRegKeyName(REG_OBJECT_ID, l_pos), _
                    o_phone.ObjectID)

            SaveSetting(ms_registryAppName, ms_registrySectionName, getRegKeyName(REG_OBJECT_TYPE, l_pos), _
                    o_phone.ObjectType)


            SaveSetting(ms_registryAppName, ms_registrySectionName, getRegKeyName(REG_RECENT_NUMBER_TYPE, l_pos), _
                    CStr(o_phone.RecentNumberType))

            SaveSetting(ms_registryAppName, ms_registrySectionName, getRegKeyName(REG_DATE_AND_TIME, l_pos), _
                    CStr(o_phone.DateAndTime_Renamed))

        Next
    End Sub

    ''' <summary>
    ''' al_index is 1-based.
    ''' </summary>
    Public Function getPhoneNumberObj(ByVal al_index As Integer) As PhoneNumber
        getPhoneNumberObj = mo_numbers(al_index).o_number
    End Function

    Public Function count() As Integer
        count = mo_numbers.Count
    End Function


    Public Sub LoadMenu()
        Dim lo_pnumber As PhoneNumber

        Dim ll_pos As Integer

        Dim ls_number As String
        Dim ls_id As String
        Dim ls_recentNumberType As String
        Dim lo_recentNumberType As PhoneNumber.NumberType
        Dim ls_dateAndTime As String
        Dim ld_dateAndTime As Date

        'Added to not run into problems when the dialing list
        'hasn't been initialized before this function was called.
        If mo_numbers Is Nothing Then
            mo_numbers = New Collection
        End If

        ' Defaults to 10 when MenuSize is missing; a non-numeric value gives 0, which empties the
        ' list on the next add.
        Dim ls_menuSizeValue As String = GetSetting(ms_registryAppName, ms_registrySectionName, _
                REG_MENU_SIZE, 10)
        If IsNumeric(ls_menuSizeValue) Then
            ml_cacheSize = CInt(ls_menuSizeValue)
        Else
            ml_cacheSize = 0
        End If

        ' Reads only as many positions as there are free slots, always starting at position 1,
        ' e.g. a cache size of 10 with 1 existing entry reads positions 1 to 9.
        For ll_pos = 1 To (ml_cacheSize - mo_numbers.Count)
            lo_pnumber = New PhoneNumber

            ls_number = GetSetting(ms_registryAppName, ms_registrySectionName, _
                    getRegKeyName(REG_NUMBER, ll_pos), "")
            ls_id = GetSetting(ms_registryAppName, ms_registrySectionName, _
                    getRegKeyName(REG_OBJECT_ID, ll_pos), "")
            ls_recentNumberType = GetSetting(ms_registryAppName, ms_registrySectionName, _
                    getRegKeyName(REG_RECENT_NUMBER_TYPE, ll_pos), "0")

            ' A missing type defaults to "0"; a non-numeric value falls back to ntOutgoing.
            If IsNumeric(ls_recentNumberType) Then
                lo_recentNumberType = CType(CInt(ls_recentNumberType), PhoneNumber.NumberType)
            Else
                lo_recentNumberType = PhoneNumber.NumberType.ntOutgoing
            End If

            ls_dateAndTime = GetSetting(ms_registryAppName, ms_registrySectionName, _
                        getRegKeyName(REG_DATE_AND_TIME, ll_pos), "")

            ' An unreadable or missing date is replaced by the current time.
            If IsDate(ls_dateAndTime) Then
                ld_dateAndTime = CDate(ls_dateAndTime)
            Else
                ld_dateAndTime = Now
            End If


            ' Positions with neither a number nor an ID are skipped; the object type and
            ' description are read only when an ID exists.
            If Len(ls_number) > 0 Or Len(ls_id) > 0 Then 'if the number exists
                lo_pnumber.Number = ls_number
                lo_pnumber.RecentNumberType = lo_recentNumberType
                lo_pnumber.DateAndTime_Renamed = ld_dateAndTime

                If Len(ls_id) > 0 Then 'if the number has an id
                    lo_pnumber.ObjectID = ls_id
                    lo_pnumber.ObjectType = GetSetting(ms_registryAppName, ms_registrySectionName, _
                            getRegKeyName(REG_OBJECT_TYPE, ll_pos), "")
                    lo_pnumber.AddPhoneDesc = GetSetting(ms_registryAppName, ms_registrySectionName, _
                            getRegKeyName(REG_ADD_PHONE_DESC, ll_pos), "")
                End If


                'add the object to the list
                'param: pnumber object, savechanges = false, moveduplicatetobottom = false
                AddNumberToListBottom(lo_pnumber, False, False)
            End If
        Next

    End Sub

    ''' <summary>
    ''' For example ("Number", 3) gives "3Number".
    ''' </summary>
    Private Function getRegKeyName(ByVal as_regKeyName As String, ByVal al_itemno As Integer) As String
        Return al_itemno & as_regKeyName
    End Function

    'Check if dialinglist contains an item with a matching menuItem index.
    Public Function HasItemWithMenuIndex(ByRef al_index As Integer) As PhoneNumber
        Dim li_incr As Integer

        'Added to not run into problems when the dialing list
        'hasn't been initialized before this function was called.
        If mo_numbers Is Nothing Then
            mo_numbers = New Collection
        End If

        For li_incr = 1 To mo_numbers.Count
            If mo_numbers.Item(li_incr).l_index = al_index Then
                HasItemWithMenuIndex = mo_numbers.Item(li_incr).o_number
            End If
        Next

    End Function

End Class
