' Decides whether a quote may be created for a sales ledger account by running a credit check
' through the CRM integration extension for the operating company. A blank account skips the check
' and is allowed. Otherwise the extension id is resolved for opco and loaded from a factory, which
' the Using block disposes. The check's DisplayWarnings result becomes the answer. A missing
' extension, or an ArgumentException or ApplicationException from the check, shows an error box
' and returns False. Any other exception goes to HandleError and also returns False.
Namespace CrmCore
<ComClass(QuoteHelper.ClassId, QuoteHelper.InterfaceId, QuoteHelper.EventsId)> _
Public Class QuoteHelper

    Public Const ClassId As String = "38af4ac3-3716-49f5-b2c7-6fe193c70aa7"
    Public Const InterfaceId As String = "6ca8bd94-6c3d-4230-8ad6-f4e9baa4dc54"
    Public Const EventsId As String = "df66dcaa-df3b-4b71-8a37-ffc45f17a678"

    Public Sub New()
        MyBase.New()
    End Sub

    Public Function PerformCreditCheckForQuoteCreation(ByVal opco As String, ByVal sledgerId As String, ByVal divno As Integer) As Boolean
        Try
            ' VB's Trim turns Nothing into "", so a Nothing or whitespace-only account also
            ' returns True without any check.
            If Trim(sledgerId) = "" Then Return True

            Using extFactory As New WeldaVan.Integration.IntegrationExtensionFactory(SharedInstance)
                Dim integrationExtensionId As String = SharedInstance.GetPsSystem().GetExtensionID(opco, Database.ConnectionModule.CRM)
                ' If GetExtension returns Nothing or the object is not an IntegrationExtension,
                ' the result here is Nothing or an InvalidCastException caught by the outer
                ' handler.
                Dim integrationExtension As WeldaVan.Integration.IntegrationExtension = CType(extFactory.GetExtension(integrationExtensionId), WeldaVan.Integration.IntegrationExtension)

                If integrationExtension Is Nothing Then
                    MessageBox.Show(WeldaVan.UI.Config.ParentForm, "Failed to load extension to perform credit checks.", WeldaVan.UI.Config.ApplicationTitle, MessageBoxButtons.OK, MessageBoxIcon.Error)
                    Return False
                End If

                Try
                    ' Checks the account with an amount of zero and returns the DisplayWarnings
                    ' result as the method's answer.
                    Return integrationExtension.GetSalesLedgerFactory.GetCheckCredit(opco, sledgerId, 0D).DisplayWarnings
                Catch ex As ArgumentException
                    MessageBox.Show(WeldaVan.UI.Config.ParentForm, ex.Message, WeldaVan.UI.Config.ApplicationTitle, MessageBoxButtons.OK, MessageBoxIcon.Error)
                    Return False
                Catch aex As ApplicationException
                    MessageBox.Show(WeldaVan.UI.Config.ParentForm, aex.Message, WeldaVan.UI.Config.ApplicationTitle, MessageBoxButtons.OK, MessageBoxIcon.Error)
                    Return False
                End Try

            End Using
        Catch ex As Exception
            WeldaVan.UI.ErrorHandler.ExceptionManager.HandleError(ex)
            Return False
        End Try
    End Function
End Class
End Namespace
