' Wraps the object from the factory's getcustom. Initialise sets it up from a table and report
' name or from syntax, SetDefaultValue and SetIncrementField adjust its columns, and Load passes
' all its arguments through as strings. The row, XML and save members forward to DetailObject
' unchanged. Unlike the other XmlApi wrappers, the class carries no ComClass attribute or DispIds,
' and Load does not use UpdateObject.LoadFromArray.
Imports System.Runtime.InteropServices

Namespace XmlApi

Public Class CustomDetail
    Inherits DetailObject

#Region "Constructors"
    Public Sub New()
        Me.New(App.SharedInstance)
    End Sub

    Public Sub New(ByVal appObject As App)
        MyBase.New(appObject)
    End Sub
#End Region

#Region "ComClass Methods"
    ''' <summary>
    ''' Plain overrides that only call MyBase. With no ComClass attribute they add no numbered COM
    ''' entries, so each behaves exactly as DetailObject's version does.
    ''' </summary>
    Public Overrides Function ClearData() As Integer
        Return MyBase.ClearData()
    End Function

    Public Overrides Function GetItem(ByVal row As Integer, ByVal column As String) As String
        Return MyBase.GetItem(row, column)
    End Function

    Public Overrides Function GetItemDateTime(ByVal row As Integer, ByVal column As String) As Date
        Return MyBase.GetItemDateTime(row, column)
    End Function

    Public Overrides Function GetItemFormatted(ByVal row As Integer, ByVal column As String) As String
        Return MyBase.GetItemFormatted(row, column)
    End Function

    Public Overrides Function GetItemNumber(ByVal row As Integer, ByVal column As String) As Double
        Return MyBase.GetItemNumber(row, column)
    End Function

    Public Overrides Function GetItemUrlEnc(ByVal row As Integer, ByVal column As String) As String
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

    Public Overrides Function SetSourceXml(ByVal xml As String) As Integer
        Return MyBase.SetSourceXml(xml)
    End Function

    Public Overrides Function SaveAs(ByVal filename As String, ByVal savetype As Integer, ByVal includecolumnheaders As Boolean) As Integer
        Return MyBase.SaveAs(filename, savetype, includecolumnheaders)
    End Function

    ''' <summary>
    ''' Overloads with the base signature hides DetailObject.Dispose instead of overriding it; since
    ''' it only forwards, either reference type ends in the base method.
    ''' </summary>
    Public Overloads Sub Dispose()
        MyBase.Dispose()
    End Sub

    Public Overloads Overrides Function Duplicate(ByVal row As Integer) As Integer
        Return MyBase.Duplicate(row)
    End Function

    Public Overloads Overrides Function NewRecord() As Integer
        Return MyBase.NewRecord()
    End Function

    Public Overloads Overrides Function Save(ByVal autocommit As Boolean) As Integer
        Return MyBase.Save(autocommit)
    End Function

    Public Overloads Overrides Function SetItem(ByVal row As Integer, ByVal column As String, ByVal value As String) As Integer
        Return MyBase.SetItem(row, column, value)
    End Function


    Public Overloads Overrides Function SetItemDateTime(ByVal row As Integer, ByVal column As String, ByVal value As Date) As Integer
        Return MyBase.SetItemDateTime(row, column, value)
    End Function

    Public Overloads Overrides Function SetItemNumber(ByVal row As Integer, ByVal column As String, ByVal value As Double) As Integer
        Return MyBase.SetItemNumber(row, column, value)
    End Function

#End Region
#Region "Methods"
    ''' <summary>
    ''' This method allows the object to be loaded from a collection of arguments.
    ''' </summary>
    ''' <param name="arguments">An array of arguments to be used to load the object.</param>
    ''' <returns>A return code indicating success or failure.</returns>
    <ComVisible(False)>
    Public Overrides Function Load(ByVal arguments() As Object) As Integer
        ' Each argument is converted implicitly to String as it is added; for example, the Integer
        ' 42 becomes "42". A value with no string conversion throws InvalidCastException, and a
        ' null array throws before the loop starts.
        Dim parameters As New List(Of String)
        For Each parameter As Object In arguments
            parameters.Add(parameter)
        Next
        ' All strings go to the internal load in one call as a single String array, so the
        ' internal load sees the argument count; an empty input array passes an empty array.
        Return GetInternalObject.load(parameters.ToArray)
    End Function

    Protected Overrides Function GetNewInternalObject() As Object
        Return AppObject.ObjectFactory.getcustom()
    End Function

    ''' <summary>
    ''' Visible to COM, unlike the syntax overload below. Both overloads return the internal
    ''' initialise result unchanged.
    ''' </summary>
    Public Function Initialise(tableName As String, reportName As String) As Integer
        Return GetInternalObject.initialise(tableName, reportName)
    End Function

    <ComVisible(False)>
    Public Function Initialise(syntax As String) As Integer
        Return GetInternalObject.initialise(syntax)
    End Function

    Public Function SetDefaultValue(ByVal columnName As String, as_defaultValue As String) As Integer
        ' The internal call returns an error text rather than a numeric code.
        Dim errorMessage As Object = GetInternalObject.setdefaultvalue(columnName, as_defaultValue)
        ' Blank, whitespace-only or null text counts as success and gives 1. Any other text is
        ' thrown as an ApplicationException, appended directly after the colon with no space.
        If Trim(errorMessage) = "" Then
            Return 1
        Else
            Throw New ApplicationException("Failed to set default value because it returned the following error:" & errorMessage)
        End If
    End Function

    ''' <summary>
    ''' Returns the internal object's result unchanged, with no check of its own.
    ''' </summary>
    Public Function SetIncrementField(as_incrementField As String) As Integer
        Return GetInternalObject.SetIncrementField(as_incrementField)
    End Function

#End Region
End Class
End Namespace
