' Base for panels hosted by a docking container: subclasses must override the default-layout
' functions and ReloadPanel, because the base versions throw NotImplementedException. Reload is
' the public entry point; it runs ReloadPanel and then notifies listeners.
Imports System.ComponentModel


Namespace CrmCore.UI
Partial Friend Class BaseDockingControl

        Public Sub New()
            Call InitializeComponent()

        End Sub

        Public Event Reloaded As EventHandler

        ''' <summary>
        ''' Returns Nothing by default; a subclass overrides this or CustomContextMenu to supply its
        ''' own buttons or menu.
        ''' </summary>
        Public Overridable ReadOnly Property CustomButtons As List(Of Control)
            Get
                Return Nothing
            End Get
        End Property
        Public Overridable ReadOnly Property CustomContextMenu As ContextMenuStrip
            Get
                Return Nothing
            End Get
        End Property

        Public Overridable Function GetDefaultVisible() As Boolean
            Throw New NotImplementedException
        End Function
        Public Overridable Function GetDefaultWidth() As Integer
            Throw New NotImplementedException
        End Function
        Public Overridable Function GetDefaultDock() As DockStyle
            Throw New NotImplementedException
        End Function

        Public Function Reload() As Integer
            Dim li_result As Integer = ReloadPanel()

            ' Raised only after ReloadPanel returns, so if ReloadPanel throws, no event fires.
            RaiseEvent Reloaded(Me, EventArgs.Empty)

            Return li_result

        End Function

        Protected Overridable Function ReloadPanel() As Integer
            Throw New NotImplementedException
        End Function

    End Class
End Namespace
