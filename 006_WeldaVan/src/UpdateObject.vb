''' <summary>
''' Base for objects that load a record by key, edit its fields and save. The LoadFromArray
''' overloads unpack a Load argument array by position into typed keys.
''' </summary>
Public MustInherit Class UpdateObject
    Inherits DataObject

    ''' <summary>
    ''' Use this construct when there is only one key needed to perform a Load, and it is of the given type.
    ''' </summary>
    ''' <typeparam name="TKeyColumn">This is the data type of the only key needed to Load.</typeparam>
    ''' <param name="loadFunc">This is a function signature that takes in the expected key type.</param>
    ''' <param name="arguments">This is the array of arguments.</param>
    ''' <returns>The result of the load function.</returns>
    Public Shared Function LoadFromArray(Of TKeyColumn)(
            ByVal arguments As Object(),
            ByVal loadFunc As Func(Of TKeyColumn, Integer)
        ) As Integer

        ' Elements beyond the ones needed are ignored. For example, LoadFromArray(Of Integer)(New
        ' Object() {5, "x"}, f) calls f(5) and never reads "x".
        If arguments Is Nothing Then
            Throw New ArgumentNullException("arguments")
        End If
        If arguments.Length < 1 Then
            Throw New ArgumentException("arguments should contain at least one element.", "arguments")
        End If

        Dim TKeyColumn_VALUE As TKeyColumn
        ' Only the conversion is inside the Try. An exception from loadFunc itself reaches the
        ' caller unwrapped, not as ArgumentException.
        Try
            TKeyColumn_VALUE = CType(arguments(0), TKeyColumn)
        Catch ex As Exception
            Throw New ArgumentException("The element given in arguments was not of the correct type.", "arguments", ex)
        End Try

        ' loadFunc is not checked. A Nothing delegate fails here with NullReferenceException.
        Return loadFunc.Invoke(TKeyColumn_VALUE)

    End Function

    ''' <summary>
    ''' Use this construct when there are two keys needed to perform a Load, and they are of the given types.
    ''' </summary>
    ''' <typeparam name="TKeyColumn1">This is the data type of the first key.</typeparam>
    ''' <typeparam name="TKeyColumn2">This is the data type of the second key.</typeparam>
    ''' <param name="loadFunc">This is a function signature that takes in the expected key types.</param>
    ''' <param name="arguments">This is the array of arguments.</param>
    ''' <returns>The result of the load function.</returns>
    Public Shared Function LoadFromArray(Of TKeyColumn1, TKeyColumn2)(
            ByVal arguments As Object(),
            ByVal loadFunc As Func(Of TKeyColumn1, TKeyColumn2, Integer)
        ) As Integer

        ' Keys are taken by position, so the array order must match the loadFunc parameter order.
        ' For example, {7, "A"} with (Of Integer, String) calls loadFunc(7, "A").
        If arguments Is Nothing Then
            Throw New ArgumentNullException("arguments")
        End If
        If arguments.Length < 2 Then
            Throw New ArgumentException("arguments should contain at least two elements.", "arguments")
        End If

        Dim TKeyColumn1_VALUE As TKeyColumn1
        Dim TKeyColumn2_VALUE As TKeyColumn2
        ' Conversions run in order and stop at the first failure. The ArgumentException does not
        ' say which element failed; only the inner exception does.
        Try
            TKeyColumn1_VALUE = CType(arguments(0), TKeyColumn1)
            TKeyColumn2_VALUE = CType(arguments(1), TKeyColumn2)
        Catch ex As Exception
            Throw New ArgumentException("The elements given in arguments was not of the correct type.", "arguments", ex)
        End Try

        Return loadFunc.Invoke(TKeyColumn1_VALUE, TKeyColumn2_VALUE)

    End Function

    ''' <summary>
    ''' Use this construct when there are three keys needed to perform a Load, and they are of the given types.
    ''' </summary>
    ''' <typeparam name="TKeyColumn1">This is the data type of the first key.</typeparam>
    ''' <typeparam name="TKeyColumn2">This is the data type of the second key.</typeparam>
    ''' <typeparam name="TKeyColumn3">This is the data type of the third key.</typeparam>
    ''' <param name="loadFunc">This is a function signature that takes in the expected key types.</param>
    ''' <param name="arguments">This is the array of arguments.</param>
    ''' <returns>The result of the load function.</returns>
    Public Shared Function LoadFromArray(Of TKeyColumn1, TKeyColumn2, TKeyColumn3)(
           ByVal arguments As Object(),
           ByVal loadFunc As Func(Of TKeyColumn1, TKeyColumn2, TKeyColumn3, Integer)
        ) As Integer

        ' Same rules as the two-key overload, with arguments(2) as the third key.
        If arguments Is Nothing Then
            Throw New ArgumentNullException("arguments")
        End If
        If arguments.Length < 3 Then
            Throw New ArgumentException("arguments should contain at least three elements.", "arguments")
        End If

        Dim TKeyColumn1_VALUE As TKeyColumn1
        Dim TKeyColumn2_VALUE As TKeyColumn2
        Dim TKeyColumn3_VALUE As TKeyColumn3
        Try
            TKeyColumn1_VALUE = CType(arguments(0), TKeyColumn1)
            TKeyColumn2_VALUE = CType(arguments(1), TKeyColumn2)
            TKeyColumn3_VALUE = CType(arguments(2), TKeyColumn3)
        Catch ex As Exception
            Throw New ArgumentException("The elements given in arguments was not of the correct type.", "arguments", ex)
        End Try

        Return loadFunc.Invoke(TKeyColumn1_VALUE, TKeyColumn2_VALUE, TKeyColumn3_VALUE)

    End Function

    ''' <summary>
    ''' Use this construct when there are four keys needed to perform a Load, and they are of the given types.
    ''' </summary>
    ''' <typeparam name="TKeyColumn1">This is the data type of the first key.</typeparam>
    ''' <typeparam name="TKeyColumn2">This is the data type of the second key.</typeparam>
    ''' <typeparam name="TKeyColumn3">This is the data type of the third key.</typeparam>
    ''' <typeparam name="TKeyColumn4">This is the data type of the fourth key.</typeparam>
    ''' <param name="loadFunc">This is a function signature that takes in the expected key types.</param>
    ''' <param name="arguments">This is the array of arguments.</param>
    ''' <returns>The result of the load function.</returns>
    Public Shared Function LoadFromArray(Of TKeyColumn1, TKeyColumn2, TKeyColumn3, TKeyColumn4)(
           ByVal arguments As Object(),
           ByVal loadFunc As Func(Of TKeyColumn1, TKeyColumn2, TKeyColumn3, TKeyColumn4, Integer)
        ) As Integer

        ' Same rules again, with arguments(3) as the fourth key, and at least four elements are
        ' required.
        If arguments Is Nothing Then
            Throw New ArgumentNullException("arguments")
        End If
        If arguments.Length < 4 Then
            Throw New ArgumentException("arguments should contain at least four elements.", "arguments")
        End If

        Dim TKeyColumn1_VALUE As TKeyColumn1
        Dim TKeyColumn2_VALUE As TKeyColumn2
        Dim TKeyColumn3_VALUE As TKeyColumn3
        Dim TKeyColumn4_VALUE As TKeyColumn4
        Try
            TKeyColumn1_VALUE = CType(arguments(0), TKeyColumn1)
            TKeyColumn2_VALUE = CType(arguments(1), TKeyColumn2)
            TKeyColumn3_VALUE = CType(arguments(2), TKeyColumn3)
            TKeyColumn4_VALUE = CType(arguments(3), TKeyColumn4)
        Catch ex As Exception
            Throw New ArgumentException("The elements given in arguments was not of the correct type.", "arguments", ex)
        End Try

        Return loadFunc.Invoke(TKeyColumn1_VALUE, TKeyColumn2_VALUE, TKeyColumn3_VALUE, TKeyColumn4_VALUE)

    End Function

    ''' <summary>
    ''' This implements the Load function given an array of arguments.
    ''' </summary>
    ''' <param name="arguments"></param>
    ''' <returns>The return value of the corresponding Load function (see the class registration for this).</returns>
    Public MustOverride Function Load(ByVal arguments As Object()) As Integer

    Public Sub New(ByVal appObject As App)
        MyBase.New(appObject)
    End Sub

    Public Sub New(ByVal appObject As App, loadInternal As Boolean)
        MyBase.New(appObject, loadInternal)
    End Sub

    ''' <summary>
    ''' Called by name through Utilities.InvokeMethod with autocommit typed as Boolean, unlike the
    ''' direct engine calls below.
    ''' </summary>
    Public Overridable Function Save(ByVal autocommit As Boolean) As Integer
        Return Utilities.InvokeMethod(Of Boolean)(Me.GetInternalObject, "save", autocommit)
    End Function

    Public Overridable Function SetItem(ByVal row As Integer, ByVal column As String, ByVal value As String) As Integer
        Return GetInternalObject.setitem(row, column, value)
    End Function

    Public Overridable Function SetItemDateTime(ByVal row As Integer, ByVal column As String, ByVal value As Date) As Integer
        Return GetInternalObject.setitemdatetime(row, column, value)
    End Function

    Public Overridable Function SetItemNumber(ByVal row As Integer, ByVal column As String, ByVal value As Double) As Integer
        Return GetInternalObject.setitemnumber(row, column, value)
    End Function

    <System.Runtime.InteropServices.ComVisible(False)>
    Public Overridable Function SetItemNull(ByVal row As Integer, ByVal column As String) As Integer
        Return GetInternalObject.setitemnull(row, column)
    End Function

End Class
