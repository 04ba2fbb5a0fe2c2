' Wraps one division product grouping record from the app's object factory as a DetailObject,
' keyed by division number, group code, opco and prodref. Its cell, XML, duplicate, new-record and
' save members forward unchanged to the base class, and it also exposes SetItemNull, which
' DivisionProductGroup does not. Load sends the four keys to the late-bound factory object, and
' the array form of Load routes back to that typed overload through UpdateObject.LoadFromArray.
Namespace XmlApi
''' <summary>
''' <para>An object that represents a Division Product Grouping.</para>
''' </summary>
Public Class DivisionProductGrouping
    Inherits DetailObject
    Public Sub New()
        ' Without an explicit app object, the wrapper is bound to App.SharedInstance.
        Me.New(App.SharedInstance)
    End Sub
    Public Sub New(appObject As App)
        MyBase.New(appObject)
    End Sub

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
    ''' Overloads hides the base Dispose by signature rather than overriding it; the body just hands
    ''' off to MyBase.Dispose.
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
    ''' Forwarding SetItemNull puts it on this class's public surface alongside the typed setters,
    ''' with the base class's Integer result returned as is.
    ''' </summary>
    Public Overrides Function SetItemNull(row As Integer, column As String) As Integer
        Return MyBase.SetItemNull(row, column)
    End Function

    ''' <summary>
    '''<para>Loads the data in this object into a given DivisionProductGrouping parent object.</para>
    '''<example/>
    ''' </summary>
    Overloads Function Load(divno As Integer, groupCode As String, opco As String, prodref As String) As Integer
        ' The four keys pass to the late-bound load in declaration order, three of them as
        ' strings; because binding happens at run time, a mismatch in count or type shows up only
        ' when this call executes.
        Return Me.GetInternalObject().load(divno, groupCode, opco, prodref)
    End Function

    ''' <remarks>This overload of the <see cref="Load"/> method takes the parent identifier(s) as elements in an array.
    ''' </remarks>
    Public Overrides Function Load(ByVal arguments() As Object) As Integer

        ' Of Integer, String, String, String mirrors (divno, groupCode, opco, prodref), which is
        ' how AddressOf Load picks the four-argument overload instead of this one; adding or
        ' reordering a key means changing both lists together.
        Return UpdateObject.LoadFromArray(Of Integer, String, String, String)(arguments, AddressOf Load)

    End Function

    Protected Overrides Function GetNewInternalObject() As Object
        ' The factory is asked for the grouping object directly, with no minimum-version check
        ' before the call.
        Return Me.AppObject.ObjectFactory.getdivproditemgrouping()
    End Function
End Class
End Namespace
