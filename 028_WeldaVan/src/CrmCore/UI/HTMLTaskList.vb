Namespace CrmCore.UI

  ''' <summary>
  ''' The task list of the "Enable HTML Task List" option: the same recalls as TaskList, with its
  ''' settings (sort, due time, upcoming, auto refresh) opened from the panel's settings button.
  ''' </summary>
  Public Class HTMLTaskList
    Inherits TaskList

    Public Sub OpenSettings()
      Me.CustomContextMenu.Show(Me, Me.PointToClient(Cursor.Position))
    End Sub
  End Class

End Namespace
