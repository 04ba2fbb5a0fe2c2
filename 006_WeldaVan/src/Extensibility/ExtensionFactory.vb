' Loads and caches plugin extensions for a named application through a StandardRetrievalEngine
' that is created on first use. GetExtension looks up an upper-cased name in the cache and asks
' the engine only on a miss, caching results that are not null. Initialise replaces the whole
' cache with the dictionary the engine returns.
Option Compare Binary
Option Explicit On
Option Infer On
Option Strict On

Imports WeldaVan.Configuration
Imports WeldaVan.Database
Imports WeldaVan.Collections

Namespace Extensibility
  ''' <summary>
  ''' Provides extension/plugin functionality to the WeldaVan SDK
  ''' </summary>
  ''' <remarks></remarks>
  Public Class ExtensionFactory
    Inherits BaseObject

    Private _retrievalEngine As StandardRetrievalEngine
    Private _extensions As New Dictionary(Of String,
                                           BaseExtension)
    Private _appName As String

    Public Sub New(appName As String)
      MyBase.New(App.SharedInstance)

      _appName = appName
    End Sub

    Public Sub New(appName As String, appObject As App)
      MyBase.New(appObject)

      _appName = appName
    End Sub

#Region " Properties "
    Public Property RetrievalEngine As StandardRetrievalEngine
      Get
        ' Created on first access from the app name and app object, so setting RetrievalEngine
        ' first makes the factory use that engine instead.
        If _retrievalEngine Is Nothing Then
          _retrievalEngine =
            New StandardRetrievalEngine(_appName, _appObject)
        End If
        Return _retrievalEngine
      End Get
      Set
        ' Disposes the current engine before storing the new value.
        If Not _retrievalEngine Is Nothing Then
          _retrievalEngine.Dispose()
          _retrievalEngine = Nothing
        End If

        _retrievalEngine = value
      End Set
    End Property
#End Region

    Public Function GetExtension(extensionName _
                                 As String) _
        As BaseExtension

      ' Upper-cased so "Foo" and "FOO" share a cache entry. Entries loaded by Initialise are found
      ' only if the engine's keys are upper case.
      Dim ls_key As String =
        UCase(extensionName)

      If _extensions.ContainsKey(ls_key) Then
        Return _extensions(ls_key)
      Else
        Dim lo_extension As BaseExtension =
          RetrievalEngine.InitialiseExtension(ls_key,
                                              _appObject)

        If Not lo_extension Is Nothing Then
          _extensions.Add(ls_key,
                          lo_extension)
          Return lo_extension
        Else
          ' A null result is not cached, so the engine is asked again on each later call for that
          ' name.
          Return Nothing
        End If
      End If
    End Function

    Public Function Initialise() As Integer
      ' Replaces the cache, including extensions fetched earlier through GetExtension, and returns
      ' the new count.
      Extensions = RetrievalEngine.InitialiseExtension(_appObject)
      Return Extensions.Count
    End Function

#Region " Properties "
    Public Property Extensions As Dictionary(Of String,
                                                BaseExtension)
      Get
        Return _extensions
      End Get
      Set(value As Dictionary(Of String,
                                BaseExtension))
        _extensions = value
      End Set
    End Property
#End Region

    Protected Overrides Function GetNewInternalObject() _
        As Object

      Return Nothing
    End Function
  End Class
End Namespace
