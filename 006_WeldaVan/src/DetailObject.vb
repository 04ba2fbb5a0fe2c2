' Wraps an internal DataWindow object for detail-style editing: duplicating a row and adding a
' record go straight to that object. The key-column names of each subclass are worked out once,
' from its column controls, and then cached for all instances.
Imports System.Collections.Concurrent

''' <summary>
''' Classes that represent a DataWindow use this abstract class
''' </summary>
Public MustInherit Class DetailObject
    Inherits UpdateObject


#Region " Constructors "

    Public Sub New(ByVal appObject As WeldaVan.App)
        MyBase.New(appObject)
    End Sub

    Public Sub New(ByVal appObject As WeldaVan.App, ByVal loadInternal As Boolean)
        MyBase.New(appObject, loadInternal)
    End Sub

#End Region

#Region " Find Duplicate Data "

    Public Overridable Function Duplicate(row As Integer) As Integer
        Return GetInternalObject().duplicate(row)
    End Function

#End Region

#Region " Add Data "

    Public Overridable Function NewRecord() As Integer
        Return GetInternalObject().newrecord()
    End Function

#End Region

#Region "Primary Keys"

    ''' <summary>
    ''' Shared by every instance and keyed by the short class name, so all instances of one subclass
    ''' reuse the first list built.
    ''' </summary>
    Private Shared _primaryKeysColumns As New ConcurrentDictionary(Of String, List(Of String))()

    Public Function GetPrimaryKeyColumns() As List(Of String)
        ' The same stored List is handed to every caller, so changing it changes it for all
        ' instances of that subclass.
        Return _primaryKeysColumns.GetOrAdd(Me.GetType().Name, Function([key])
                                                                   Dim columns As New List(Of String)()
                                                                   For Each ctrl As KeyValuePair(Of String, DataWindow.BaseDataWindowChild) In GetControlObjects(DataWindow.ControlType.Column)
                                                                       ' Each column control is cast to DWColumn, and its
                                                                       ' Key flag decides whether its name is added.
                                                                       If (CType(ctrl.Value, DataWindow.DWColumn).Key = True) Then
                                                                           columns.Add(ctrl.Key)
                                                                       End If
                                                                   Next
                                                                   Return columns
                                                               End Function
            )
    End Function

#End Region

End Class
