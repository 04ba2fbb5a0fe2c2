Option Compare Binary
Option Explicit On
Option Infer On
Option Strict On

Imports WeldaVan.Excel
Imports WeldaVan.ErrorHandler
Imports WeldaVan.Configuration
Imports WeldaVan.Aspose
Imports WeldaVan.Database
Imports WeldaVan.Collections

Imports Microsoft.ApplicationInsights

Namespace Extensibility
  ''' <summary>
  ''' The base extension object defines a template from which plug-in's should inherit from.
  ''' </summary>
  ''' <remarks></remarks>
  Public MustInherit Class BaseExtension
    Inherits BaseObject

#Region " Constructor "
    Public Sub New(appObject As App)
      MyBase.New(appObject)
    End Sub
#End Region

#Region "Abstract Methods Which Must Be Overidden By All Classes"
    ''' <summary>
    ''' Specifies the Plugin version to the Core Extension Manager
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public MustOverride Function GetPluginVersion() As String

    ''' <summary>
    ''' Specifies the plugin name to the Core Extension Manager
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public MustOverride Function GetPluginName() As String

    ''' <summary>
    ''' Returns the assembly name to the extension manager
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public MustOverride Function GetAssemblyName() As String

    ''' <summary>
    ''' Returns the Friendly name to the client
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public MustOverride Function GetFriendlyName() As String

    ''' <summary>
    ''' Returns the Developer name to the client
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public MustOverride Function GetDeveloperName() As String
#End Region

#Region " Overrides "
    ''' <summary>
    ''' Extensions create no internal object.
    ''' </summary>
    Protected Overrides Function GetNewInternalObject() _
        As Object

      Return Nothing
    End Function

    ''' <summary>
    ''' The default reports success with 1. Plug-ins that need setup override it and return their
    ''' own status.
    ''' </summary>
    Public Overridable Function Initialise() As Long
      Return 1
    End Function

    ''' <summary>
    ''' Lists and logs show a plug-in by GetPluginName, so that override is called whenever the
    ''' object is shown as text.
    ''' </summary>
    Public Overrides Function ToString() _
        As String

      Return GetPluginName()
    End Function
#End Region
  End Class
End Namespace
