' Produces and checks MD5 digests of strings and files as hex text, using one shared MD5 instance
' for every call. Strings are hashed as UTF-8 and shown as 32 uppercase hex characters, and the
' file variant reads the file as a stream and gives the same format.
Imports System.Security.Cryptography
Imports System.Text

Public Class MD5Hash
    Private Shared ReadOnly _md5 As MD5 = MD5.Create()

    Public Shared Function GetMd5Hash(source As String) As String
        Dim data As Byte() = _md5.ComputeHash(Encoding.UTF8.GetBytes(source))
        Dim sBuilder As StringBuilder = New StringBuilder()

        Array.ForEach(data, Sub(x) sBuilder.Append(x.ToString("X2")))

        Return sBuilder.ToString()
    End Function

    Public Shared Function VerifyMd5Hash(source As String, hash As String) As Boolean
        Dim hashOfInput As String = GetMd5Hash(source)

        ' The comparison ignores case, so a lowercase hex digest also verifies.
        Return StringComparer.OrdinalIgnoreCase.Compare(hashOfInput, hash) = 0
    End Function

    'The hash is returned as a base 64 string
    Public Shared Function GetMd5HashBase64(source As String) As String
        ' This encodes the 32 ASCII hex characters, not the 16 raw digest bytes, so the result is
        ' always 44 characters long.
        Return Convert.ToBase64String(Encoding.ASCII.GetBytes(GetMd5Hash(source)))
    End Function

    Public Shared Function VerifyMd5HashBase64(source As String, hash As String) As Boolean
        Dim hashOfInput As String = GetMd5HashBase64(source)

        ' Hashes the source the same way and compares ordinally, ignoring case.
        Return StringComparer.OrdinalIgnoreCase.Compare(hashOfInput, hash) = 0
    End Function

    Public Shared Function GetMd5FileHash(ByVal fileName As String) As String
        Using fs As System.IO.FileStream = System.IO.File.OpenRead(fileName)
            Dim hash As Byte() = _md5.ComputeHash(fs)
            ' BitConverter gives uppercase pairs separated by dashes; removing the dashes matches
            ' GetMd5Hash output.
            Return BitConverter.ToString(hash).Replace("-", "")
        End Using
    End Function
End Class
