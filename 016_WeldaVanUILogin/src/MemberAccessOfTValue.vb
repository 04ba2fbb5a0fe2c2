Imports System.Linq.Expressions
Imports System.Reflection
Imports System.Collections.Concurrent

''' <summary>
''' Provides member binding for properties or fields.
''' </summary>
Public Class MemberAccess(Of TValue)
    Inherits MemberAccess(Of Object, TValue)

    ''' <summary>
    ''' Creates a member binding with an optional target object.
    ''' </summary>
    ''' <param name="target">The target object, or Nothing for static members</param>
    ''' <param name="field">The field to map</param>
    Sub New(target As Object, field As FieldInfo)
        ' The field's type is not checked against TValue here. The arguments go straight to the
        ' base.
        MyBase.New(target, field)
    End Sub

    ''' <summary>
    ''' Creates a member binding with an optional target object.
    ''' </summary>
    ''' <param name="target">The target object, or Nothing for static members</param>
    ''' <param name="property">The property to map</param>
    Sub New(target As Object, [property] As PropertyInfo)
        MyBase.New(target, [property])
    End Sub

    ''' <summary>
    ''' Creates a member binding with an optional target object.
    ''' </summary>
    ''' <param name="target">The target object, or Nothing for static members</param>
    ''' <param name="member">The member (FieldInfo or PropertyInfo) to map</param>
    Sub New(target As Object, member As MemberInfo)
        ' Any MemberInfo compiles here. The FieldInfo and PropertyInfo overloads narrow the type
        ' at compile time instead.
        MyBase.New(target, member)
    End Sub

    ''' <summary>
    ''' Creates a member binding with an optional target object.
    ''' </summary>
    ''' <param name="target">The target object, or Nothing for static members</param>
    ''' <param name="member">The name of the member to map</param>
    Sub New(target As Object, member As String)
        MyBase.New(target, member)
    End Sub

    ''' <summary>
    ''' Creates a member binding with an optional target object.
    ''' </summary>
    ''' <param name="target">The target object, or Nothing for static members</param>
    ''' <param name="member">The name of the member to map</param>
    ''' <param name="binding">Binding flags to specify constraints when looking for the member</param>
    Sub New(target As Object, member As String, binding As BindingFlags)
        ' The binding flags narrow the name lookup, for example adding NonPublic or Static. The
        ' overload without flags passes none.
        MyBase.New(target, member, binding)
    End Sub

    ''' <summary>
    ''' Creates a member binding with an optional target object using generic Func and Action delegates.
    ''' </summary>
    ''' <param name="target">The target object, or Nothing for static members</param>
    ''' <param name="get">The function to get a property value</param>
    ''' <param name="set">The action to set a property value</param>
    Sub New(target As Object, [get] As Func(Of Object, TValue), [set] As Action(Of Object, TValue))
        ' Both delegates receive the owner as Object and carry the value as TValue, so callers
        ' never name the owner type.
        MyBase.New(target, [get], [set])
    End Sub

    ''' <summary>
    ''' Creates a member binding for the target object defined by the expression lambda.
    ''' </summary>
    ''' <param name="expression">The expression lambda that defines the target object.</param>
    ''' <remarks>MemberAccess can be used to store commonly-used member accessors as an instance object that has the subsequent benefits:
    ''' <_ul>
    '''     <_li>Does not need to maintain a reference to the target object, as that is already contained within the expression.</_li>
    '''     <_li>Ensures that 'invalid' member bindings can not be created, as opposed to binding via the PropertyInfo.GetValue/.SetValue methods.</_li>
    '''     <_li>Has only the performance hit on creation, while all subsequent member access is done via ordinary delegates.</_li>
    ''' </_ul> </remarks>
    Sub New(expression As Expression(Of Func(Of Object, TValue)))
        ' The lambda's single parameter is typed Object, to match the Object owner type this class
        ' fixes on its base.
        MyBase.New(expression)
    End Sub

    ''' <summary>
    ''' This overload's lambda takes no parameter. The target object must therefore be captured
    ''' inside the expression body rather than supplied when the value is read.
    ''' </summary>
    Sub New(expression As Expression(Of Func(Of TValue)))
        MyBase.New(expression)
    End Sub

End Class
