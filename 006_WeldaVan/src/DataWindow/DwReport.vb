' Represents a report object inside a DataWindow. Its position is read and written as X and Y
' attribute strings through Describe and Modify, and it identifies itself as a Report control.
Imports System.ServiceModel
Imports SYSADMIN.BusinessObject
Imports Sybase.PowerBuilder

Namespace DataWindow
Partial Public Class DWReport
    Inherits BaseDataWindowChild


    Public Overrides Property Location As Drawing.Point
        Get
            Try
                ' The text from Describe is converted to Integer. A missing object or a
                ' non-numeric answer throws, and the Catch then reports the position as 0,0.
                Dim x As Integer = Describeable.Describe(Me.Name & ".X")
                Dim y As Integer = Describeable.Describe(Me.Name & ".Y")
                Return New Drawing.Size(x, y)
            Catch ex As Exception
                Return New Drawing.Size(0, 0) 'we could not find the position
            End Try
        End Get
        Set(ByVal Value As Drawing.Point)
            ' Each coordinate is set by its own Modify expression, so a point (120, 40) produces
            ' "name.X='120'" followed by "name.Y='40'".
            Describeable.Modify(Me.Name & ".X='" & Value.X & "'")
            Describeable.Modify(Me.Name & ".Y='" & Value.Y & "'")
        End Set
    End Property

    Public Overrides Sub ApplyDetailEditableStyle()
    End Sub

    Public Overrides Sub ApplyDetailReadOnlyStyle()
    End Sub

    Public Overrides Function GetControlType() As ControlType
        Return ControlType.Report
    End Function
End Class
End Namespace
