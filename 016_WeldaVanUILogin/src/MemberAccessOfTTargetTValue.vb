Imports System.Linq.Expressions
Imports System.Reflection

''' <summary>
''' Get and set access to one field or property of a target object (or of a static member, when the
''' target is Nothing). The animations read a member's current value and write each step through it.
''' </summary>
Public Class MemberAccess(Of TTarget, TValue)

    Private _target As Object
    Private _get As Func(Of TTarget, TValue)
    Private _set As Action(Of TTarget, TValue)

    Sub New(target As Object, field As FieldInfo)
        Me.New(target, CType(field, MemberInfo))
    End Sub

    Sub New(target As Object, [property] As PropertyInfo)
        Me.New(target, CType([property], MemberInfo))
    End Sub

    Sub New(target As Object, member As MemberInfo)
        Bind(target, member)
    End Sub

    Sub New(target As Object, member As String)
        Bind(target, FindMember(target, member, BindingFlags.Public Or BindingFlags.Instance Or BindingFlags.Static))
    End Sub

    Sub New(target As Object, member As String, binding As BindingFlags)
        Bind(target, FindMember(target, member, binding))
    End Sub

    Sub New(target As Object, [get] As Func(Of TTarget, TValue), [set] As Action(Of TTarget, TValue))
        _target = target
        _get = [get]
        _set = [set]
    End Sub

    ''' <summary>The lambda's parameter is the target: the member is read on a Nothing target (static members).</summary>
    Sub New(expression As Expression(Of Func(Of TTarget, TValue)))
        Bind(Nothing, GetMemberExpression(expression.Body).Member)
    End Sub

    ''' <summary>The target is whatever the expression reads the member from, e.g. Function() form.Width binds Width of form.</summary>
    Sub New(expression As Expression(Of Func(Of TValue)))
        Dim memberExpression = GetMemberExpression(expression.Body)
        Dim target As Object = Nothing
        If memberExpression.Expression IsNot Nothing Then
            target = Expression.Lambda(memberExpression.Expression).Compile().DynamicInvoke()
        End If
        Bind(target, memberExpression.Member)
    End Sub

    Public Function [Get]() As TValue
        Return _get(CType(_target, TTarget))
    End Function

    Public Sub [Set](value As TValue)
        _set(CType(_target, TTarget), value)
    End Sub

    Private Shared Function GetMemberExpression(body As Expression) As MemberExpression
        ' A value type member is boxed by a Convert node around the member access.
        While body.NodeType = ExpressionType.Convert OrElse body.NodeType = ExpressionType.ConvertChecked
            body = CType(body, UnaryExpression).Operand
        End While
        If TypeOf body IsNot MemberExpression Then Throw New ArgumentException("The expression must read a field or property.")
        Return CType(body, MemberExpression)
    End Function

    Private Shared Function FindMember(target As Object, name As String, binding As BindingFlags) As MemberInfo
        Dim type = If(target Is Nothing, GetType(TTarget), target.GetType())
        Dim found = type.GetMember(name, MemberTypes.Field Or MemberTypes.Property, binding)
        If found.Length = 0 Then Throw New MissingMemberException(type.FullName, name)
        Return found(0)
    End Function

    Private Sub Bind(target As Object, member As MemberInfo)
        _target = target
        If TypeOf member Is FieldInfo Then
            Dim field = CType(member, FieldInfo)
            _get = Function(o) CType(field.GetValue(o), TValue)
            _set = Sub(o, v) field.SetValue(o, ConvertTo(v, field.FieldType))
        ElseIf TypeOf member Is PropertyInfo Then
            Dim prop = CType(member, PropertyInfo)
            _get = Function(o) CType(prop.GetValue(o), TValue)
            _set = Sub(o, v) prop.SetValue(o, ConvertTo(v, prop.PropertyType))
        Else
            Throw New ArgumentException("Only fields and properties can be bound.", NameOf(member))
        End If
    End Sub

    ''' <summary>Tweened values come as Double: they are converted to the member's type (e.g. Integer for Left).</summary>
    Private Shared Function ConvertTo(value As Object, type As Type) As Object
        If value Is Nothing OrElse type.IsInstanceOfType(value) OrElse TypeOf value IsNot IConvertible Then Return value
        Return Convert.ChangeType(value, type)
    End Function
End Class
