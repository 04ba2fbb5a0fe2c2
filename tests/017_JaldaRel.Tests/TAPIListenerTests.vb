''' <summary>
''' The listener on the stand-in line: the line events reach the plug-in's listener events with the
''' settings the configuration dialog saves applied.
''' </summary>
Public Class TAPIListenerTests

    Private Function StartListener(ByVal as_ext As String) As TAPIListener
        ' The dialling settings are written under "JaldaRel" plus the extension before initObject,
        ' so the listener starts with them: an outside-line prefix of 9, the prefix stripped on
        ' incoming calls, and four-digit internal numbers.
        SaveSetting("JaldaRel" & as_ext, "Dialling", "ExternalPrefix", "9")
        SaveSetting("JaldaRel" & as_ext, "Dialling", "StripPrefixOnIncoming", "1")
        SaveSetting("JaldaRel" & as_ext, "Dialling", "InternalNumberLength", "4")
        Dim lo_listener As New TAPIListener()
        lo_listener.initObject(as_ext)
        Return lo_listener
    End Function

    <Fact>
    Public Sub IncomingCallIsOfferedAnsweredAndEndedWithThePrefixStripped()
        Dim lo_listener As TAPIListener = StartListener("IncomingTest")
        Dim ls_offered As String = Nothing, ls_connected As String = Nothing
        Dim lb_incoming As Boolean, lb_disconnected As Boolean
        AddHandler lo_listener.Offering, Sub(ByRef l As Integer, ByRef c As Integer, ByRef n As String) ls_offered = n
        AddHandler lo_listener.Connected, Sub(ByRef l As Integer, ByRef c As Integer, ByRef i As Boolean, ByRef n As String)
                                              ls_connected = n
                                              lb_incoming = i
                                          End Sub
        AddHandler lo_listener.Disconnected, Sub(ByRef l As Integer, ByRef c As Integer) lb_disconnected = True

        etLine.Devices(0).IncomingCall("9015551234", "A Caller")
        ' The prefix 9 is stripped from "9015551234", so Offering receives "015551234".
        Assert.Equal("015551234", ls_offered)

        lo_listener.answerCall()
        ' Connected passes True for an incoming call, together with the already-stripped number.
        Assert.Equal("015551234", ls_connected)
        Assert.True(lb_incoming)

        etLine.Devices(0).RemoteHangup()
        Assert.True(lb_disconnected)
    End Sub

    <Fact>
    Public Sub DiallingAddsThePrefixToOutsideNumbersAndRefusesWhileACallIsActive()
        Dim lo_listener As TAPIListener = StartListener("DialTest")
        Dim ls_ringback As String = Nothing
        AddHandler lo_listener.Ringback, Sub(ByRef l As Integer, ByRef c As Integer, n As String) ls_ringback = n

        ' Dialling an outside number returns 0, and Ringback reports it as dialled, without the
        ' prefix.
        Assert.Equal(0, lo_listener.dialNumber("015551234"))
        Assert.Equal("015551234", ls_ringback)
        ' A second dial while the first call is still up is refused with -2.
        Assert.Equal(-2, lo_listener.dialNumber("1234"))

        lo_listener.hangupCall()
        ' After the hangup, dialling is accepted again. "1234" has the internal length of 4, and
        ' Ringback reports it unchanged.
        Assert.Equal(0, lo_listener.dialNumber("1234"))
        Assert.Equal("1234", ls_ringback)
        lo_listener.hangupCall()
    End Sub

End Class
