' Provides the shared base for CRM detail views over a data source of type TDataSource, raising
' modify and object-id events and styling ribbon buttons. Button definitions and their state rules
' are read once from the system menu tables and filtered by DetailName. SetButtonStyle uses the
' control's Name to select a button for "detail-event" tagged controls. It evaluates that button's
' rules against the editing flag and the data source, using the derived class's GetPropertyAsync,
' and applies the result to the control.
Imports System.Threading.Tasks
Imports System.Windows.Forms
Imports WeldaVan.Data

Namespace CRM.Detail
''' <summary>
''' Defines a base object and implementation for a CRM Object (ie contact, corporation,
'''   division, lead, opportuity etc)
''' </summary>
''' <typeparam name="TDataSource"></typeparam>
''' <remarks></remarks>
Public MustInherit Class CrmDetail(Of TDataSource)
    Inherits BaseObject
    Implements IDetail

    Protected Friend Const LOG_SECTION As String = "detail"
    ''' <summary>
    ''' Set and cleared only by OnBeginModify and OnEndModify, and passed to every rule evaluation,
    ''' so button states can differ between viewing and editing.
    ''' </summary>
    Private _isEditing As Boolean = False
    Private _buttons As Dictionary(Of String, RibbonButton)

#Region "Declarations"
    Public MustOverride ReadOnly Property DataSourceName As String Implements IDetail.DataSourceName
    Public MustOverride ReadOnly Property DetailName As String Implements IDetail.DetailName
    Public MustOverride ReadOnly Property ObjectId As String Implements IDetail.ObjectId
    Protected MustOverride ReadOnly Property DataSource As TDataSource
    Public Event BeginModify As EventHandler Implements IDetail.BeginModify
    Public Event EndModify As EventHandler Implements IDetail.EndModify
    Public Event ObjectIdChanged As EventHandler Implements IDetail.ObjectIdChanged
    Public ReadOnly Property IsEditing As Boolean
        Get
            Return _isEditing
        End Get
    End Property
    ''' <summary>
    ''' Loads on first access and is never reloaded, so DetailName must already return its final
    ''' value by then.
    ''' </summary>
    Protected ReadOnly Property Buttons As Dictionary(Of String, RibbonButton)
        Get
            If _buttons Is Nothing Then
                LoadButtonConfiguration()
            End If
            Return _buttons
        End Get
    End Property


    Public MustOverride Sub PerformAction(buttonName As String) Implements IDetail.PerformAction

    Protected MustOverride Function GetPropertyAsync(source As TDataSource, name As String) As Task(Of Object)

#End Region

    Sub New()
        MyBase.New(App.SharedInstance)
    End Sub
    Protected Overrides Function GetNewInternalObject() As Object
        Return Nothing
    End Function

    Protected Sub OnBeginModify()
        ' The flag is set before the event is raised, so handlers that restyle buttons already see
        ' IsEditing as True.
        _isEditing = True
        RaiseEvent BeginModify(Me, EventArgs.Empty)
    End Sub
    Protected Sub OnEndModify()
        _isEditing = False
        RaiseEvent EndModify(Me, EventArgs.Empty)
    End Sub
    Protected Sub OnObjectIdChanged()
        RaiseEvent ObjectIdChanged(Me, EventArgs.Empty)
    End Sub

    Private Sub LoadButtonConfiguration()
        If _buttons Is Nothing Then
            _buttons = New Dictionary(Of String, RibbonButton)(System.StringComparer.OrdinalIgnoreCase)
            ' Each row is a button joined with at most one state row, and the left join keeps
            ' buttons without state. The bracketed underscores match a literal underscore, so
            ' "document" matches a context like "a_document_b" but not "adocumentb".
            Using resultSet = AppObject.GetConnectionFactory().GetConnectionManager().ExecuteReader("
                    select btn.code, property, value, enabled, visible, action, pbitemname, btn.text
                    from dba.system_menutab tab
                    join dba.system_menugroup grp on grp.parent = tab.code
                    join dba.system_menubutton btn on btn.parent = grp.code
                    left outer join dba.system_menubuttonstate btnstate on btnstate.buttoncode = btn.code
                    where context like ?", String.Format("%[_]{0}[_]%", DetailName))
                ' Declared outside the loop so the catch can log it; a row failing before its code
                ' is read is logged under the previous row's code, or "<unknown>" on the first
                ' row.
                Dim btnName = "<unknown>"
                While resultSet.Read
                    Try
                        btnName = CType(resultSet.Item("code"), String)
                        Dim btnAction = CType(resultSet.Item("action"), String)
                        ' Only the first row for a code creates the button, taking its action,
                        ' item name and text from that row; later rows only add rules.
                        If Not _buttons.ContainsKey(btnName) Then
                            Dim psItem = resultSet.Item("pbitemname")
                            ' Unless pbitemname holds a value, spaces become underscores, so "Save
                            ' As" becomes "Save_As".
                            Dim psItemName As String = btnName.Replace(" ", "_")
                            If Not Convert.IsDBNull(psItem) Then
                                psItemName = CType(psItem, String)
                            End If
                            'create entry
                            _buttons.Add(btnName, New RibbonButton(btnAction, _
                                                    psItemName, _
                                                    CType(resultSet.Item("text"), String)))
                        End If

                        Dim prop = resultSet.Item("property")
                        ' A null property means the row came from a button without state rows, so
                        ' no rule is added.
                        If Not Convert.IsDBNull(prop) Then
                            Dim config As New RibbonButtonConfiguration(DetailName, _
                                btnName, _
                                CType(prop, String), _
                                resultSet.Item("value"), _
                                "1".Equals(resultSet.Item("enabled").ToString), _
                                "1".Equals(resultSet.Item("visible").ToString))
                            _buttons(btnName).Configrations.Add(config)
                        End If
                    Catch ex As Exception
                        ' A bad row is logged and skipped, leaving buttons already loaded and the
                        ' remaining rows unaffected.
                        AppObject.GetLogger.WriteLine($"Failed to load configuration for button '{btnName}': " & ex.ToString, LOG_SECTION)
                    End Try
                End While
            End Using
        End If
    End Sub

#Region "Ancestor Keys"
    Public Function GetAncestorKeys() As Dictionary(Of String, String) Implements IDetail.GetAncestorKeys
        Return GetAncestorKeysAsync().Result
    End Function

    Public MustOverride Function GetAncestorKeysAsync() As Task(Of Dictionary(Of String, String)) Implements IDetail.GetAncestorKeysAsync

#End Region

#Region "Ribbon Button Helper Methods"
    Private Async Function SetActionButtonStyle(control As Object) As Task
        Dim btnName = "<unknown>"
        Try
            ' Late-bound access on Object; a Name that matches no loaded button code raises
            ' KeyNotFoundException, which is caught and logged.
            btnName = control.Name
            Dim configurations = Buttons(btnName).Configrations
            If configurations IsNot Nothing AndAlso configurations.Any Then
                Dim result = Await RibbonButtonConfiguration.Evaluate(Of TDataSource)(IsEditing, AppObject, DataSource,
                                                                             AddressOf GetPropertyAsync,
                                                                             configurations.ToArray)
                ' A Nothing result leaves the control as it was; a hidden button is collapsed.
                If result IsNot Nothing Then
                    control.Enabled = result.Enabled
                    control.Visibility = If(result.Visible, Telerik.WinControls.ElementVisibility.Visible, Telerik.WinControls.ElementVisibility.Collapsed)
                End If
            End If
        Catch ex As Exception
            AppObject.GetLogger.WriteLine($"Failed to SetActionButtonStyle '{btnName}': " & ex.ToString, LOG_SECTION)
        End Try
    End Function

    Public Async Function SetButtonStyle(control As Object) As Task Implements IDetail.SetButtonStyle
        AppObject.GetLogger.WriteLineIf(control Is Nothing, "Control is nothing", LOG_SECTION)
        If control IsNot Nothing Then
            AppObject.GetLogger.WriteLine("Control Name: " & control.Name, LOG_SECTION)
            Dim tag As String = If(control.Tag Is Nothing, "", control.Tag.ToString)
            ' Splits at the first colon only, so "detail-event:save:new" yields "detail-event" and
            ' "save:new"; a tag without a colon yields one part.
            Dim sections = Split(tag, ":", 2)
            If sections.Count < 2 Then
                'failed to split the tags into defined sections
                AppObject.GetLogger.WriteLine("Sections could not be split: " & tag, LOG_SECTION)
            Else
                Dim sectionType = sections(0)
                Dim sectionName = sections(1)
                Dim enabled As Boolean = control.Enabled
                Dim visibility As Integer = control.Visibility
                ' Matching is case-insensitive, and only "detail-event" controls are styled; the
                ' lookup uses the control's Name, not the rest of the tag.
                Select Case LCase(sectionType)
                    Case "detail-event"
                        Await SetActionButtonStyle(control)
                    Case Else
                        AppObject.GetLogger.WriteLine("Failed to identify control section: " & sectionType, LOG_SECTION)
                End Select

            End If
        End If

    End Function

#End Region

End Class

End Namespace
