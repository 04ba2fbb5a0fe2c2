''' <summary>
''' The recently-dialled list as its caller (the frame that kept the tray menu, not in the suite) drives it: created by
''' ProgId, saved in its own registry section. Without a tray item (no AddToSystemTray) no menu items are made.
''' </summary>
Public Class DialingListTests

    <Fact>
    Public Sub RecentNumbersAreSavedAndLoadedBackInOrderAndTheOldestGoesWhenTheListIsFull()
        Const ls_app As String = "JaldaRel_dialinglisttest"
        Dim lo_list = CreateObject("DialingList_NET.DialingList")
        lo_list.RegistryAppName = ls_app
        lo_list.RegistrySectionName = "RecentlyDialled"
        lo_list.CacheSize = 3
        Try
            For Each ls_number In {"0155501", "0155502", "0155503", "0155504"}
                ' As the plug-in builds a dialled number.
                Dim lo_number As New PhoneNumber
                lo_number.Number = ls_number
                lo_number.RecentNumberType = PhoneNumber.NumberType.ntOutgoing
                lo_number.DateAndTime_Renamed = Now
                lo_list.AddNumberToListBottom(lo_number, True, False)
            Next
            Assert.Equal("0155502", GetSetting(ls_app, "RecentlyDialled", "1Number", ""))
            Assert.Equal("0155504", GetSetting(ls_app, "RecentlyDialled", "3Number", ""))
            Assert.Equal("", GetSetting(ls_app, "RecentlyDialled", "4Number", ""))

            Dim lo_loaded = CreateObject("DialingList_NET.DialingList")
            lo_loaded.RegistryAppName = ls_app
            lo_loaded.RegistrySectionName = "RecentlyDialled"
            lo_loaded.LoadMenu()
            Assert.Equal({"0155502", "0155503", "0155504"}, Enumerable.Range(1, CInt(lo_loaded.count())).Select(Function(i) CStr(lo_loaded.getPhoneNumberObj(i).Number)).ToArray())
        Finally
            If GetAllSettings(ls_app, "RecentlyDialled") IsNot Nothing Then DeleteSetting(ls_app)
        End Try
    End Sub

End Class
