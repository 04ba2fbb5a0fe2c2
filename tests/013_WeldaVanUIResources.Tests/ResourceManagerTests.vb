' Checks how ResourceManager.GetImage turns its path forms into bitmaps of the asked size: system:
' and unprefixed paths with a size, a size folder inside the path, a plugin resource name and a
' file: path. It also checks which bad inputs give Nothing and which throw. Further tests cover
' ProcessSystemImagePath's split of a size folder, a bitmap behind each image property of each
' generated image class, and PSCRM32 reaching MIBELOR32's members. The tests share no state; the
' file test deletes its own temp file.
Imports System.IO
Imports WeldaVan.UI.Resources
Imports WeldaVan.UI.Resources.PSCRM32

' Backslash paths need MONO_IOMAP=all on Mono (as .ci/run sets it).
Public Class ResourceManagerTests

    <Fact>
    Public Sub GetImage_SystemPathAndSize_GivesTheSizedImage()
        Dim img = ResourceManager.GetImage("system:Icons\General\Search\Search.png", 16)
        Assert.NotNull(img)
        ' Width is checked because the size argument picks which variant of the image comes back.
        Assert.Equal(16, img.Width)
    End Sub

    <Fact>
    Public Sub GetImage_OtherPathForms_GiveImages()
        ' Unprefixed with a size, a caller's size name, the size folder in the path, a plugin resource.
        Assert.Equal(48, ResourceManager.GetImage("Icons\General\Search\Search.png", ResourceManager.ImageSize.Size48).Width)
        Assert.Equal(32, ResourceManager.GetImage("system:Icons\General\Search\Search.png", ResourceManager.ImageSize.Medium).Width)
        ' No size argument is given here, so the "16" folder inside the path decides the width.
        Assert.Equal(16, ResourceManager.GetImage("system:Icons\General\Search\16\Search.png").Width)
        Assert.Equal(16, ResourceManager.GetImage("plugin:WeldaVan.UI.Resources.PSCRM16.icons_general_search_16_search_png").Width)
    End Sub

    <Fact>
    Public Sub GetImage_FilePrefix_LoadsTheFile()
        Dim file = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString("N") & ".png")
        ' An embedded bitmap is written to a temp file with a Guid name, so file: has a real PNG
        ' to load and parallel runs don't collide.
        PSCRM16.icons_general_search_16_search_png.Save(file, Imaging.ImageFormat.Png)
        Try
            Assert.Equal(16, ResourceManager.GetImage("file:" & file).Width)
        Finally
            ' The delete runs in Finally, so the temp file is removed even when the assertion
            ' fails.
            IO.File.Delete(file)
        End Try
    End Sub

    <Fact>
    Public Sub GetImage_BadInput_FollowsTheRules()
        ' A blank path and a system path with no image behind it both give Nothing; the remaining
        ' inputs throw, each with its own exception type.
        Assert.Null(ResourceManager.GetImage("  ", 16))
        Assert.Null(ResourceManager.GetImage("system:Icons\No\Such\Such.png", 16))
        Assert.Throws(Of NotImplementedException)(Function() ResourceManager.GetImage("web:x.png"))
        ' Casting 20 gives an ImageSize value that GetImage rejects with NotImplementedException
        ' rather than returning an image.
        Assert.Throws(Of NotImplementedException)(Function() ResourceManager.GetImage("Icons\General\Search\Search.png", CType(20, ResourceManager.ImageSize)))
        ' A plugin name without dots gives FormatException, while a dotted name that resolves to
        ' no assembly gives ArgumentException.
        Assert.Throws(Of FormatException)(Function() ResourceManager.GetImage("plugin:NoDots"))
        Assert.Throws(Of ArgumentException)(Function() ResourceManager.GetImage("plugin:No.Such.Assembly.Res.Name"))
    End Sub

    <Fact>
    Public Sub ProcessSystemImagePath_TakesTheParentFolderAsSize()
        Dim size = ""
        ' size is filled in through the ByRef argument, so "Icons\General\Search\24\Search.png"
        ' gives "24" and the path without that folder. Path.Combine builds the expected separators
        ' for the platform.
        Dim result = ResourceManager.ProcessSystemImagePath("Icons\General\Search\24\Search.png", size)
        Assert.Equal("24", size)
        Assert.Equal(Path.Combine("Icons", "General", "Search", "Search.png"), result)
    End Sub

    <Fact>
    Public Sub EveryImageClass_GivesAnImageForEachKeyItReads()
        ' Image classes are found by reflection as every type with a ResourceManager property
        ' except ResourceManager itself. The count of 9 makes an added or removed class fail the
        ' test.
        Dim classes = GetType(ResourceManager).Assembly.GetTypes().Where(Function(t) t.GetProperty("ResourceManager") IsNot Nothing AndAlso t IsNot GetType(ResourceManager)).ToList()
        Assert.Equal(9, classes.Count)
        For Each t In classes
            For Each p In t.GetProperties().Where(Function(x) x.PropertyType Is GetType(Bitmap))
                ' GetValue(Nothing) reads each shared Bitmap property; the message names class and
                ' property so the failing one is clear.
                Assert.True(p.GetValue(Nothing) IsNot Nothing, t.Name & "." & p.Name)
            Next
        Next
    End Sub

    <Fact>
    Public Sub OldNames_ReachTheSameImages()
        ' The callers import PSCRM32 and read MIBELOR32's members through it.
        Assert.NotNull(icons_general_export_32_export_excel_png)
        ' Same asserts one instance, so the old PSCRM32 name reads exactly MIBELOR32's resources.
        Assert.Same(MIBELOR32.ResourceManager, PSCRM32.ResourceManager)
    End Sub
End Class
