' Resolves a schedule ID into a loaded ScheduleItem without the caller knowing which schedule
' extension owns it. The shared GetScheduleItem reads the schedule's stored extension ID from a
' data store. It loads that extension by name through a retrieval engine keyed on the same
' application name as the factory. The extension then builds the item.
Imports WeldaVan.DataWindow
Imports WeldaVan.Extensibility

Public Class ScheduleExtensionFactory
    Inherits ExtensionFactory
    ''' <summary>
    ''' The same key is passed to the base factory and to the retrieval engine, so both look up
    ''' extensions under one name.
    ''' </summary>
    Private Const APPLICATION_NAME As String = "Integration:ScheduleExtension"

#Region "Private Member Variables"

    Private io_extensionsList As List(Of ScheduleExtension)
    Private io_extensionFactory As ExtensionFactory
    Private is_extensionName As String

#End Region


    ''' <summary>
    ''' This is the default (paramaterless) constructor
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub New()
        Me.New(App.SharedInstance)
    End Sub

    ''' <summary>
    ''' This is the paramaterised constructor
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub New(appObject As App)
        MyBase.New(APPLICATION_NAME, appObject)
        io_extensionsList = New List(Of ScheduleExtension)
    End Sub

    Public Shared Function GetScheduleItem(ai_scheduleId As Integer, appObject As App) As ScheduleItem

        ' IDs start at 1, so zero or a negative value is rejected here before any data store is
        ' opened.
        If ai_scheduleId < 1 Then
            Throw New ArgumentException("The schedule ID passed to this function must be greater than 0.  The schedule ID " & ai_scheduleId & " was passed in.")
        End If

        Dim lo_dsSchedule As DataStore
        Dim ll_rowCount As Long
        Dim ls_extension As String
        lo_dsSchedule = New DataStore("d_detail_integration_schedule")

        Try
            ll_rowCount = lo_dsSchedule.Retrieve(ai_scheduleId)

            If ll_rowCount < 1 Then
                Throw New ArgumentException("Schedule ID " & ai_scheduleId & " does not exist.")
            End If

            ' Only the first retrieved row is read, and the extension ID stored there selects
            ' which extension class builds the item.
            ls_extension = lo_dsSchedule.GetItem(1, "int_schedule_extensionid")


            Dim lo_retEngine As New StandardRetrievalEngine(APPLICATION_NAME, appObject)
            Dim lo_extension As ScheduleExtension = lo_retEngine.InitialiseExtension(ls_extension, appObject)

            If lo_extension Is Nothing Then
                Throw New InvalidOperationException("The schedule extension '" & ls_extension & "' failed to load.")
            End If

            ' The integer ID is handed to GetSchedule, which takes a string and converts it back
            ' with CInt.
            Return lo_extension.GetSchedule(ai_scheduleId)

        Finally
            ' This runs on success and after every throw above, so the data store is released even
            ' when the ID is missing or the extension fails to load.
            If lo_dsSchedule IsNot Nothing Then
                lo_dsSchedule.Dispose()
            End If
        End Try
    End Function

End Class
