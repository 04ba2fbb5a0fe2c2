Imports WeldaVan.DataWindow
Imports WeldaVan.Configuration

Namespace DataWindow.Styles
	''' <summary>
	''' Class to get the grid layout objects
	''' </summary>
	''' <remarks></remarks>
	Public Class GridLayoutControlFactory
		Inherits BaseObject

#Region "Private Constants"
		''' <summary>
		''' Log Section
		''' </summary>
		Const LOG_SECTION As String = "gridlayoutcontrol"

		''' <summary>
		''' Key Word available in the Tag Property of the data window column
		''' </summary>
		''' <remarks></remarks>
		Const KEYWORD_POS = "ps_pos="

		Const KEYWORD_WIDTH = "ps_width="

		Const KEYWORD_VISIBLE = "ps_visible="

		Const KEYWORD_TITLE = "ps_title="
		''' <summary>
		''' Key word for the default value
		''' </summary>
		''' <remarks></remarks>
		Const KEYWORD_DEFAULT = "ps_default="

		Const KEYWORD_REQUIRED = "ps_required"
#End Region

#Region "Private Variables"
		''' <summary>
		''' _syncLockDwLayout
		''' </summary>
		''' <remarks></remarks>
		Private _syncLockDwLayout As Object
#End Region

#Region "Public Constructors"
		''' <summary>
		''' Create GridLayoutControlFactory
		''' </summary>
		''' <remarks></remarks>
		Public Sub New()
			MyBase.New(App.SharedInstance)

			_syncLockDwLayout = New Object()
		End Sub
#End Region

#Region "Public Functions"
		''' <summary>
		''' Load the layout information 
		''' </summary>
		''' <param name="dw">Datawindow that want to load</param>
		''' <param name="dwName">the name of datawindow</param>
		''' <param name="context">the context that has been set</param>
		''' <returns></returns>
		''' <remarks></remarks>
		Public Function LoadLayoutInfo(dw As IDataWindow, dwName As String, context As String) As List(Of GridLayoutControl)
			Dim wds_dwlayout As DataStore
			Dim controlLayout As GridLayoutControl
			Dim layoutInfoList As List(Of GridLayoutControl)
			Dim lc_text As String
			Dim ls_tagSyntax() As String
			Dim boundcontrol As BaseDataWindowChild

			layoutInfoList = New List(Of GridLayoutControl)()


			' Protect the function from reentrancy. This is important because not all
			' controls are registered when a single event is processed. Without this, part of the layout
			' might be loaded twice, but then some items might be missed.

			SyncLock _syncLockDwLayout

				Try
					' Filtered to the current context plus rows stored for every context ('%').
					wds_dwlayout = GetDwColumnLayout(context)

					For Each ControlPair As KeyValuePair(Of String, BaseDataWindowChild) In dw.GetControlObjects(ControlType.Grid)
						controlLayout = New GridLayoutControl()
						controlLayout.Name = ControlPair.Key
						boundcontrol = Nothing
						' The tag holds "key=value" entries separated by semicolons. Each entry is
						' lower-cased, so keywords match case-insensitively and values are
						' lower-cased too.
						ls_tagSyntax = Split(dw.Describe(ControlPair.Key & ".Tag"), ";")
						AppObject.GetLogger().WriteLine("Loading Layout Info for: " & dwName & ", control: " & ControlPair.Key, LOG_SECTION)
						For Each ls_syntax As String In ls_tagSyntax
							lc_text = (LCase(ls_syntax))
							' Entries shorter than three characters cannot hold a keyword and
							' value, so they are skipped.
							If Len(lc_text) < 3 Then
								Continue For
							End If
							'Searching for the embedded information. 
							If Left(lc_text, KEYWORD_POS.Length) = KEYWORD_POS Then
								' A non-numeric value makes CInt throw. The outer Catch then ends
								' the whole load and returns only the controls added so far.
								controlLayout.Position = CInt(GetKeyValue(lc_text, KEYWORD_POS))
							ElseIf (Left(lc_text, KEYWORD_WIDTH.Length) = KEYWORD_WIDTH) Then
								controlLayout.Width = CInt(GetKeyValue(lc_text, KEYWORD_WIDTH))
							End If
						Next
						' Only a visible expression of exactly "0" hides the column; any other
						' text counts as visible.
						controlLayout.CanBeVisible = (dw.Describe(ControlPair.Key & ".visible") <> "0")
						If controlLayout.CanBeVisible Then

							' For visible columns, the width reported by the datawindow replaces
							' any ps_width tag value.
							controlLayout.Width = CInt(dw.Describe(ControlPair.Key & ".width"))
							controlLayout.OriginalXLocation = CInt(dw.Describe(ControlPair.Key & ".x"))
						End If

						' The same store is refiltered for every control, so the previous
						' control's filter is cleared first.
						wds_dwlayout.SetFilter("")
						wds_dwlayout.Filter()
						wds_dwlayout.SetFilter(GetContextFilterString(context) & " AND dwname = '" & dwName & "' AND upper(actiontype) = 'LOAD' AND objectname = '" & ControlPair.Key & "'")
						wds_dwlayout.Filter()

						' Stored rows override both the tag and the described values. Width,
						' position, visible and required are only taken when numeric, and only "1"
						' means true. Default and title are taken as they are.
						If wds_dwlayout.RowCount > 0 Then
							Dim value As String = ""
							' The property name is the keyword without "=", e.g. "ps_width="
							' becomes "ps_width".
							If GetPropertyValue(wds_dwlayout, KEYWORD_WIDTH.Replace("=", ""), value) Then
								If IsNumeric(value) Then
									controlLayout.Width = CInt(value)
								End If

							End If
							If GetPropertyValue(wds_dwlayout, KEYWORD_POS.Replace("=", ""), value) Then
								If IsNumeric(value) Then
									controlLayout.Position = CInt(value)
								End If

							End If
							If GetPropertyValue(wds_dwlayout, KEYWORD_VISIBLE.Replace("=", ""), value) Then
								If IsNumeric(value) Then
									controlLayout.CanBeVisible = (value = "1")
								End If

							End If
							If GetPropertyValue(wds_dwlayout, KEYWORD_DEFAULT.Replace("=", ""), value) Then
								controlLayout.DefaultValue = value
							End If
							If GetPropertyValue(wds_dwlayout, KEYWORD_TITLE.Replace("=", ""), value) Then
								controlLayout.Title = value
							End If
							' This keyword has no "=", so Replace leaves it as "ps_required".
							If GetPropertyValue(wds_dwlayout, KEYWORD_REQUIRED.Replace("=", ""), value) Then
								If IsNumeric(value) Then
									controlLayout.Required = (value = "1")
								End If

							End If
							If GetPropertyValue(wds_dwlayout, KEYWORD_VISIBLE.Replace("=", ""), value) Then
								If IsNumeric(value) Then
									controlLayout.CanBeVisible = (value = "1")
								End If

							End If
						End If
						layoutInfoList.Add(controlLayout)
					Next
				Catch ex As Exception
					' Errors are logged and swallowed, so callers get a possibly partial list.
					AppObject.GetLogger().WriteLine(ex.ToString())
				End Try

			End SyncLock


			Return layoutInfoList
		End Function

		''' <summary>
		''' Get Data Window Stored Properties
		''' </summary>
		''' <param name="dw">Data window needing to set</param>
		''' <param name="dwName">data window name </param>
		''' <param name="context">context </param>
		''' <returns></returns>
		''' <remarks></remarks>
		Public Function GetDataWindowStoredProperties(dw As IDataWindow, dwName As String, context As String) As Dictionary(Of String, String)
			Dim wds_dwlayout As DataStore
			Dim properties As Dictionary(Of String, String)

			properties = New Dictionary(Of String, String)()

			' Same instance lock as LoadLayoutInfo, since both reset and reapply filters on the
			' store. It only serialises calls made on this factory instance.
			SyncLock _syncLockDwLayout

				wds_dwlayout = GetDwColumnLayout(context)
				wds_dwlayout.SetFilter("")
				wds_dwlayout.Filter()
				' Grid-wide settings are stored under the object name "datawindow", matched
				' case-insensitively.
				wds_dwlayout.SetFilter(GetContextFilterString(context) & " AND dwname = '" & dwName & "' AND upper(actiontype) = 'LOAD' AND lower(objectname) = 'datawindow'")
				wds_dwlayout.Filter()
				If wds_dwlayout.RowCount > 0 Then
					Dim value As String = ""

					' Only a non-blank sort order is returned. An empty dictionary means no sort
					' order is stored.
					If GetPropertyValue(wds_dwlayout, "sortorder", value) And Trim(value) <> "" Then

						properties.Add("sortorder", value)
					End If

				End If


			End SyncLock


			Return properties
		End Function
#End Region

#Region "Protected Functions"
		''' <summary>
		''' Returns no internal object
		''' </summary>
		''' <returns></returns>
		''' <remarks></remarks>
		Protected Overrides Function GetNewInternalObject() As Object
			Return Nothing
		End Function
