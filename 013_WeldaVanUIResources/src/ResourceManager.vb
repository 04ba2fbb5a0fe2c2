' Turns string image references into Image objects. GetImage reads an optional prefix before the
' first colon ("system", "plugin" or "file") and passes the rest to the matching loader; rooted
' paths go straight to the system loader. System images come from per-size resource classes,
' looked up by a normalized name. Plugin images come from resources in an already loaded assembly,
' and found assemblies are kept in a shared cache. File images are read from disk.
Imports System.Drawing
Imports System.Drawing.Drawing2D
Imports System.Reflection
Imports System.Resources
Imports System.Text.RegularExpressions

Public Class ResourceManager

    ''' <summary>
    ''' Keyed by the assembly name taken from plugin paths. Only assemblies that were found are
    ''' stored, so a failed lookup searches again on the next call.
    ''' </summary>
    Private Shared _asmCache As New Dictionary(Of String, Assembly)
    ''' <summary>
    ''' Values are pixel sizes. The aliases share those values, so a Select Case on Small or Medium
    ''' matches ImageSize16 or ImageSize32.
    ''' </summary>
    Public Enum ImageSize
        ImageSize10 = 10
        ImageSize16 = 16
        ImageSize24 = 24
        ImageSize32 = 32
        ImageSize48 = 48
        ImageSize64 = 64
        ' The names the callers use.
        Small = 16
        Small16 = 16
        Size16 = 16
        Size_16 = 16
        Size16x16 = 16
        Medium = 32
        Size48 = 48
    End Enum

    Public Shared Function GetImage(ByVal path As String, ByVal size As ImageSize) As Image
        If Trim(path) = "" Then Return Nothing
        Try
            ' The rooted check comes before the colon split, so a drive path such as C:\... is
            ' never read as a prefix. Any exception from the check is ignored and the reference is
            ' handled as a prefixed name.
            If IO.Path.IsPathRooted(path) Then Return GetSystemImage(path)
        Catch ex As Exception
        End Try

        If path.Contains(":") Then
            Dim pts = Split(path, ":", 2)
            ' Any prefix other than "system" goes to the single-argument overload and the
            ' requested size is dropped, e.g. "plugin:A.B.C".
            If pts(0) <> "system" Then Return GetImage(path)
            path = pts(1)
        End If
        Return GetSystemImage(path, size)
    End Function
    Public Shared Function GetImage(ByVal path As String) As Image

        If Trim(path) = "" Then Return Nothing
        Try
            If IO.Path.IsPathRooted(path) Then Return GetSystemImage(path)
        Catch ex As Exception
        End Try
        Dim key As String
        If path.Contains(":") Then
            Dim pts = Split(path, ":", 2)
            path = pts(1)
            key = pts(0)
        Else
            key = "system"
        End If

        ' A reference with no colon counts as a system image. An unknown prefix throws.
        Select Case key
            Case "system"
                Return GetSystemImage(path)
            Case "plugin"
                Return GetPluginImage(path)
            Case "file"
                Return GetCustomImage(path)
            Case Else
                Throw New NotImplementedException
        End Select
    End Function

    Private Shared Function LoadImage(ByVal path As String) As Image
        ' Copying the bitmap and then disposing the original lets the file be released once
        ' loading ends.
        Using fileImage As New Bitmap(path)
            Return New Bitmap(fileImage)
        End Using
    End Function

    Public Shared Function GetCustomImage(ByVal path As String) As Image
        If IO.Path.IsPathRooted(path) Then
            Return LoadImage(path)
        Else
            ' A relative path is resolved under the shared Images folder inside the 32-bit common
            ' program files folder.
            Return LoadImage(IO.Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.CommonProgramFilesX86), "WeldaVan Shared\XML API\Images", path))
        End If
    End Function

    Public Shared Function GetPluginImage(ByVal path As String) As Image
        Dim name = path
        ' Splits on the last two dots. For example, "MyPlugin.Resources.Icon" gives property
        ' "Icon", resource "Resources" and assembly "MyPlugin", so the lookup base name is
        ' "MyPlugin.Resources".
        Dim propstart = path.LastIndexOf(".")
        If propstart = -1 Then Throw New FormatException("Invalid custom resource format: " & path)
        Dim propertyName = path.Substring(propstart + 1)
        Dim resourceNameStart = path.LastIndexOf(".", propstart - 1)
        If resourceNameStart = -1 Then Throw New FormatException("Invalid custom resource format: " & path)
        Dim resourceName = path.Substring(resourceNameStart + 1, propstart - resourceNameStart - 1)
        name = path.Substring(0, resourceNameStart)
        Dim asm As Assembly
        If _asmCache.ContainsKey(name) Then
            asm = _asmCache(name)
        Else
            ' Only assemblies already loaded in the current domain are searched, and their simple
            ' names are compared without regard to case.
            asm = AppDomain.CurrentDomain.GetAssemblies.FirstOrDefault(Function(x) x.GetName.Name.Equals(name, StringComparison.InvariantCultureIgnoreCase))
            If asm IsNot Nothing Then
                _asmCache.Add(name, asm)
            End If
        End If
        If asm Is Nothing Then Throw New ArgumentException("Assembly " & name & " not found")
        Dim rm As New System.Resources.ResourceManager(name & "." & resourceName, asm)
        Return rm.GetObject(propertyName)
    End Function

    ''' <summary>
    ''' Takes the size from the name of the parent folder. For example, "C:\x\Dev
    ''' Images\icons\16\a.png" sets size to "16" and returns "icons\a.png".
    ''' </summary>
    Public Shared Function ProcessSystemImagePath(ByVal path As String, ByRef size As String) As String
        Dim dir = IO.Path.GetDirectoryName(path)
        size = IO.Path.GetFileName(dir)
        If IO.Path.IsPathRooted(dir) Then dir = dir.Replace("/"c, "\"c) : dir = dir.Substring(dir.IndexOf("Dev Images\", StringComparison.InvariantCultureIgnoreCase) + "Dev Images\".Length)
        Return IO.Path.Combine(IO.Path.GetDirectoryName(dir), IO.Path.GetFileName(path))
    End Function

    Public Shared Function GetSystemImage(ByVal path As String) As Image
        Dim size = ""
        ' Int32.Parse throws if the parent folder name is not a number.
        Return GetSystemImage(ProcessSystemImagePath(path, size), Int32.Parse(size))
    End Function

    Public Shared Function GetSystemImage(ByVal path As String, ByVal size As ImageSize) As Image
        ' For example, "icons\a.png" with size 16 becomes "icons\16\a.png". The next two lines
        ' turn it into "icons_16_a_png".
        path = IO.Path.GetDirectoryName(path) & "\" & CInt(size).ToString & "\" & IO.Path.GetFileName(path)
        ' A leading digit gets an underscore in front of it, so the name matches resource names
        ' that start with an underscore.
        If Char.IsNumber(path(0)) Then path = "_" & path
        path = Regex.Replace(path, "[^A-Za-z0-9]+", "_").ToLower
        Select Case size
            Case ImageSize.ImageSize10
                Return MIBELOR10.ResourceManager.GetObject(path)
            Case ImageSize.ImageSize16
                Return MIBELOR16.ResourceManager.GetObject(path)
            Case ImageSize.ImageSize24
                Return MIBELOR24.ResourceManager.GetObject(path)
            Case ImageSize.ImageSize32
                Return MIBELOR32.ResourceManager.GetObject(path)
            Case ImageSize.ImageSize48
                Return MIBELOR48.ResourceManager.GetObject(path)
            Case ImageSize.ImageSize64
                Return MIBELOR64.ResourceManager.GetObject(path)
            Case Else
                Throw New NotImplementedException("Image size " & size.ToString & " not implemented")
        End Select
    End Function
End Class
