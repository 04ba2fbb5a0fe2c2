' Carries report-loading settings across COM as plain values. Nothing here reads or checks them,
' so what the caller sets is passed on unchanged.
Imports WeldaVan.UI

<ComClass(LoadReportParameters.ClassId, LoadReportParameters.InterfaceId, LoadReportParameters.EventsId)>
Public Class LoadReportParameters

#Region "COM GUIDs"
    Public Const ClassId As String = "b180408a-92c5-4217-b1d9-0caa092bfb9d"
    Public Const InterfaceId As String = "cc629b33-9821-4d84-84b6-30a62cac0572"
    Public Const EventsId As String = "eac886a4-61ae-4493-8546-750f70ee61d6"
#End Region

    Public Sub New()
        MyBase.New()
    End Sub

    ''' <summary>
    ''' Nothing until set; no default is supplied, which also holds for the other string values.
    ''' </summary>
    Private _ConnectionName As String
    Public Property ConnectionName As String
        Get
            Return _ConnectionName
        End Get
        Set(ByVal value As String)
            _ConnectionName = value
        End Set
    End Property

    Private _ReportName As String
    Public Property ReportName As String
        Get
            Return _ReportName
        End Get
        Set(ByVal value As String)
            _ReportName = value
        End Set
    End Property

    ''' <summary>
    ''' Unsigned 32-bit, so the value must lie between 0 and 4294967295.
    ''' </summary>
    Private _HandleNumber As UInt32
    Public Property HandleNumber As UInt32
        Get
            Return _HandleNumber
        End Get
        Set(ByVal value As UInt32)
            _HandleNumber = value
        End Set
    End Property

    ''' <summary>
    ''' Holds the caller's array reference without copying it, so later changes to that array are
    ''' seen through Args.
    ''' </summary>
    Private _Args() As Object
    Public Property Args As Object()
        Get
            Return _Args
        End Get
        Set(ByVal value() As Object)
            _Args = value
        End Set
    End Property

    ''' <summary>
    ''' False until set.
    ''' </summary>
    Private _PassArgsToDropDowns As Boolean
    Public Property PassArgsToDropDowns As Boolean
        Get
            Return _PassArgsToDropDowns
        End Get
        Set(ByVal value As Boolean)
            _PassArgsToDropDowns = value
        End Set
    End Property

    Private _WhereClause As String
    Public Property WhereClause As String
        Get
            Return _WhereClause
        End Get
        Set(ByVal value As String)
            _WhereClause = value
        End Set
    End Property

    Private _LibraryList As String
    Public Property LibraryList As String
        Get
            Return _LibraryList
        End Get
        Set(ByVal value As String)
            _LibraryList = value
        End Set
    End Property


    ''' <summary>
    ''' Each Set method only assigns through its matching property and has the same effect as
    ''' setting that property directly.
    ''' </summary>
    Public Sub SetConnectionName(ByVal value As String)
        Me.ConnectionName = value
    End Sub

    Public Sub SetReportName(ByVal value As String)
        Me.ReportName = value
    End Sub

    ''' <summary>
    ''' UInteger is the same type as the property's UInt32.
    ''' </summary>
    Public Sub SetHandleNumber(ByVal value As UInteger)
        Me.HandleNumber = value
    End Sub

    ''' <summary>
    ''' Stores the same array reference the caller passed, as the Args property does.
    ''' </summary>
    Public Sub SetArgs(ByVal value() As Object)
        Me.Args = value
    End Sub

    Public Sub SetPassArgsToDropDowns(ByVal value As Boolean)
        Me.PassArgsToDropDowns = value
    End Sub

    Public Sub SetWhereClause(ByVal value As String)
        Me.WhereClause = value
    End Sub

    Public Sub SetLibraryList(ByVal value As String)
        Me.LibraryList = value
    End Sub
End Class
