''' <summary>
''' Sets its Text from the title constructor. The write-only Active property shows black text when
''' true and gray when false.
''' </summary>
Public Class ScheduleTab

	Public Sub New()
		InitializeComponent()
	End Sub

	Public Sub New(as_title As String)
		Me.New()

		Me.Text = as_title
	End Sub

	Public WriteOnly Property Active As Boolean
		Set(value As Boolean)
			If value Then
				Me.ForeColor = Color.Black
			Else
				Me.ForeColor = Color.Gray
			End If
		End Set
	End Property
End Class
