' Holds an account's credit status and checks it against configured flags that suppress individual
' warnings. DisplayWarnings checks on stop, then closed, then the credit limit, and stops after
' the first message it shows. EnsureSalesOrderConfirmationAllowed throws instead of showing a
' message. Both read the same cached suppression characters.
Imports System.Windows.Forms

Public Class CreditCheckResult : Inherits BaseObject
    Public Property OperatingCompany As String
    Public Property SalesLedger As String

    Public Property OnStop As Boolean

    ''' <summary>
    ''' Indicates whether the account is closed.
    ''' </summary>
    ''' <remarks>A Closed account will have been flagged on the integration database by the ERP Client.</remarks>
    Public Property Closed As Boolean

    ''' <summary>
    ''' Indicates the credit limit for the account.
    ''' </summary>
    ''' <remarks>This value is maintained in the ERP accounts system, and is the 'Sage and ERP' credit limit, </remarks>
    Public Property CreditLimit As Decimal
    Public Property Balance As Decimal
    Public Property RequestedValue As Decimal

    Public Sub New()
        MyBase.New(App.SharedInstance)
    End Sub

    Public Sub New(appObject As App)
        MyBase.New(appObject)
    End Sub

    ''' <summary>
    ''' Stays Nothing until the first call below, after which the system option is not read again
    ''' for this instance.
    ''' </summary>
    Private _warnings As Char() = Nothing
    Protected Overridable Function GetSuppressedStatusWarnings() As Char()
        If _warnings Is Nothing Then
            ' Each character of the option is a separate flag: S suppresses the on-stop warning, C
            ' the closed warning and L the credit-limit warning.
            _warnings = AppObject.GetPsSystem().GetSystemOption("supress account status warnings").ToArray()
        End If
        Return _warnings
    End Function

    Public Overridable Function DisplayWarnings() As Boolean

        If Me.OnStop And (Not GetSuppressedStatusWarnings().Contains("S"c)) Then
            MessageBox.Show(UI.Config.ParentForm, "This account is currently on stop", UI.Config.ApplicationTitle, MessageBoxButtons.OK, MessageBoxIcon.Information)
            Return True
        End If

        If Closed And (Not GetSuppressedStatusWarnings().Contains("C"c)) Then
            MessageBox.Show(UI.Config.ParentForm, "This account has been closed.", UI.Config.ApplicationTitle, MessageBoxButtons.OK, MessageBoxIcon.Information)
            Return True
        End If
        ' A zero limit skips the limit check. Otherwise the requested value is counted in: balance
        ' 900 plus 200 requested gives 1100, above a limit of 1000, so the warning shows unless L
        ' is suppressed.
        If Me.CreditLimit = 0 Then
            Return True
        ElseIf ((Me.Balance + Me.RequestedValue) > Me.CreditLimit) AndAlso (Not GetSuppressedStatusWarnings().Contains("L"c)) Then
            MessageBox.Show(UI.Config.ParentForm, "This account is over its credit limit.", UI.Config.ApplicationTitle, MessageBoxButtons.OK, MessageBoxIcon.Information)
            Return True
        End If

        Return True
    End Function

    Public Overridable Sub EnsureSalesOrderConfirmationAllowed()
        ' Blocks only when all three hold: the account is on stop, S is not suppressed, and this
        ' operating company's option is not "1".
        If Me.OnStop AndAlso (Not GetSuppressedStatusWarnings().Contains("S"c)) AndAlso AppObject.GetPsSystem().GetSystemOption("allow orders confirmation to on-stop accounts", Me.OperatingCompany) <> "1" Then
            Throw New ApplicationException("The sales order cannot be confirmed because the sales ledger " & Me.SalesLedger & " for operating company " & Me.OperatingCompany & " is on stop.")
        End If
    End Sub

    Protected Overrides Function GetNewInternalObject() As Object
        Return Nothing
    End Function

End Class
