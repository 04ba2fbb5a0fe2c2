' Fixes the generic base's value type to Object and forwards each of eight constructors, one per
' way of identifying a member, straight to it.
Imports System.Linq.Expressions
Imports System.Reflection
Imports System.Collections.Concurrent

''' <summary>
''' Non-generic form that fixes the value type to Object. Every constructor passes its arguments
''' through to the base unchanged.
''' </summary>
Public Class MemberAccess
    Inherits MemberAccess(Of Object)

    Sub New(target As Object, field As FieldInfo)
        MyBase.New(target, field)
    End Sub

    Sub New(target As Object, [property] As PropertyInfo)
        MyBase.New(target, [property])
    End Sub

    ''' <summary>
    ''' Overloads are chosen by the argument's static type, so a FieldInfo or PropertyInfo held in a
    ''' MemberInfo variable comes here, not to the more specific overloads above.
    ''' </summary>
    Sub New(target As Object, member As MemberInfo)
        MyBase.New(target, member)
    End Sub

    Sub New(target As Object, member As String)
        MyBase.New(target, member)
    End Sub

    Sub New(target As Object, member As String, binding As BindingFlags)
        MyBase.New(target, member, binding)
    End Sub

    Sub New(target As Object, [get] As Func(Of Object, Object), [set] As Action(Of Object, Object))
        MyBase.New(target, [get], [set])
    End Sub

    Sub New(expression As Expression(Of Func(Of Object, Object)))
        MyBase.New(expression)
    End Sub

    ''' <summary>
    ''' This expression has no parameter, unlike the one above, so any object it reads must be
    ''' captured inside the lambda.
    ''' </summary>
    Sub New(expression As Expression(Of Func(Of Object)))
        MyBase.New(expression)
    End Sub

End Class
