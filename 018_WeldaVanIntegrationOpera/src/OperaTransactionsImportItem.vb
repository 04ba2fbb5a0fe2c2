' Base for transaction imports that only create new records and block deletions, using a from/to
' range that can advance automatically. For AutoIncrement ranges, InitialiseImportItem compares
' the reference stored in a system option with the next increment from IncrementManager. It then
' writes the From/To range into settings and keeps a starting point in _fromAutoRange. OnFinished
' saves that starting point back, so InitialiseImportItem must run first in each import.
Imports WeldaVan.Import

Public MustInherit Class OperaTransactionsImportItem
	Inherits OperaImportItem

	''' <summary>
	''' Starting reference for the next run. It is set in InitialiseImportItem and persisted by
	''' OnFinished; when it is empty, nothing is persisted.
	''' </summary>
	Private _fromAutoRange As String

	Protected MustOverride Function GetAutoRangeSystemOptionName() As String
	Protected MustOverride Function GetLogSection() As String
	Protected MustOverride Function GetTransactionType() As TransactionType

	Public Sub New(  appObject As WeldaVan.App )
		MyBase.New( appObject )

		MyBase.PerformCataloguePriorityChecks = False
		MyBase.ImportProperties = ImportProperties.CreateNewRecords Or ImportProperties.PreventDeletions
	End Sub

	Protected Overrides Function GetNewIntegrationItemSettings() As WeldaVan.Integration.IntegrationItemSettings
		Return New FromToImportItemSettings(AppObject)
	End Function


	Private Function GetIntegrationItemSettings() As WeldaVan.Import.FromToImportItemSettings
		Return CType(MyBase.GetIntegrationItemSettings(), FromToImportItemSettings)
	End Function

	Protected Overrides Sub OnFinished(e As EventArgs)

		MyBase.OnFinished(e)
		
		' A stopped run, an empty value or a non-AutoIncrement range leaves the stored starting
		' point unchanged, so the next run starts from the same reference again.
		If Not StopRequested AndAlso _fromAutoRange <> "" AndAlso GetIntegrationItemSettings().RangeType = RangeType.AutoIncrement Then
			AppObject.GetPsSystem().SetSystemOption( GetAutoRangeSystemOptionName(), OperatingCompany, _fromAutoRange )
			AppObject.GetLogger().WriteLine( "AutoRange set to: " + _fromAutoRange, GetLogSection() )

			GetIntegrationItemSettings().From = _fromAutoRange
		    GetIntegrationItemSettings().SaveSettings()
		End If
	End Sub


   Public Overrides Sub InitialiseImportItem()
		MyBase.InitialiseImportItem()
        Select Case GetIntegrationItemSettings().RangeType
            Case RangeType.AutoIncrement
                Dim autoIncrementManager As IncrementManager
                Dim currentIncrement As String
                Dim nextIncrement As String
                Dim forceIncrement As Boolean
                autoIncrementManager = New IncrementManager(AppObject, AppObject.GetConnectionFactory().GetConnectionManager(OperatingCompany, ConnectionModule).ConnectionName)
                currentIncrement = Trim(AppObject.GetPsSystem().GetSystemOption(GetAutoRangeSystemOptionName(), OperatingCompany))
                    nextIncrement = Trim(autoIncrementManager.GetNextIncrement(GetTransactionType()))
                    ' This is a string comparison, so it follows numeric order only for references
                    ' with the same prefix and width. An empty current value never tests less and
                    ' falls through to the ElseIf.
                    If nextIncrement < currentIncrement Then
                        OnMessage("The increment set in Opera has changed, the import will attempt to compensate.  Please verify that all data has been imported.")
                        forceIncrement = True
                    ElseIf currentIncrement = "" Then
                        currentIncrement = nextIncrement
                        forceIncrement = True
                        OnMessage("This is the first time the AutoRange has been run on the invoices tab.  Please verify that all data has been imported.")
                    End If
                    'only change from range if it falls outside of our high hundred
                    If Not forceIncrement Then
                        ' Normal case: the range runs from the stored reference to the next
                        ' increment. After a finished run, the next increment becomes the stored
                        ' reference.
                        _fromAutoRange = nextIncrement

                        GetIntegrationItemSettings().From = currentIncrement
                        GetIntegrationItemSettings().To = nextIncrement
                        GetIntegrationItemSettings().SaveSettings()
                    Else

                        'we need to add 100,000 to the 'from' value
                        'e.g SIN5001023 = SIN5101023
                        Dim tempFrom As Integer
                        tempFrom = GetNumericPart(currentIncrement)
                        ' Trace: for "SIN5001023" the digits start at index 3, so fromWidth is 7.
                        ' 5001023 + 100000 = 5101023 still fits in 7 digits, giving To =
                        ' "SIN5101023". If the sum needs more digits than fromWidth, the number
                        ' becomes all nines, e.g. 9999999.
                        Dim fromWidth As Integer = currentIncrement.Length - GetStartOfNumericPart(currentIncrement)
                        If (tempFrom + 100000).ToString().Length <= fromWidth Then
                            tempFrom = tempFrom + 100000
                        Else
                            tempFrom = CLng("".PadRight(fromWidth, "9"c))
                        End If
                        Dim refFrom As String
                        refFrom = Left(currentIncrement, GetStartOfNumericPart(currentIncrement))
                        refFrom &= tempFrom.ToString().PadLeft(fromWidth, "0"c)
                        GetIntegrationItemSettings().From = currentIncrement
                        GetIntegrationItemSettings().To = refFrom
                        GetIntegrationItemSettings().SaveSettings()

                        Dim tempTo As Integer
                        tempTo = GetNumericPart(nextIncrement)
                        If tempTo - 100000 > 0 Then
                            tempTo = tempTo - 100000
                        Else
                            tempTo = 0
                        End If
                        Dim refTo As String
                        ' The prefix length comes from the digit count of the parsed number. For
                        ' "SIN5001023" the value 5001023 has 7 digits, so the prefix is "SIN",
                        ' tempTo is 4901023 and refTo is "SIN4901023". Leading zeros shorten the
                        ' parsed value and so lengthen the prefix.
                        refTo = Left(nextIncrement, nextIncrement.Length - GetNumericPart(nextIncrement).ToString().Length)
                        refTo &= tempTo.ToString().PadLeft(nextIncrement.Length - refTo.Length, "0"c)
                    _fromAutoRange = refTo
                    End If

        End Select
        ' Settings are saved again for every range type, not just AutoIncrement.
        GetIntegrationItemSettings().SaveSettings()
    End Sub

	''' <summary>
	''' Parses everything from the first digit onwards as a Long. A non-digit after that point, as
	''' in "SIN2A0000", throws.
	''' </summary>
	Private Function GetNumericPart(as_reference As String) As Long
        Dim numericPart As String
        numericPart = as_reference.Substring(GetStartOfNumericPart(as_reference))
        If IsNumeric(numericPart) Then
            Return CType(numericPart, Long)
        Else
            Throw New InvalidOperationException("The increment number can only contain numbers after the first number e.g. SIN2A0000 is not valid.")
        End If
    End Function

    ''' <summary>
    ''' Returns the index of the first digit character. A reference with no digit gives 0, so the
    ''' whole string is then treated as the numeric part.
    ''' </summary>
    Private Function GetStartOfNumericPart(as_reference As String) As Integer

        For i As Integer = 0 To as_reference.Length - 1
            If IsNumeric(as_reference.Chars(i)) Then
                Return i
            End If
        Next i
        'should never come here
        Return 0
    End Function
End Class
