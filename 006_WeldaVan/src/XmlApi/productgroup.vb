' Presents product item groups through the DetailObject API, backed by the group object that the
' application's object factory returns. Every data, XML, save and row override forwards straight
' to DetailObject, so behaviour matches the base class and only loading is specific. Load takes
' opco and a group code, and the array form reaches it through LoadFromArray.
Namespace XmlApi

Public Class ProductGroup
    Inherits DetailObject

    Public Sub New()
        MyClass.New(App.SharedInstance)
    End Sub

    Public Sub New(appObject As App)
        MyBase.New(appObject)
    End Sub

    ''' <summary>
    ''' Each override from here to SetItemNumber only calls the same member on DetailObject and adds
    ''' no checks or state of its own.
    ''' </summary>
    Public Overrides Function ClearData() As Integer

        Return MyBase.ClearData()
    End Function

    Public Overrides Function GetItem(row As Integer, column As String) As String

        Return MyBase.GetItem(row, column)
    End Function

    Public Overrides Function GetItemDateTime(row As Integer, column As String) As DateTime

        Return MyBase.GetItemDateTime(row, column)
    End Function

    Public Overrides Function GetItemFormatted(row As Integer, column As String) As String

        Return MyBase.GetItemFormatted(row, column)
    End Function

    Public Overrides Function GetItemNumber(row As Integer, column As String) As Double

        Return MyBase.GetItemNumber(row, column)
    End Function

    Public Overrides Function GetItemUrlEnc(row As Integer, column As String) As String

        Return MyBase.GetItemUrlEnc(row, column)
    End Function

    Public Overrides Function GetXml() As String

        Return MyBase.GetXml()
    End Function

    Public Overrides Function GetXmlDtd() As String

        Return MyBase.GetXmlDtd()
    End Function

    Public Overrides Function RowCount() As Integer

        Return MyBase.RowCount()
    End Function

    Public Overrides Function SetSourceXml(xml As String) As Integer

        Return MyBase.SetSourceXml(xml)
    End Function

    Public Overrides Function SaveAs(filename As String, savetype As Integer, includecolumnheaders As Boolean) As Integer

        Return MyBase.SaveAs(filename, savetype, includecolumnheaders)
    End Function

    ''' <summary>
    ''' Overloads rather than Overrides: this Dispose hides the base one by signature and simply
    ''' calls it.
    ''' </summary>
    Public Overloads Sub Dispose()

        MyBase.Dispose()
    End Sub

    Public Overrides Function Duplicate(row As Integer) As Integer

        Return MyBase.Duplicate(row)
    End Function

    Public Overrides Function NewRecord() As Integer

        Return MyBase.NewRecord()
    End Function

    Public Overrides Function Save(autocommit As Boolean) As Integer

        Return MyBase.Save(autocommit)
    End Function

    Public Overrides Function SetItem(row As Integer, column As String, value As String) As Integer

        Return MyBase.SetItem(row, column, value)
    End Function

    Public Overrides Function SetItemDateTime(row As Integer, column As String, value As DateTime) As Integer

        Return MyBase.SetItemDateTime(row, column, value)
    End Function

    Public Overrides Function SetItemNumber(row As Integer, column As String, value As Double) As Integer

        Return MyBase.SetItemNumber(row, column, value)
    End Function

    ''' <summary>
    ''' The internal load receives GroupCode first and opco second, the reverse of this method's
    ''' parameters; keep that order when changing either side.
    ''' </summary>
    Public Overloads Function Load(opco As String, GroupCode As String) As Integer

        Return CInt(GetInternalObject().load(GroupCode, opco))
    End Function

    ''' <summary>
    ''' LoadFromArray with two String type arguments binds to the two-string overload above, so
    ''' array elements are expected as opco, then group code.
    ''' </summary>
    Public Overrides Function Load(arguments() As object) As Integer

        Return LoadFromArray(Of String, String)(arguments, AddressOf Load)
    End Function

    ''' <summary>
    ''' The backing object comes from the factory's getproditemgroup.
    ''' </summary>
    Protected Overrides Function GetNewInternalObject() As Object
        Return AppObject.ObjectFactory.getproditemgroup()
    End Function
End Class

End Namespace
