''' <summary>
''' Pairs an object's ID and type as read from a membership row, for passing to
''' DataSource.RemoveMembershipsFromCategory when a new category is added under that parent.
''' </summary>
Public Class Member
    Private is_memberId As String
    Private is_memberType As String

    Public Sub New(ByVal as_memberID As String, ByVal as_memberType As String)
        is_memberId = as_memberID
        is_memberType = as_memberType
    End Sub

    ReadOnly Property MemberID() As String
        Get
            Return is_memberId
        End Get
    End Property
    ReadOnly Property MemberType() As String
        Get
            Return is_memberType
        End Get
    End Property
End Class
