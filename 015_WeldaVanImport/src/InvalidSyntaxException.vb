''' <summary>
''' Raised for a syntax error in a TSV file. It keeps the offending line, the line number and the
''' failing position.
''' </summary>
<Serializable()> _
Public Class InvalidSyntaxException
    Inherits ApplicationException

    Private cs_expected As String
    Private cs_line As String
    Private ci_lineNo As Integer
    Private ci_position As Integer

    Public Sub New(ByVal as_line As String, ByVal ai_lineNo As Integer, ByVal ai_position As Integer, ByVal as_expected As String)
        ' Position is a zero-based index into as_line and must be below its length. Otherwise
        ' Chars throws before this exception is built. For example, line "ab" with position 1
        ' reports "b".
        MyBase.New(String.Format("Syntax error in TSV file line {0} column {1}; found {2}, expected {3}", ai_lineNo, ai_position, as_line.Chars(ai_position), as_expected))

        cs_line = as_line
        ci_lineNo = ai_lineNo
        ci_position = ai_position
        cs_expected = as_expected
    End Sub

    Protected Sub New(ByVal info As System.Runtime.Serialization.SerializationInfo, ByVal context As System.Runtime.Serialization.StreamingContext)
        MyBase.New(info, context)
        cs_line = info.GetString("cs_line")
        ci_lineNo = info.GetInt32("ci_lineNo")
        ci_position = info.GetInt32("ci_position")
        cs_expected = info.GetString("cs_expected")
    End Sub

    Public ReadOnly Property Line() As String
        Get
            Return cs_line
        End Get
    End Property

    Public ReadOnly Property LineNo() As Integer
        Get
            Return ci_lineNo
        End Get
    End Property

    Public ReadOnly Property Position() As Integer
        Get
            Return ci_position
        End Get
    End Property

    Public ReadOnly Property Expected() As String
        Get
            Return cs_expected
        End Get
    End Property

    <System.Security.Permissions.SecurityPermission(System.Security.Permissions.SecurityAction.LinkDemand, Flags:=System.Security.Permissions.SecurityPermissionFlag.SerializationFormatter)> _
    Public Overrides Sub GetObjectData(ByVal info As System.Runtime.Serialization.SerializationInfo, ByVal context As System.Runtime.Serialization.StreamingContext)
        MyBase.GetObjectData(info, context)
        info.AddValue("cs_line", cs_line)
        info.AddValue("ci_lineNo", ci_lineNo)
        info.AddValue("ci_position", ci_position)
        info.AddValue("cs_expected", cs_expected)
    End Sub
End Class
