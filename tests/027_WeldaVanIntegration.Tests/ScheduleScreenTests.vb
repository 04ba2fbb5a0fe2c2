' Puts a schedule's IntegrationItemSettings screen in a plain form and drives it through its list
' view. It gets its setup from a ScheduleTests instance: constructing that instance registers the
' test schedule plug-in and copies its assembly into the extensions folder, and disposing it
' removes the registration and the schedule rows. The fact loads the extension, creates a
' schedule, hosts its visual component, pumps messages with DoEvents and checks the list and the
' item settings. Exceptions raised on the UI thread are gathered through
' Application.ThreadException and asserted empty at the end.
Imports System.Windows.Forms

''' <summary>
''' The schedule screen (IntegrationScheduleControl, as 009's schedule window hosts it): its list shows the
''' schedule's batch items, checked as their settings are active; unchecking one makes it inactive and shows
''' the item's settings and output panels.
''' </summary>
Public Class ScheduleScreenTests
    Implements IDisposable

    ''' <summary>
    ''' This class has no registration or cleanup of its own; both come from this ScheduleTests
    ''' instance.
    ''' </summary>
    Private ReadOnly _schedules As New ScheduleTests()

    Public Sub Dispose() Implements IDisposable.Dispose
        _schedules.Dispose()
    End Sub

    <Fact>
    Public Sub ScheduleScreen_ListsTheItemsAndUncheckingOneMakesItInactive()
        Using factory As New ScheduleExtensionFactory(TestApp.Create())
            factory.Initialise()
            ' The extension is looked up by the upper-cased id, the key under which ScheduleTests
            ' registers it.
            Dim extension = DirectCast(factory.GetExtension(UCase(TestScheduleExtension.Id)), ScheduleExtension)
            Dim schedule As ScheduleItem = extension.CreateNewSchedule("Screen", "UK")
            Dim errors As New List(Of String)
            AddHandler Application.ThreadException, Sub(s, e) errors.Add(e.Exception.ToString())

            Using form As New Form()
                Dim screen As IntegrationScheduleControl = schedule.GetVisualComponent()
                screen.Dock = DockStyle.Fill
                form.Controls.Add(screen)
                form.Show()
                ' Lets the screen's load and layout messages run before its controls are read.
                Application.DoEvents()

                Dim list = DirectCast(screen.Controls.Find("lvMain", True).Single(), ListView)
                ' This is the order in which TestScheduleItem.GetAvailableBatchItems builds the
                ' five items.
                Assert.Equal({"Currencies", "Prices", "Stock", "Discounts", "Orders"}, list.Items.Cast(Of ListViewItem).Select(Function(i) i.Text))
                Assert.True(list.Items.Cast(Of ListViewItem).All(Function(i) i.Checked))

                ' Index 2 is "Stock". The change reaches the item's settings only after the
                ' message pump runs.
                list.Items(2).Checked = False
                Application.DoEvents()
                Assert.False(schedule.BatchIntegrationItems(2).GetIntegrationItemSettings().Active)
                ' A non-null parent shows that the first item's settings panel is hosted in the
                ' screen.
                Assert.NotNull(schedule.BatchIntegrationItems(0).GetIntegrationItemSettings().GetVisualComponent().Parent)
            End Using
            Assert.True(errors.Count = 0, String.Join(vbLf, errors))
        End Using
    End Sub
End Class
