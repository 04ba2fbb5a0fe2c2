Imports WeldaVan.Configuration
Imports WeldaVan.XmlApi

Public MustInherit Class BaseObject
    Implements System.IDisposable
    'Base class for all functional classes - assumes that there will be an internal (3rd party) object
    'Where there is no internal object, the lazy load can be bypassed (see ClienteleObject etc.)

    'Each functional class will reside in a sub-folder based on the CRM apps structure.
    'For instance, all the system (crm main) code is in lib\system,
    'the functional classes can be namespaced as Weldavan.System

    'All core/shared classes should reside in lib/core and pass this for the appobject

    'Methods (functions and subs) should reflect (or closely mimic) the CRM functionality.
    'where the CRM function uses a value stream (kv pairs),
    'the method should take a name/number/type, value or a collection which can be Set()
    'or pulled from a single value, retrieved via Get()

    'Where the CRM object returns references to other critera, these new classes can either be
    'instantiated from calls to Add() of the parent, or Get() of the child.

    'BaseObject addresses one of the confusing aspects of the CRM Toolkit (procedural syntax),
    'by aligning the syntax more closely to familiar syntax - although the developer still needs to
    'understand CRM's implementation to make sense of it.

    ' Intended for use in WeldaVan assemblies only.

    Protected _internalObject As Object
    Protected _appObject As App

    Protected MustOverride Function GetNewInternalObject() As Object

    Protected Friend Sub New(ByVal appObject As App)
        ' The internal object is created at construction only once the app has connected. Before
        ' that, it waits for the first GetInternalObject call.
        Me.New(appObject, appObject.HasBeenConnected())
    End Sub

    Protected Friend Sub New(ByVal appObject As App, ByVal loadInternal As Boolean)
        Me._appObject = appObject

        ' This runs inside the base constructor, before derived field initialisers and constructor
        ' bodies, so GetNewInternalObject must not depend on them.
        If loadInternal Then
            GetInternalObject()
        End If
    End Sub

    Public ReadOnly Property AppObject As App
        Get
            Return Me._appObject
        End Get
    End Property

    Protected Function GetInternalObject() As Object

        ' A Nothing result is not cached, so GetNewInternalObject is called again on the next
        ' request.
        If _internalObject Is Nothing Then
            _internalObject = Me.GetNewInternalObject()

			'Initialisation should be revisited if more classes implement IINITIALISE
			If CLng(Me.AppObject.GetVersionFromApp()) >= CLng("699408000") Then
				If Not (_internalObject Is Nothing) Then
				End If
			End If
        End If

        Return _internalObject
    End Function

    Friend Sub SetInternalObject(ByVal internalObject As Object)

        ' The replaced object is disposed when it implements IDisposable; other objects are simply
        ' dropped.
        If Not _internalObject Is Nothing Then
            'Dispose previous object before allowing another to take its place
            TryCast(_internalObject, IDisposable)?.Dispose()
            _internalObject = Nothing
        End If

        _internalObject = internalObject
    End Sub

    Protected Function GetLogger() As FileLogger
        Return _appObject.GetLogger()
    End Function

    Protected Function GetObjectFactory() As Object
        Return _appObject.ObjectFactory
    End Function

    Protected Function GetCacheManager() As CacheManager
        Return Me.AppObject.GetCacheManager()
    End Function

#Region "IDisposable Support"
    Private disposedValue As Boolean ' To detect redundant calls

    ' This code added by Visual Basic to correctly implement the disposable pattern.
    Protected Overridable Sub Dispose(ByVal disposing As Boolean)
        If Not Me.disposedValue Then
            If disposing Then
                ' Only the internal object is released here, and only when it implements
                ' IDisposable. The App passed in is not disposed.
                TryCast(_internalObject, IDisposable)?.Dispose()
            End If
        End If
        ' The flag is set even when disposing is False, so any later call does nothing.
        Me.disposedValue = True
    End Sub

    ' This code added by Visual Basic to correctly implement the disposable pattern.
    Public Sub Dispose() Implements IDisposable.Dispose
      ' Do not change this code.  Put cleanup code in Dispose(ByVal disposing As Boolean) above.
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub
#End Region


End Class
