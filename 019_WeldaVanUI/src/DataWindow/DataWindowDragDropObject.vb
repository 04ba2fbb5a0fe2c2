' Bundles a drag source object with a list of row numbers so both travel together as one payload,
' readable through the properties or the public fields.
Imports System.Collections.Generic

Namespace DataWindow


Public Class DataWindowDragDropObject
	Public io_sender As Object
	''' <summary>
	''' The list is stored as given, not copied, so later changes to the caller's list show through
	''' RowNumbers.
	''' </summary>
	Public io_rowNumbers As List(Of Integer)

	Public ReadOnly Property Sender() As Object
		Get
			Return io_sender
		End Get
	End Property

	Public ReadOnly Property RowNumbers() As List(Of Integer)
		Get
			Return io_rowNumbers
		End Get
	End Property

	Public Sub New(ByVal ao_sender As Object, ByVal ao_rowNumbers As List(Of Integer))
		io_sender = ao_sender
		io_rowNumbers = ao_rowNumbers
	End Sub
End Class

End Namespace
