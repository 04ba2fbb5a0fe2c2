Public Class Dbg
    <Fact>
    Public Sub Probe()
        Dim app As App = XmlApiSession.Initialised()
        Dim sb As New Text.StringBuilder()
        Dim cm = app.GetConnectionFactory().GetConnectionManager("")
        Try
            sb.AppendLine("ins " & cm.ExecuteNonQuery("insert into dba.documentblob (documentno) values (912345)"))
            sb.AppendLine("upd " & cm.ExecuteNonQuery("update dba.documentblob set documentblob = ? where documentno = 912345", New Object() {New Byte() {1, 2, 3, 0, 255}}))
            Dim o = cm.ExecuteScalar("select documentblob from dba.documentblob where documentno = 912345")
            sb.AppendLine("get " & If(o Is Nothing, "nothing", o.GetType().FullName))
        Catch ex As Exception
            sb.AppendLine(ex.ToString())
        Finally
            Try : cm.ExecuteNonQuery("delete from dba.documentblob where documentno = 912345") : Catch : End Try
        End Try
        IO.File.WriteAllText("/tmp/p012probe.txt", sb.ToString())
    End Sub
End Class
