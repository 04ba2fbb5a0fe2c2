Option Strict On
Option Explicit On

Namespace My.Resources

    '''<summary>
    '''  A strongly-typed resource class, for looking up localized strings, etc.
    '''</summary>
    <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),
     Global.System.Runtime.CompilerServices.CompilerGeneratedAttribute(),
     Global.Microsoft.VisualBasic.HideModuleNameAttribute()>
    Friend Module Resources

        Private resourceMan As Global.System.Resources.ResourceManager

        Private resourceCulture As Global.System.Globalization.CultureInfo

        Friend ReadOnly Property ResourceManager() As Global.System.Resources.ResourceManager
            Get
                If Object.ReferenceEquals(resourceMan, Nothing) Then
                    resourceMan = New Global.System.Resources.ResourceManager("EvtaRo.Resources", GetType(Resources).Assembly)
                End If
                Return resourceMan
            End Get
        End Property

        Friend ReadOnly Property RecallEmailHTML() As String
            Get
                Return ResourceManager.GetString("RecallEmailHTML", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property NotifyEmailHTML() As String
            Get
                Return ResourceManager.GetString("NotifyEmailHTML", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property AppointmentEmailHTML() As String
            Get
                Return ResourceManager.GetString("AppointmentEmailHTML", resourceCulture)
            End Get
        End Property
    End Module
End Namespace
