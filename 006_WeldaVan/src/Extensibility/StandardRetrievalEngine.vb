' Finds plug-in extension classes at runtime and creates them by reflection. The private
' InitialiseExtension overload queries the SystemExtensions OData feed for rows that are not
' obsolete and belong to this engine's application name, optionally narrowed to one extension id.
' SplitAssemblyProperties splits each row's InitialisationObject into a folder, an assembly and a
' class, and LoadDotNetExtension passes those to LoadAssembly. LoadAssembly loads a strong-named
' assembly by display name or a DLL under the extensions folder. It creates the type with an
' App-taking or a parameterless constructor and raises the shared ExtensionLoaded event with the
' new instance or with an error object.
Imports System.IO
Imports System.Reflection
Imports WeldaVan.Configuration
Imports WeldaVan.Models
Imports Microsoft.Win32
Imports System.Linq
Namespace Extensibility

    Public Class StandardRetrievalEngine
        Inherits BaseObject

        ''' <summary>
        ''' Section tag passed with every log line this class writes.
        ''' </summary>
        Private ReadOnly Property LOG_SECTION As String = FileLogger.GetLogSectionClass()

        ''' <summary>
        ''' Shared, so a handler receives notifications from every engine instance: a success
        ''' carrying the new BaseExtension, or a failure carrying an ErrorObject.
        ''' </summary>
        Public Shared Event ExtensionLoaded As EventHandler(Of ExtensionLoadedEventArgs)

        Private Const ExtensionsRegistrySettingsLocation As String = "SOFTWARE\WeldaVan\Integration"

        ''' <summary>
        ''' Application name that restricts the OData query to extensions registered for it.
        ''' </summary>
        Private is_appName As String

        ''' <summary>
        ''' Uses the shared App instance as the owning application object.
        ''' </summary>
        Public Sub New(name As String)
            MyBase.New(App.SharedInstance)
            is_appName = name
        End Sub

        Public Sub New(name As String, appObject As App)
            MyBase.New(appObject)
            is_appName = name
        End Sub

        ''' <summary>
        ''' Loads every extension registered for the application by going through the Boolean
        ''' overload with False.
        ''' </summary>
        Public Function InitialiseExtension(ByRef appObject As App) As Dictionary(Of String, BaseExtension)
            Return InitialiseExtension(appObject, False)
        End Function

        ''' <summary>
        ''' The id is upper-cased so it matches the dictionary keys, which are upper-cased from the
        ''' returned rows; "crm1" is looked up as "CRM1", and Nothing comes back when no row with
        ''' that id was loaded.
        ''' </summary>
        Public Function InitialiseExtension(extensionId As String, appObject As App) As BaseExtension
            extensionId = UCase(extensionId)
            Dim extensions = InitialiseExtension(appObject, extensionId)
            If extensions.ContainsKey(extensionId) Then
                Return extensions(extensionId)
            Else
                Return Nothing
            End If
        End Function

        Public Function InitialiseExtension(ByRef ao_application As App, ab_suppressErrors As Boolean) As Dictionary(Of String, BaseExtension)
            ' An empty id leaves the extension id clause out of the query, so all extensions
            ' registered for the application are loaded.
            Return InitialiseExtension(ao_application, "")
        End Function

        ''' <summary>
        ''' Rows whose class cannot be loaded are left out rather than failing the call. Two
        ''' returned rows with the same upper-cased id would make Dictionary.Add throw.
        ''' </summary>
        Private Function InitialiseExtension(ByRef appObject As App, extensionId As String) As Dictionary(Of String, BaseExtension)

            appObject.GetLogger().WriteLine("InitialiseExtension: " & extensionId, LOG_SECTION)

            Dim extensionsFolder As String
            Dim extension As BaseExtension
            Dim ll_count As Long
            Dim object_location As String
            Dim object_assembly As String
            Dim object_class As String
            Dim extensionsFound As New Dictionary(Of String, BaseExtension)
            Dim initObject As String

            ' The trailing backslash lets SplitAssemblyProperties combine a sub-folder from the
            ' init object onto this path.
            extensionsFolder = GetExtensionsFolderLocation() & "\"

            appObject.GetLogger().WriteLine("Extensions Folder: " & extensionsFolder, LOG_SECTION)

            appObject.GetLogger().WriteLine("Extensions found: " & ll_count, LOG_SECTION)


            ' Selects the three columns needed and excludes obsolete rows; further clauses are
            ' appended with AND.
            Dim odataFilter As String = "SystemExtensions?$select=ExtensionId,Description,InitialisationObject&$filter=obsolete eq 0"

            ' Single quotes are doubled, the OData string-literal escape, so a name containing
            ' O'Neil is sent as O''Neil.
            odataFilter += " AND ApplicationName eq '" & Replace(is_appName, "'", "''") & "'"

            If extensionId <> "" Then
                ' Upper-cased to follow the same key convention as the result dictionary.
                odataFilter += " AND extensionid eq '" & Replace(UCase(extensionId), "'", "''") & "'"
            End If

            Dim getExtensions = appObject.ODataHelper.GetRequest(Of SystemExtension)(odataFilter)
            appObject.GetLogger().WriteLine("Extensions found matching extensionid: " & getExtensions.Value.Count, LOG_SECTION)

            'Assumption - The location of the Extensions dll from the installation audit
            For Each getExtension In getExtensions.Value
                initObject = getExtension.InitialisationObject
                appObject.GetLogger().WriteLine("Init Object: " & initObject, LOG_SECTION)
                ' Reset for each row because SplitAssemblyProperties updates these by reference;
                ' without it, a previous row's sub-folder would be combined again.
                object_location = extensionsFolder
                object_assembly = ""
                object_class = ""

                ' The return code is ignored; an init object with neither a dot nor the
                ' strong-name markers leaves assembly and class empty, so LoadAssembly returns
                ' Nothing and the row is skipped.
                SplitAssemblyProperties(initObject, object_location, object_assembly, object_class)

                extension = LoadDotNetExtension(object_location, object_assembly, object_class)

                If Not extension Is Nothing Then
                    ' Keyed by the row's own id upper-cased, not by the requested id.
                    extensionsFound.Add(UCase(getExtension.ExtensionId), extension)
                End If
            Next
            Return extensionsFound
        End Function


        Public Shared Function GetExtensionsFolderLocation() As String
            ' Reads the folder from the installation settings; the result is the base for every
            ' file reference.
            Return InstallationShared.GetInstallationString(InstallationString.XMLAPIExtensionCommonFilesPath)
        End Function

        Public Function LoadDotNetExtension(location As String, ByRef assemblyName As String, className As String) As BaseExtension
            ' Initialise runs only on a created instance, and only after LoadAssembly has already
            ' raised ExtensionLoaded, so event handlers see the extension before it is
            ' initialised.
            LoadDotNetExtension = LoadAssembly(Of BaseExtension)(location, assemblyName, className)

            If Not LoadDotNetExtension Is Nothing Then
                LoadDotNetExtension.Initialise()
            End If
        End Function

        ''' <summary>
        ''' Splits initObject relative to location and then loads. For example,
        ''' "tools\my.lib.widget" with location "C:\Ext\" gives location "C:\Ext\tools\", assembly
        ''' "my.lib" and class "widget".
        ''' </summary>
        Public Function LoadAssembly(Of T)(initObject As String, location As String) As T
            Dim l_location = location
            Dim assemblyName As String = ""
            Dim className As String = ""

            SplitAssemblyProperties(initObject, l_location, assemblyName, className)

            Return LoadAssembly(Of T)(l_location, assemblyName, className)
        End Function


        ''' <summary>
        ''' Returns Nothing when either name is empty or no instance could be created. Any
        ''' exception, including a created object that cannot be converted to T on return, goes to
        ''' the outer Catch, which logs it, reports it through ExtensionLoaded and returns Nothing.
        ''' </summary>
        Public Function LoadAssembly(Of T)(location As String, assemblyName As String, className As String) As T

            Dim newExtension As Object
            Dim object_assembly As Assembly
            Dim fullPath As String
            Dim extensionType As Type
            Dim bNew As Boolean

            AppObject.GetLogger().WriteLine("Load Assembly", LOG_SECTION)

            ' An empty part means SplitAssemblyProperties did not recognise the init object.
            If assemblyName = "" Or className = "" Then
                Return Nothing
            End If

            Try
                'We need to handle the scenario of a GAC entry "WeldaVan.App,Culture,Version,..,Class = WeldaVan.App"
                If assemblyName.Contains("version") And assemblyName.Contains("culture") And assemblyName.Contains("publickeytoken") Then
                    ' The markers are checked in lower case, matching the lower-cased names
                    ' SplitAssemblyProperties produces.
                    AppObject.GetLogger().WriteLine("GAC Reference", LOG_SECTION)
                    ' Assembly.Load takes the full display name and resolves it by the runtime's
                    ' normal probing, which includes the GAC.
                    object_assembly = Assembly.Load(assemblyName)
                    ' Only the simple name is kept, and it is what the error details report. In
                    ' this branch the class name is not prefixed, so it must already be
                    ' namespace-qualified.
                    assemblyName = Trim(Split(assemblyName, ",")(0))
                Else
                    AppObject.GetLogger().WriteLine("File Reference", LOG_SECTION)
                    fullPath = location
                    ' Adds a separator only when one is missing. An empty location makes the index
                    ' -1 throw, which ends in the outer Catch.
                    If fullPath(fullPath.Length - 1) <> "\" Then
                        fullPath = fullPath & "\"
                    End If
                    fullPath = fullPath & assemblyName & ".DLL"
                    ' The name was lower-cased above: on a case-sensitive file system the library is the
                    ' folder's file of that name in any case.
                    Dim lo_file As New FileInfo(fullPath.Replace("\"c, IO.Path.DirectorySeparatorChar))
                    ' When no file in the folder matches either, the original path is kept, so
                    ' LoadFrom raises the file-not-found error handled below.
                    If Not lo_file.Exists AndAlso lo_file.Directory.Exists Then lo_file = If(lo_file.Directory.GetFiles().FirstOrDefault(Function(f) String.Equals(f.Name, lo_file.Name, StringComparison.OrdinalIgnoreCase)), lo_file)
                    object_assembly = Assembly.LoadFrom(lo_file.FullName)
                    ' The assembly name serves as the namespace: "my.lib" and "widget" give
                    ' "my.lib.widget".
                    className = assemblyName & "." & className
                End If

                'Something in the object_assembly caused the extension to fail!
                If object_assembly Is Nothing Then
                    LoadAssembly = Nothing
                    Return Nothing
                End If
                ' throwOnError makes a missing type throw into the outer Catch; ignoreCase lets
                ' the lower-cased name match the real type name.
                extensionType = object_assembly.GetType(className, True, True)
                AppObject.GetLogger().WriteLine("Type to create: " & If(extensionType Is Nothing, "NULL", extensionType.ToString()), LOG_SECTION)
                ' Records whether the parameterless constructor has already been tried, so the
                ' Catch does not try it a second time.
                bNew = False
                ' First tries a constructor taking the App and then falls back to a parameterless
                ' one; a missing constructor shows up as an exception caught below.
                Try
                    'Try and create the extension by passing the appObject
                    newExtension = Activator.CreateInstance(extensionType, New Object() {AppObject})
                    If newExtension Is Nothing Then
                        bNew = True
                        newExtension = Activator.CreateInstance(extensionType)
                    End If
                Catch ex As Exception
                    newExtension = Nothing
                    ' Retries without arguments only when the failure came from the
                    ' App-constructor attempt.
                    If Not bNew Then
                        Try
                            'Try a create instance in the standard way without parameters
                            newExtension = Activator.CreateInstance(extensionType)
                        Catch ex2 As Exception
                            newExtension = Nothing
                        End Try
                    End If
                End Try

                If newExtension Is Nothing Then
                    ' Failing both constructors is only logged: no error event is raised here,
                    ' unlike failures caught by the outer Catch.
                    AppObject.GetLogger().WriteLine("Instance was not created", LOG_SECTION)
                    Return Nothing
                End If

                ' The event is raised only for BaseExtension instances; other types of T are
                ' returned without notification.
                Dim newBaseExtension = TryCast(newExtension, BaseExtension)

                If newBaseExtension IsNot Nothing Then
                    OnExtensionLoaded(newBaseExtension)
                End If

                Return newExtension

            Catch ex As Exception
                ' The details hold the names as they stand when the failure happened, so for a
                ' file reference the class name may already carry the assembly prefix.
                AppObject.GetLogger().WriteLine("Exception loading extension: " & ex.ToString(), LOG_SECTION)
                Dim errorObject As New ErrorHandler.ErrorObject(ex)
                errorObject.EvaluateException()
                errorObject.ExceptionDetails.Add("Location", location)
                errorObject.ExceptionDetails.Add("Assembly Name", assemblyName)
                errorObject.ExceptionDetails.Add("Class Name", className)
                OnExtensionLoaded(errorObject)
                Return Nothing
            End Try
        End Function

        ''' <summary>
        ''' Returns 1 when the init object is parsed and -1 when it is not recognised, leaving the
        ''' names unchanged in that case; location is combined with any folder part on every path.
        ''' For example, "tools\my.lib.widget" gives folder "tools\", assembly "my.lib" and class
        ''' "widget".
        ''' </summary>
        Public Function SplitAssemblyProperties(initObject As String, ByRef location As String, ByRef assemblyName As String, ByRef className As String) As Integer
            Dim assemblySplit() As String
            Dim fullPath As String
            Dim folderPath As String = ""

            fullPath = initObject

            If fullPath.Contains("\") Then
                assemblySplit = Split(fullPath, "\")
                ' Everything before the last backslash becomes the folder path, with a trailing
                ' backslash kept on each part.
                For iPos As Integer = 0 To assemblySplit.Count - 2
                    folderPath &= assemblySplit(iPos) & "\"
                Next
                fullPath = assemblySplit(assemblySplit.Count - 1)
            End If
            ' If the folder part is rooted, such as "C:\x\", Path.Combine returns it alone and the
            ' incoming location is discarded.
            location = Path.Combine(location, folderPath)

            ' Lower-casing makes the marker checks case-insensitive. It also leaves the names
            ' lower-case, which is why LoadAssembly matches file and type names ignoring case.
            fullPath = fullPath.ToLower()

            If fullPath.Contains("version") And fullPath.Contains("culture") And fullPath.Contains("publickeytoken") And fullPath.Contains("class") Then
                AppObject.GetLogger().WriteLine("GAC Reference", LOG_SECTION)
                assemblySplit = Split(fullPath, ",")
                ' The class is the text after "=" in the last comma-separated part, so
                ' "class=my.lib.widget" yields "my.lib.widget".
                className = Split(assemblySplit(assemblySplit.Length - 1), "=")(1)
                ' Takes exactly the first four comma-separated parts, so the class part has to
                ' come after them.
                assemblyName = assemblySplit(0) & "," & assemblySplit(1) & "," & assemblySplit(2) & "," & assemblySplit(3)
                AppObject.GetLogger().WriteLine("className: " & className, LOG_SECTION)
                AppObject.GetLogger().WriteLine("assemblyName: " & assemblyName, LOG_SECTION)
            ElseIf fullPath.Contains(".") Then
                AppObject.GetLogger().WriteLine("File Reference", LOG_SECTION)
                assemblySplit = Split(fullPath, ".")
                ' The assembly is everything before the last dot and the class is what follows it.
                ' For "my.lib.widget" (13 characters), the last part "widget" plus its dot is 7
                ' characters, so the first 6 characters give "my.lib".
                assemblyName = fullPath.Substring(0, fullPath.Length - (assemblySplit(assemblySplit.Count() - 1).Length + 1))
                className = assemblySplit(assemblySplit.Count() - 1)


                AppObject.GetLogger().WriteLine("className: " & className, LOG_SECTION)
                AppObject.GetLogger().WriteLine("assemblyName: " & assemblyName, LOG_SECTION)
            Else
                ' Without a dot there is no class part; only location has been changed.
                Return -1
            End If

            Return 1
        End Function

        ''' <summary>
        ''' Both overloads feed the same shared event, one with a loaded extension and one with a
        ''' failure.
        ''' </summary>
        Protected Sub OnExtensionLoaded(extension As BaseExtension)
            RaiseEvent ExtensionLoaded(Me, New ExtensionLoadedEventArgs(extension))
        End Sub

        Protected Sub OnExtensionLoaded(errorObject As ErrorHandler.ErrorObject)
            RaiseEvent ExtensionLoaded(Me, New ExtensionLoadedEventArgs(errorObject))
        End Sub

#Region "IDisposable Support"

        Private disposedValue As Boolean   ' To detect redundant calls
        Protected Overrides Sub Dispose(disposing As Boolean)
            Me.Dispose()

            If Not disposedValue Then
                If disposing Then
                End If
            End If
            disposedValue = True
        End Sub

#End Region


        ''' <summary>
        ''' The base class receives no internal object; loading works only through AppObject and
        ''' reflection.
        ''' </summary>
        Protected Overrides Function GetNewInternalObject() As Object
            Return Nothing
        End Function
    End Class

End Namespace
