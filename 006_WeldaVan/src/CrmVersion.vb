''' <summary>
''' Represents the CRM application version.
''' </summary>
Public Class CrmVersion
    Implements IComparable(Of CrmVersion)

    Private _major As Integer
    Private _minor As Integer
    Private _patch As Integer
    Private _ebf As Integer
    Private _preview As Integer
    Private _beta As Integer

    ReadOnly Property Major As Integer
        Get
            Return _major
        End Get
    End Property

    ReadOnly Property Minor As Integer
        Get
            Return _minor
        End Get
    End Property

    ReadOnly Property Patch As Integer
        Get
            Return _patch
        End Get
    End Property

    ReadOnly Property Ebf As Integer
        Get
            Return _ebf
        End Get
    End Property

    ReadOnly Property Preview As Integer
        Get
            Return _preview
        End Get
    End Property

    ReadOnly Property Beta As Integer
        Get
            Return _beta
        End Get
    End Property

    ''' <summary>
    ''' Whether or not this is a beta version.
    ''' </summary>
    ReadOnly Property IsBeta As Boolean
        Get
            Return _beta > 0
        End Get
    End Property

    ''' <summary>
    ''' Whether or not this is a preview version.
    ''' </summary>
    ReadOnly Property IsPreview As Boolean
        Get
            Return _preview > 0
        End Get
    End Property

    ''' <summary>
    ''' Whether or not this is an "ebf" version, ie. a hotfix.
    ''' </summary>
    ReadOnly Property IsEbf As Boolean
        Get
            Return _ebf > 0
        End Get
    End Property

    ''' <summary>
    ''' The 'patch' version is everything in the third component when written like [major].[minor].[patch] Ebf [ebf] besides patch and ebf.
    '''
    ''' For normal versions this is simply the patch. For beta/preview version it represents the additional information in a way that it is still alway increasing.
    ''' </summary>
    Private ReadOnly Property InternalPatch As Integer
        Get
            Dim patchValue As Integer = Patch

            If IsBeta Then
                ' This offsets beta numbers by 600 and preview numbers by 400, so that within one
                ' major.minor a beta ranks above a preview and both rank above patches below 400.
                ' For example, Beta 3 gives 603.
                patchValue = 600 + Beta
            ElseIf IsPreview Then
                patchValue = 400 + Preview
            End If

            Return patchValue
        End Get

    End Property

    ''' <summary>
    ''' A string containing any dot is parsed as the display form, and anything else as the packed
    ''' numeric form.
    ''' </summary>
    Public Sub New(versionString As String)
        If versionString.Contains(".") = True Then
            ParseDisplayString(versionString)
        Else
            ParseVersionString(versionString)
        End If
    End Sub

    ''' <summary>
    ''' Parse a numeric version string into this version.
    ''' </summary>
    Private Sub ParseVersionString(versionString As String)
        ' The packed form is fixed width from the right: 3 digits of ebf, 3 of patch, 2 of minor,
        ' and the rest is major. For example, "1002005001" gives 10.2.5 EBF 1. Fewer than 9
        ' characters throws.
        _ebf = CInt(versionString.Substring(versionString.Length - 3, 3))
        _patch = CInt(versionString.Substring(versionString.Length - 6, 3))
        _minor = CInt(versionString.Substring(versionString.Length - 8, 2))
        _major = CInt(versionString.Substring(0, versionString.Length - 8))

        ' Previews and betas are packed under the previous minor, so the minor is moved forward
        ' again, and minor 99 rolls over into the next major. For example, "1099601000" gives
        ' 11.0.0 Beta 1.
        If _patch > 400 Then
            If _patch >= 600 Then
                _beta = _patch - 600
            Else
                _preview = _patch - 400
            End If

            _patch = 0
            If _minor = 99 Then
                _major += 1
                _minor = 0
            Else
                _minor += 1
            End If
        End If
    End Sub

    ''' <summary>
    ''' Parse a formatted version string like "[major].[minor].[patch] [beta] [ebf]" into this version.
    ''' </summary>
    Private Sub ParseDisplayString(versionString As String)
        Dim versionSplit = versionString.Split("."c)

        If Not versionSplit.Length = 3 Then
            Throw New FormatException("Expected three version sections in '" & versionString & "'")
        End If

        _major = CInt(versionSplit(0))
        _minor = CInt(versionSplit(1))

        If versionSplit(2).Contains(" ") Then
            ' The accepted forms are "p", "p EBF n", "p Beta n", "p Preview n" and "p Beta|Preview
            ' n EBF m". Repeated spaces are ignored.
            Dim patchSplit = versionSplit(2).Split(New String() {" "}, StringSplitOptions.RemoveEmptyEntries)
            _patch = CInt(patchSplit(0))

            ' With five tokens, the EBF part must come after the beta or preview part.
            If patchSplit.Length = 5 Then
                Select Case patchSplit(1)
                    Case "Beta" : _beta = CInt(patchSplit(2))
                    Case "Preview" : _preview = CInt(patchSplit(2))
                    Case Else : Throw New FormatException("Expected Beta or Preview in '" & versionString & "'")
                End Select

                If Not patchSplit(3) = "EBF" Then
                    Throw New FormatException("EBF string not found in '" & versionString & "'")
                End If

                _ebf = CInt(patchSplit(4))
            Else
                Select Case patchSplit(1)
                    Case "EBF" : _ebf = CInt(patchSplit(2))
                    Case "Beta" : _beta = CInt(patchSplit(2))
                    Case "Preview" : _preview = CInt(patchSplit(2))
                    Case Else : Throw New FormatException("Unexpected " & patchSplit(1) & " in '" & versionString & "'")
                End Select
            End If
        Else
            _patch = CInt(versionSplit(2))
        End If

    End Sub

    ''' <summary>
    ''' Format this version into a readable string.
    ''' </summary>
    Public Overrides Function ToString() As String
        Dim stringBuilder As New Text.StringBuilder(Major & "." & Minor & "." & Patch)

        If IsBeta Then
            stringBuilder.Append(" Beta " & Beta)
        ElseIf IsPreview Then
            stringBuilder.Append(" Preview " & Preview)
        End If

        If IsEbf Then
            stringBuilder.Append(" EBF " & Ebf)
        End If

        Return stringBuilder.ToString()
    End Function

    ''' <summary>
    ''' Format this version into either a readable string or an numeric string.
    ''' </summary>
    Public Overloads Function ToString(forDisplay As Boolean) As String
        If forDisplay Then
            Return ToString()
        Else
            Return CType(Me, Integer).ToString()
        End If
    End Function

    Public Shared Narrowing Operator CType(version As Integer) As CrmVersion
        Return New CrmVersion(version.ToString())
    End Operator

    Public Shared Narrowing Operator CType(version As CrmVersion) As Integer
        Dim minorPart = version.Minor
        Dim majorPart = version.Major

        ' This is the inverse of the parser's minor shift. For example, 10.3.0 Preview 2 EBF 5
        ' packs as 10 02 402 005, which is 1002402005.
        If version.InternalPatch >= 400 Then
            If minorPart = 0 Then
                majorPart -= 1
                minorPart = 99
            Else
                minorPart -= 1
            End If
        End If

        ' Minor must fit 2 digits, and patch and ebf must fit 3, or the value will not parse back
        ' the same. Majors of 22 and above exceed Integer, and CInt throws.
        Return CInt(majorPart.ToString() & minorPart.ToString().PadLeft(2, "0"c) & version.InternalPatch.ToString().PadLeft(3, "0"c) & version.Ebf.ToString.PadLeft(3, "0"c))
    End Operator

    ''' <summary>
    ''' Compare 2 versions.
    ''' </summary>
    Public Function CompareTo(other As CrmVersion) As Integer Implements IComparable(Of CrmVersion).CompareTo
        ' Within one major.minor, betas and previews sort below the release and its patches, as in
        ' the packed form. InternalPatch is then compared, so the offsets decide among them.
        Dim majorCompare As Integer = Major.CompareTo(other.Major),
            minorCompare As Integer = Minor.CompareTo(other.Minor),
            releaseCompare As Integer = (other.InternalPatch >= 400).CompareTo(InternalPatch >= 400),
            patchCompare As Integer = InternalPatch.CompareTo(other.InternalPatch),
            ebfCompare As Integer = Ebf.CompareTo(other.Ebf)

        If majorCompare <> 0 Then Return majorCompare
        If minorCompare <> 0 Then Return minorCompare
        If releaseCompare <> 0 Then Return releaseCompare
        If patchCompare <> 0 Then Return patchCompare
        If ebfCompare <> 0 Then Return ebfCompare

        Return 0
    End Function
End Class