#End Region

#Region "Private Functions"
		''' <summary>
		''' Get Dw Column Layout
		''' </summary>
		''' <param name="context">data window context</param>
		''' <returns></returns>
		''' <remarks></remarks>
		Private Function GetDwColumnLayout(context As String) As DataStore
			Dim wds_dwlayout As DataStore
			Dim ls_filter As String

			' The layout report is cached per user and loaded for the current user ID.
			wds_dwlayout = GetCacheManager().LoadCachedReport("d_cache_dwlayout", "", WeldaVan.Configuration.CacheManager.LoadCachedMode.User_Cache, "datavalues\system_dwlayout", AppObject.GetUserID())

			ls_filter = GetContextFilterString(context)
			wds_dwlayout.SetFilter("")
			wds_dwlayout.Filter()
			wds_dwlayout.SetFilter(ls_filter)
			wds_dwlayout.Filter()

			Return wds_dwlayout
		End Function

		''' <summary>
		''' Get Context Filter string
		''' </summary>
		''' <param name="context">context desc</param>
		''' <returns></returns>
		''' <remarks></remarks>
		Private Shared Function GetContextFilterString(context As String) As String
			Dim ls_filter As String

			' Rows whose context is '%' apply to every context alongside exact matches. Sanitise
			' trims and doubles quotes, so "a'b " becomes 'a''b'.
			ls_filter = "(context = '" & Sanitise(context) & "' OR context = '%')"
			Return ls_filter
		End Function

		''' <summary>
		''' Sanitise string
		''' </summary>
		''' <param name="syntax">string</param>
		''' <returns></returns>
		''' <remarks></remarks>
		Private Shared Function Sanitise(syntax As String) As String
			syntax = Trim(syntax)
			syntax = syntax.Replace("'", "''")
			Return syntax
		End Function

		''' <summary>
		''' Get Key value
		''' </summary>
		''' <param name="item">item string</param>
		''' <param name="keyword">keyword string</param>
		''' <returns></returns>
		''' <remarks></remarks>
		Private Function GetKeyValue(item As String, keyword As String) As String
			' Returns the text after the keyword. For example, "ps_pos=3" with "ps_pos=" (7
			' characters) yields the last 1 character, "3".
			Return Right(item, item.Length - keyword.Length)
		End Function

		''' <summary>
		''' Get Property value
		''' </summary>
		''' <param name="ds">datastore</param>
		''' <param name="propertyName">property name</param>
		''' <param name="propertyValue">property value</param>
		''' <returns></returns>
		''' <remarks></remarks>
		Private Function GetPropertyValue(ds As DataStore, propertyName As String, ByRef propertyValue As String) As Boolean
			Dim li_row As Integer


			' Searches only the currently filtered rows, and the first match wins. FindRow returns
			' 0 when no row matches and a negative value on error; the range check rejects both.
			li_row = ds.FindRow("propertyname = '" & propertyName & "'", 1, ds.RowCount)
			If (li_row > 0) AndAlso (li_row <= ds.RowCount) Then

				' The ByRef value is written only on success. Otherwise the caller's previous
				' value is kept.
				propertyValue = ds.GetItem(li_row, "propertyvalue")
				Return True
			End If
			Return False
		End Function
#End Region
	End Class
End Namespace
