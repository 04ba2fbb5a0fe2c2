Imports WeldaVan.Integration
Imports WeldaVan.Integration.Validation
Imports WeldaVan.UI.ErrorHandler

''' <summary>
''' Represents the validation test window.
''' </summary>
Public Class RunTestsPage
   Inherits WeldaVan.UI.Forms.InteriorWizardPage

#Region "Fields"
   ''' <summary>
   ''' Indicated if the tests were run.
   ''' </summary>
   Private _testsRun As Boolean

   Private Const AutomationManager As String = "Automation Manager"
#End Region

   ''' <summary>
   ''' Initializes a new instance of the <see cref="RunTestsPage" /> class.
   ''' </summary>
   Public Sub New()
      Me.InitializeComponent()
   End Sub

   Protected Overrides Function OnSetActive() As Boolean
      ' Only Cancel is shown, and it stays disabled while the tests run. Next and Cancel come back
      ' only at the end of ProcessTests.
      Me.WizardForm.SetWizardButtons(WeldaVan.UI.Forms.WizardButton.Cancel)
      Me.WizardForm.SetCancelEnabled(False)
      _testsRun = False
      Me.LoadTests()
      ' Mono answers InvokeRequired False for a control with no handle of its own (.NET asks its parent), so the page
      ' gets its handle before the worker thread asks.
      If Not Me.IsHandleCreated Then Me.CreateHandle()
      Dim thread As Threading.Thread = New Threading.Thread(AddressOf Me.ProcessTests)
      thread.Start()
      Return MyBase.OnSetActive()
   End Function

   Protected Overrides Function OnWizardNext() As String
      'If there are remaining errors, continue to the next page (an item that threw has none to show there).
      If Me.WizardForm.Errors.Count > 0 Then
         Return MyBase.OnWizardNext()
      End If

      'Since the user passed validation then we want to finish.
      Return "FinishPage"
   End Function

   ''' <summary>
   ''' Loads the tests.
   ''' </summary>
   Private Sub LoadTests()
      Me.lvMain.Items.Clear()

      Dim group As ListViewGroup
      'Automation Service Related validation items
      Me.WizardForm.ValidationItems = New ValidationItemsCollection

      group = New ListViewGroup(AutomationManager, AutomationManager)
      Me.AddItemToGroup(New BaseDataPathValidationItem(GlobalSettings.GlobalAppObject), group)

      Me.AddItemToGroup(New OptionsConfiguredValidationItem(GlobalSettings.GlobalAppObject), group)

      Me.lvMain.Groups.Add(group)

      'Load up base extension validation items
      Dim exten As IntegrationExtension
      For Each keyPair As KeyValuePair(Of String, WeldaVan.Extensibility.BaseExtension) In _
      GlobalSettings.IntegrationExtensionFactory.Extensions
         'If this extension doesn't inherit form the main extension interface then don't process it.
         exten = TryCast(keyPair.Value, IntegrationExtension)
         ' Extensions that are not an IntegrationExtension have no validation items.
         If exten Is Nothing Then
            Continue For
         End If

         group = New ListViewGroup(exten.GetPluginName(), exten.GetPluginName())

         Dim validationItems As List(Of ValidationItem)
         ' GetValidationItems must return a List(Of ValidationItem) or Nothing, otherwise this
         ' cast throws.
         validationItems = CType(exten.GetValidationItems(), List(Of ValidationItem))

         If Not validationItems Is Nothing Then
            'Found a test, lets add it.
            For Each validationItem As ValidationItem In validationItems
               Me.AddItemToGroup(validationItem, group)
            Next
         End If

         'Only create a group if an extension has validation items.
         If Not validationItems Is Nothing AndAlso validationItems.Count > 0 Then
            Me.lvMain.Groups.Add(group)
         End If
      Next
   End Sub

   Private Sub AddItemToGroup(ByVal validationItem As ValidationItem, ByVal group As ListViewGroup)
      ' The item is registered under the group name, which is the plugin name or
      ' AutomationManager.
      Me.WizardForm.ValidationItems.AddItem(group.Name, validationItem)
      Dim listItem As ListViewItem = group.Items.Add(validationItem.Name)
      Me.lvMain.Items.Add(listItem)
      listItem.Group = group
      listItem.ImageIndex = 0
      ' ProcessTests reads the ValidationItem back from Tag.
      listItem.Tag = validationItem
      ' This empty sub-item creates the Result column cell that UpdateListItem writes at index 1.
      listItem.SubItems.Add("")
   End Sub

   ''' <summary>
   ''' Processes the tests.
   ''' </summary>
   Private Sub ProcessTests()
      ' The body touches lvMain and WizardForm, so it is marshalled to the UI thread. The worker
      ' thread started in OnSetActive only waits in Invoke until every test has finished.
      If Me.InvokeRequired = True Then
         Dim invoker As New Action(AddressOf ProcessTests)
         Me.Invoke(invoker)
         Exit Sub
      End If
      Dim lastErrorCount As Integer
      Dim currentErrorCount As Integer
      Dim imageIndex As Integer

      'Set the final error count to 0 in perparation for processes tests.
      Me.WizardForm.FinalErrorCount = 0

      Dim validationItem As ValidationItem
      For Each listItem As ListViewItem In Me.lvMain.Items
         validationItem = CType(listItem.Tag, ValidationItem)

         Try
            validationItem.Run()

            ' This is the count before any automatic fix. It is compared with the count after the
            ' re-run to report how many issues were fixed.
            lastErrorCount = validationItem.ErrorList.Count
            'Auto Apply Default Solution.
            'If the property auto apply solution is set then auto apply the first solution for each error
            If lastErrorCount > 0 AndAlso Me.WizardForm.AutoApplyDefaultSolution = True Then
               For Each errItem As ValidationErrorItem In validationItem.ErrorList
                  'Run through all solutions that have an auto apply priority attribute,
                  'if found process it
                  For Each solution As SolutionItem In (From x In errItem.AvailableSolutions
                                                       Where x.AutoApplyPriority > 0
                                                       Order By x.AutoApplyPriority)
                     Try
                        solution.ApplySolution()
                     Catch ex As Exception
                     End Try
                  Next
               Next

               'Re-run this test
               validationItem.Run()
            End If

            currentErrorCount = validationItem.ErrorList.Count
            ' This sums the errors left after the fixes. An item whose Run throws is counted as one
            ' error in the Catch block.
            Me.WizardForm.FinalErrorCount += currentErrorCount
            Dim text As String = ""
            Select Case validationItem.ErrorList.Count
               Case Is = 0
                  text = "Passed."
                  imageIndex = 1
               Case Is = 1
                  text = "There was an error."
                  imageIndex = 2
               Case Else
                  text = "There were " & validationItem.ErrorList.Count & " errors."
                  imageIndex = 2
            End Select

            'Add in comment about solution being applied automatically
            If currentErrorCount < lastErrorCount Then
               Select Case lastErrorCount - currentErrorCount
                  Case Is = 1
                     text &= " " & CStr(lastErrorCount - currentErrorCount) & " issue was fixed automatically."

                  Case Else
                     text &= " " & CStr(lastErrorCount - currentErrorCount) & " issues were fixed automatically."
               End Select
            End If

            Me.UpdateListItem(listItem, text, imageIndex)
         Catch ea As Exception
            GlobalSettings.GlobalAppObject.GetLogger.WriteLine(ExceptionManager.ProcessException(ea).ToString)
            ' The exception message goes in the Result column with the failure icon.
            Me.WizardForm.FinalErrorCount += 1
            Me.UpdateListItem(listItem, ea.Message, 2)
         End Try

         ' Every test runs on the UI thread, so this lets the list repaint each result as it
         ' arrives.
         Application.DoEvents()
      Next

      Me.WizardForm.SetWizardButtons(WeldaVan.UI.Forms.WizardButton.Next)
      Me.WizardForm.SetCancelEnabled(True)
      Me.WizardForm.RefreshErrorList()
      _testsRun = True
   End Sub

   Private Sub UpdateListItem(ByVal ao_listItem As ListViewItem, ByVal as_text As String, _
                              ByVal ai_imageIndex As Integer)
      ao_listItem.SubItems.Item(1).Text = as_text
      ao_listItem.ImageIndex = ai_imageIndex
   End Sub

   ''' <summary>
   ''' Returns the Wizard form as a suggested type.
   ''' </summary>
   Public Shadows ReadOnly Property WizardForm() As ValidationWizard
      Get
         ' This throws if the hosting wizard is not a ValidationWizard.
         Return CType(MyBase.WizardForm, ValidationWizard)
      End Get
   End Property

End Class
