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
                    resourceMan = New Global.System.Resources.ResourceManager("BraberexService.Resources", GetType(Resources).Assembly)
                End If
                Return resourceMan
            End Get
        End Property

        '''<summary>
        '''  stunnel client section of one service (placeholders {servicename} {environment} {host1} {host2} {port}).
        '''</summary>
        Friend ReadOnly Property stunnelSection() As String
            Get
                Return ResourceManager.GetString("stunnelSection", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  stunnel client section of one service reached through the system proxy ({proxy} added).
        '''</summary>
        Friend ReadOnly Property stunnelProxySection() As String
            Get
                Return ResourceManager.GetString("stunnelProxySection", resourceCulture)
            End Get
        End Property
    End Module
End Namespace
