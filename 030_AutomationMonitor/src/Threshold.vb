' Turns a threshold string such as "80%" or "1.5 GB" into either a percentage or a byte count, and
' tests a current/total reading against it.
Option Explicit On 

Public Class Threshold
    Enum ThresholdType
        Bytes
        Percentage
    End Enum
    Public Property Type As ThresholdType
    Public Property Value As Double

    Public Sub New(as_value As String)
        ParseValueString(as_value)
    End Sub

    ''' <summary>
    ''' Leading digits and dots form the number and the rest is the unit, with an optional trailing
    ''' B. "1.5 GB" gives 1.5 and "G", so 1.5 × 1024³ = 1610612736 bytes, while "500" with no unit
    ''' gives 500 bytes.
    ''' </summary>
    Private Shared Function ParseSizeStringToBytes(as_value As String) As Double
        Dim ls_numeric As String = ""
        Dim ls_denomination As String = ""

        For i = 0 To as_value.Length - 1
            If Char.IsDigit(as_value.Chars(i)) OrElse as_value.Chars(i) = "." Then
                ls_numeric &= as_value.Chars(i)
            Else
                ls_denomination = as_value.Substring(i)
                Exit For
            End If
        Next

        ls_denomination = ls_denomination.Trim().ToUpper()
        If ls_denomination.EndsWith("B") Then ls_denomination = ls_denomination.Substring(0, ls_denomination.Length - 1)

        If ls_denomination <> "" Then
            Select Case ls_denomination
                Case "K"
                    Return CDbl(ls_numeric) * 1024
                Case "M"
                    Return CDbl(ls_numeric) * 1024 * 1024
                Case "G"
                    Return CDbl(ls_numeric) * 1024 * 1024 * 1024
                Case "T"
                    Return CDbl(ls_numeric) * 1024 * 1024 * 1024 * 1024
            End Select
        Else : Return CDbl(ls_numeric)
        End If
    End Function

    Private Sub ParseValueString(as_value As String)
        as_value = as_value.Trim()

        If as_value.EndsWith("%") Then
            Type = ThresholdType.Percentage
            Value = CDbl(as_value.Substring(0, as_value.Length - 1))
        Else
            Type = ThresholdType.Bytes
            Value = ParseSizeStringToBytes(as_value)
        End If
    End Sub

    Public Function IsOverThreshold(al_current As Long, al_total As Long) As Boolean

        If Type = ThresholdType.Percentage Then
            ' The percentage is rounded to a whole number before comparing: 850 of 1000 gives 85,
            ' which meets an 80% threshold. al_total must be non-zero.
            Return CInt((al_current / al_total) * 100) >= Value
        Else
            Return al_current >= Value
        End If
    End Function

    Public Overrides Function ToString() As String
        If Type = ThresholdType.Percentage Then
            Return Value & "%"
        Else
            Return BytesToGBs(CLng(Value)) & " GB"
        End If
    End Function

    Public Shared Function BytesToGBs(al_bytes As Long) As Double
        ' Rounds to two decimals, so 1610612736 bytes becomes 1.5.
        Return Math.Round((al_bytes / 1024 / 1024 / 1024), 2).ToString()
    End Function
End Class
