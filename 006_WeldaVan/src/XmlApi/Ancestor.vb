' Holds the ancestor hierarchy of one object as a DataTable and answers lookups by object type.
' Load(detailName, objectId) runs the hierarchy query and passes the result to Load(DataTable),
' which makes every column nullable and writable and caches the table's XML schema once for all
' instances. GetAncestorValue reads the first row of a type, and SetAncestorObjectId updates or
' appends one. SetAncestorObjectId dereferences the table directly, so a Load must come first.
Option Explicit On


Imports WeldaVan.XmlApi


Namespace XmlApi

    ''' <summary>
    ''' ClassInterfaceType.None keeps COM from generating a class interface for this class.
    ''' </summary>
    <System.Runtime.InteropServices.Guid(Ancestor.ClassId), _
     System.Runtime.InteropServices.ClassInterface(System.Runtime.InteropServices.ClassInterfaceType.None)> Public Class Ancestor
        Inherits BaseObject

#Region "COM GUIDs"
        ' These  GUIDs provide the COM identity for this class 
        ' and its COM interfaces. If you change them, existing 
        ' clients will no longer be able to access the class.
        Public Const ClassId As String = "e1166dc5-076f-4772-9c03-8f100eabafda"
        Public Const InterfaceId As String = "f638a038-c6e1-4b02-bc61-0be25c31f50b"
        Public Const EventsId As String = "27834848-13e5-4c17-b704-917b92a2e7fd"
#End Region

        ''' <summary>
        ''' Stays Nothing until a Load call assigns it.
        ''' </summary>
        Protected _ancestorDataTable As System.Data.DataTable
        ''' <summary>
        ''' Shared, so the first table with columns fixes the schema for every instance, and later
        ''' loads do not replace it.
        ''' </summary>
        Protected Shared _ancestorXmlSchema() As Byte

        Const LOG_SECTION As String = "weldavan.xmlapi.ancestor"


        ' *****************************************************
        '   Construction and setup
        ' *****************************************************
        Public Sub New()
            MyBase.New(App.SharedInstance)
        End Sub
        Public Sub New(appObject As App)
            MyBase.New(appObject)
        End Sub
        ''' <summary>
        ''' Returns no internal object, because this class works on its own DataTable.
        ''' </summary>
        Protected Overrides Function GetNewInternalObject() As Object
            Return Nothing
        End Function




        ' *****************************************************
        '   Retrieve ancestor details for the specified objects
        ' *****************************************************

        Public Function Load(detailName As String, objectId As String) As Integer
            ' The parameters fill the four placeholders in order: detailName, objectId, 0,
            ' detailName. Using closes the reader even if loading throws.
            Using reader As System.Data.IDataReader = Me.AppObject.GetConnectionFactory.GetConnectionManager.ExecuteReader(GetNewAncestorReportSql(), New Object() {detailName, objectId, 0, detailName})

                Dim ancestorDataTable As System.Data.DataTable
                ancestorDataTable = New System.Data.DataTable("ancestor")

                ' Load the result set into the DataTable.
                ancestorDataTable.Load(reader)

                ' Routes through the DataTable overload, so tables loaded here and tables supplied
                ' by callers get the same preparation.
                Return Load(ancestorDataTable)
            End Using

        End Function


        <System.Runtime.InteropServices.ComVisible(False)>
        Public Function Load(dataTable As DataTable) As Integer
            _ancestorDataTable = dataTable
            ' Makes Select string matches case-insensitive, so a lookup for "Company" finds a row
            ' stored as "company".
            _ancestorDataTable.CaseSensitive = False

            ' Make it so all columns can hold nulls
            For i As Integer = 0 To _ancestorDataTable.Columns.Count - 1
                ' This is needed so SetAncestorObjectId can add rows that fill only two columns
                ' and edit columns the reader marked read-only.
                _ancestorDataTable.Columns(i).AllowDBNull = True
                _ancestorDataTable.Columns(i).ReadOnly = False
            Next

            ' Cache the Schema
            If _ancestorXmlSchema Is Nothing AndAlso _ancestorDataTable.Columns.Count > 0 Then
                Dim strm As New System.IO.MemoryStream()
                _ancestorDataTable.WriteXmlSchema(strm)
                _ancestorXmlSchema = strm.ToArray()
            End If

            Return _ancestorDataTable.Rows.Count

        End Function

        Private Function GetNewAncestorReportSql() As String
            ' The join matches hierarchy rows of type 'campaignactivity' against system_object
            ' under 'campaignac', then fetches the icon through the object's explorer picture.
            Return "  
    SELECT h.objecttype, h.objectid, opco, sequence, title1, desc1, title2, desc2, title3, desc3, title4, desc4, system_image.icon1616 
    FROM dba.system_getobjecthierarchy(?,?,?,?) h 
    join dba.system_object on (if h.objecttype = 'campaignactivity' then 'campaignac' else h.objecttype endif) = system_object.objecttype join dba.system_image on system_object.explorerpicture = system_image.imageindex"
        End Function

        <System.Runtime.InteropServices.ComVisible(False)>
        Public Function GetDataTable() As DataTable
            ' Returns the live table, so edits made by the caller are seen by the lookups here.
            Return _ancestorDataTable
        End Function


        ' *****************************************************
        '   Exposed Methods in Ancestor Class
        ' *****************************************************

        Function GetAncestorObjectIdByObjectType(objectType As String) As String
            ' For example, "company" returns the objectid of the first row whose objecttype is
            ' company.
            Return GetAncestorValue(objectType, "objectid")
        End Function

        Function GetAncestorValue(objectType As String, field As String) As String
            Dim rows() As DataRow
            If _ancestorDataTable Is Nothing Then
                Return ""
            End If
            If _ancestorDataTable.Rows.Count < 1 Then
                Return ""
            End If
            ' Quotes are doubled so the filter parses; "o'x" becomes objecttype='o''x'. Only the
            ' first match is used.
            rows = _ancestorDataTable.Select("objecttype='" & Replace(objectType, "'", "''") & "'")
            ' No table, no rows, no match and a null field all give "", so callers cannot tell
            ' these cases apart.
            If rows.Count < 1 OrElse rows(0).IsNull(field) Then
                Return ""
            End If

            ' CStr turns non-string values, such as numbers, into text.
            Return CStr(rows(0)(field))
        End Function

        Function SetAncestorObjectId(objectType As String, objectId As String) As Object
            Me.AppObject.GetLogger.WriteLine("Set Ancestor Object ID: " & objectType & " - " & objectId, LOG_SECTION)

            Dim row As DataRow
            Dim rows() As DataRow
            rows = _ancestorDataTable.Select("objecttype='" & Replace(objectType, "'", "''") & "'")
            If rows.Count < 1 Then
                Me.AppObject.GetLogger.WriteLine("Inserting Row", LOG_SECTION)
                ' Rows.Add() with no values leaves every other column null, which Load allowed.
                row = _ancestorDataTable.Rows.Add()
                ' The type is stored in lower case, and lookups match it regardless of case.
                row.SetField("objecttype", LCase(objectType))
            Else
                row = rows(0)
            End If

            Me.AppObject.GetLogger.WriteLine("Setting Object ID", LOG_SECTION)
            row.SetField("objectid", objectId)

            ' Returns 1 on every path that completes.
            Return 1
        End Function

        <System.Runtime.InteropServices.ComVisible(False)>
        Public Shared Function GetXmlSchema() As Byte()
            Return _ancestorXmlSchema
        End Function
    End Class

End Namespace
