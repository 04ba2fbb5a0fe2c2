' Lets COM callers hand CRM records to Outlook. FormatTemplate fills a resource HTML template with
' record fields and links. The result either becomes the RTF body of a new appointment or task
' item opened through Outlook interop, or the HTML body of a mail handed to an external sender
' executable. The mail paths fill an EmailConfiguration, store it with setEmailConfig, then start
' the executable with the text from saveXMLConfiguration, optionally plus a flag. CreateEmail also
' appends the user's default Outlook signature, which GetSignature finds by walking the registry
' from the installed Outlook version to the default profile's signature file. Every public entry
' point except SendEmail sends exceptions to the shared ExceptionManager instead of raising them.
Imports WeldaVan.CrmCore.Resources
Imports WeldaVan.UI
Imports System
Imports System.Collections.Generic
Imports System.Linq
Imports System.Text
Imports System.Diagnostics
Imports System.IO
Imports System.Runtime.InteropServices
Imports Telerik.WinForms.Documents.FormatProviders.Html
Imports Telerik.WinForms.Documents.FormatProviders.Rtf

Namespace CrmCore.Office
''' <summary>
''' ClassId, InterfaceId and EventsId below supply the COM class, interface and event GUIDs for
''' ComClass, so changing any of them changes the identity that COM clients bind to.
''' </summary>
<ComClass(Outlook.ClassId, Outlook.InterfaceId, Outlook.EventsId)> _
<ComVisible(True)> _
Public Class Outlook

    Public Const ClassId As String = "2c896f11-4c34-4c9d-ba02-95dbf5879487"

    Public Const InterfaceId As String = "4193bc2f-2a9e-4f06-b9b3-e052d81a82f1"

    Public Const EventsId As String = "17d984bf-7cb7-4ddd-8689-3a74129e9eb6"


    ''' <summary>
    ''' Converts HTML to RTF for use in Outlook.
    ''' </summary>
    ''' <param name="html">The HTML.</param>
    ''' <returns>The RTF.</returns>
    Private Shared Function HtmlToRtf(html As String) As String
        Dim provider As New RtfFormatProvider()

        ' The HTML is parsed into a Telerik document model, and that model is written back out as
        ' an RTF string; no Outlook object is involved here.
        Return provider.Export(New HtmlFormatProvider().Import(html))
    End Function

    ''' <summary>
    ''' Formats templates.
    ''' </summary>
    ''' <param name="taskType">Type of the task.</param>
    ''' <param name="taskVerb">The task verb.</param>
    ''' <param name="objectType">Type of the object.</param>
    ''' <param name="objectId">The object identifier.</param>
    ''' <param name="description">The description.</param>
    ''' <param name="memo">The memo.</param>
    ''' <param name="contact">The contact.</param>
    ''' <param name="division">The division.</param>
    ''' <param name="recallDate">The recall date.</param>
    Private Shared Function FormatTemplate(taskType As String, taskVerb As String, objectType As String, objectId As String, description As String, memo As String, contact As String, division As String, recallDate As String) As String
        ' Placeholders are replaced one after another, so a field value that itself contains a
        ' later token is expanded too; for example, "{WEBLINK}" inside description becomes the web
        ' link, while tokens inside memo stay as they are because memo goes last. A blank
        ' recallDate yields "", and a value X yields " on X". A Nothing value removes its
        ' placeholder. Both links are fetched from the PsSystem instance for the same objectType
        ' and objectId.
        Return Resources.Resources.TaskEmailTemplate _
            .Replace("{TASKTYPE}", taskType) _
            .Replace("{TASKVERB}", taskVerb) _
            .Replace("{OBJECTTYPE}", objectType) _
            .Replace("{OBJECTID}", objectId) _
            .Replace("{CONTACT}", contact) _
            .Replace("{DIVISION}", division) _
            .Replace("{RECALLDATE}", If(String.IsNullOrWhiteSpace(recallDate), "", " on " + recallDate)) _
            .Replace("{CRMLINK}", CStr(App.SharedInstance.GetPsSystem().GetOpenRecordLink(PsSystem.RecordLinkType.System, objectType, objectId))) _
            .Replace("{DESCRIPTION}", description) _
            .Replace("{WEBLINK}", CStr(App.SharedInstance.GetPsSystem().GetOpenRecordLink(PsSystem.RecordLinkType.Web, objectType, objectId))) _
            .Replace("{RECALLTEXT}", memo)
    End Function

    Public Sub CreateAppointment(objectType As String, objectId As String, description As String, memo As String, contact As String, division As String, recallDate As String)
        Try
            Dim html As String = FormatTemplate("Appointment", "sent an appointment for a", objectType, objectId, description, memo, contact, division, recallDate)

            ' A new Outlook Application COM object is created on every call, and the new item is
            ' cast to the appointment interface.
            Dim item As Microsoft.Office.Interop.Outlook._AppointmentItem = CType(New Microsoft.Office.Interop.Outlook.Application().CreateItem(Microsoft.Office.Interop.Outlook.OlItemType.olAppointmentItem), Microsoft.Office.Interop.Outlook.AppointmentItem)

            item.Subject = description
            ' RTFBody takes raw bytes, so the RTF text is encoded as ASCII before it is assigned.
            item.RTFBody = Encoding.ASCII.GetBytes(HtmlToRtf(html))

            ' Passing False opens the item window non-modally, so this call returns before the
            ' user saves or closes it.
            item.Display(False)
        Catch ex As Exception
            WeldaVan.UI.ErrorHandler.ExceptionManager.HandleError(ex)
        End Try
    End Sub

    Public Sub CreateTask(objectType As String, objectId As String, description As String, memo As String, contact As String, division As String, recallDate As String)
        Try
            Dim html As String = FormatTemplate("Task", "sent a task for a", objectType, objectId, description, memo, contact, division, recallDate)

            ' Same flow as CreateAppointment, but the item type is olTaskItem and the result is
            ' cast to the task interface.
            Dim item As Microsoft.Office.Interop.Outlook._TaskItem = CType(New Microsoft.Office.Interop.Outlook.Application().CreateItem(Microsoft.Office.Interop.Outlook.OlItemType.olTaskItem), Microsoft.Office.Interop.Outlook.TaskItem)

            item.Subject = description
            item.RTFBody = Encoding.ASCII.GetBytes(HtmlToRtf(html))

            item.Display(False)
        Catch ex As Exception
            WeldaVan.UI.ErrorHandler.ExceptionManager.HandleError(ex)
        End Try
    End Sub

    Public Sub CreateNotification(objectType As String, objectId As String, description As String, memo As String, contact As String, division As String, recallDate As String)
        Try
            Dim html As String = FormatTemplate("Notification", "manually notified of a", objectType, objectId, description, memo, contact, division, recallDate)

            ' The recipient is left empty and the subject is the description plus a fixed suffix;
            ' CreateEmail handles its own errors, so this Catch only sees template failures.
            CreateEmail("", description & " - Prospect 365 Notification", html)
        Catch ex As Exception
            WeldaVan.UI.ErrorHandler.ExceptionManager.HandleError(ex)
        End Try
    End Sub

    Public Sub SendRecall(email As String, objectType As String, _
                              objectId As String, description As String, memo As String, contact As String, division As String, recallDate As String)
        Try

            ' The public wrapper adds error handling only; the real work is in _SendRecall.
            _SendRecall(email, objectType, objectId, description, memo, contact, division, recallDate)

        Catch ex As Exception
            WeldaVan.UI.ErrorHandler.ExceptionManager.HandleError(ex)
        End Try
    End Sub


    Private Sub _SendRecall(email As String, objectType As String, _
                                  objectId As String, description As String, memo As String, contact As String, division As String, recallDate As String)
        ' VB's Trim turns Nothing into "", so a null or whitespace-only address also returns
        ' without building a template or starting a process.
        If Trim(email) = "" Then Exit Sub

        Dim html As String = FormatTemplate("Recall", "assigned a", objectType, objectId, description, memo, contact, division, recallDate)

        ' getEmailConfig supplies the starting configuration, and the fields are then overwritten.
        ' Only this path sets ObjectId and ObjectType.
        Dim emailConfig As New ExternalOutlookMailSender.EmailConfiguration()
        Dim myEmailConfig = emailConfig.getEmailConfig()
        myEmailConfig.BodyType = "html"
        myEmailConfig.ToAddress = email
        myEmailConfig.CCAddress = ""
        myEmailConfig.Subject = description & " - Prospect 365 Recall"
        myEmailConfig.Body = html
        myEmailConfig.ObjectId = objectId
        myEmailConfig.ObjectType = objectType
        emailConfig.setEmailConfig(myEmailConfig)

        Dim processInfo As New ProcessStartInfo
        ' With shell execution off, getExePath must point to an executable that can be started
        ' directly.
        processInfo.UseShellExecute = False
        processInfo.FileName = emailConfig.getExePath
        ' The recall path appends the -save flag, unlike the -show flag that CreateEmail uses.
        processInfo.Arguments = emailConfig.saveXMLConfiguration + " -save"

        System.Diagnostics.Process.Start(processInfo)

    End Sub

    ''' <summary>
    ''' The body is sent exactly as given, with no signature. This method has no error handling of
    ''' its own, so exceptions reach the caller.
    ''' </summary>
    Public Sub SendEmail(email As String, subject As String, body As String)
        Dim emailConfig As New ExternalOutlookMailSender.EmailConfiguration()
        Dim myEmailConfig = emailConfig.getEmailConfig()
        myEmailConfig.BodyType = "html"
        myEmailConfig.ToAddress = email
        myEmailConfig.CCAddress = ""
        myEmailConfig.Subject = subject
        myEmailConfig.Body = body
        emailConfig.setEmailConfig(myEmailConfig)

        Dim processInfo As New ProcessStartInfo
        processInfo.FileName = emailConfig.getExePath
        processInfo.Arguments = emailConfig.saveXMLConfiguration

        System.Diagnostics.Process.Start(processInfo)
    End Sub

    Public Sub CreateShared(objectType As String, objectId As String, description As String, memo As String)
        Try
            Dim html As String = FormatTemplate("Shared", "shared a", objectType, objectId, description, memo, "", "", "")

            CreateEmail("", description & " - Prospect 365", html)
        Catch ex As Exception
            WeldaVan.UI.ErrorHandler.ExceptionManager.HandleError(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Starts the external sender with an HTML mail whose body is the message, a line break and the
    ''' default signature; GetSignature returns "" when none is found.
    ''' </summary>
    Public Shared Sub CreateEmail(email As String, subject As String, message As String, Optional userProperties As Dictionary(Of String, UserProperty) = Nothing)
        Try
            Dim externalEmailConfig As New ExternalOutlookMailSender.EmailConfiguration()
            Dim myEmailConfig = externalEmailConfig.getEmailConfig()

            With myEmailConfig
                .BodyType = "html"
                .ToAddress = email
                .CCAddress = ""
                .Subject = subject
                .Body = message & "<br/>" + GetSignature()

                ' Properties are copied only when the dictionary is non-null and non-empty;
                ' otherwise UserProperties keeps whatever getEmailConfig returned.
                If Not userProperties Is Nothing AndAlso userProperties.Count > 0 Then
                    Dim xtItems(userProperties.Count - 1) As ExternalOutlookMailSender.Models.UserProperty

                    ' Keys are walked in enumeration order, and each entry is copied into the
                    ' sender's own model type at the same index.
                    For i As Integer = 0 To userProperties.Count - 1
                        Dim item = userProperties(userProperties.Keys(i))
                        xtItems(i) = New ExternalOutlookMailSender.Models.UserProperty With {
                            .Name = item.Name,
                            .UserPropertyType = item.UserPropertyType,
                            .Value = item.Value
                        }
                    Next

                    .UserProperties = xtItems
                End If
            End With

            externalEmailConfig.setEmailConfig(myEmailConfig)

            Dim processInfo As New ProcessStartInfo
            processInfo.FileName = externalEmailConfig.getExePath
            ' The -show flag is appended to the saved configuration text.
            processInfo.Arguments = externalEmailConfig.saveXMLConfiguration + " -show"

            System.Diagnostics.Process.Start(processInfo)
        Catch ex As Exception
            WeldaVan.UI.ErrorHandler.ExceptionManager.HandleError(ex)
        End Try
    End Sub

    Private Shared Function GetSignature() As String
        ' The signature folder sits under the roaming application-data folder.
        Dim signatureFolder As String = Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData) & "\Microsoft\Signatures"

        Dim template As String = String.Empty

        Dim dirInfoRead As New DirectoryInfo(signatureFolder)
        ' A missing folder or a folder without .htm files leaves template empty, so the result is
        ' "".
        If dirInfoRead.Exists Then
            Dim filesHtm() As FileInfo = dirInfoRead.GetFiles("*.htm")

            If filesHtm.Length > 0 Then

                'get the defaultSignature selected in outlook just based the htm file names.
                Dim readBuffer As String
                Dim regStrDefaultSignature As String

                'get the values associated with the selected default signature
                readBuffer = CStr(Microsoft.Win32.Registry.GetValue("HKEY_CLASSES_ROOT\Outlook.Application\CurVer", "", Nothing))

                If readBuffer Is Nothing Then Return ""

                ' For example, "Outlook.Application.16" becomes "16.0", which is the Office
                ' version key used in the paths below.
                readBuffer = readBuffer.Replace("Outlook.Application.", "") + ".0"

                Dim defaultProfile As String = CStr(Microsoft.Win32.Registry.GetValue(String.Format("HKEY_CURRENT_USER\Software\Microsoft\Office\{0}\Outlook", readBuffer), "DefaultProfile", Nothing))

                If defaultProfile Is Nothing Then Return ""

                ' A binary value under a fixed subkey of the default profile names the account
                ' subkey that holds the signature setting.
                Dim buffer2 As Byte() = CType(Microsoft.Win32.Registry.GetValue(String.Format("HKEY_CURRENT_USER\Software\Microsoft\Office\{0}\Outlook\Profiles\{1}\9375CFF0413111d3B88A00104B2A6676", readBuffer, defaultProfile), "{ED475418-B0D6-11D2-8C3B-00104B2A6676}", Nothing), Byte())

                If buffer2 Is Nothing Then Return ""

                Array.Reverse(buffer2)

                ' The bytes are reversed and hex-encoded without separators; for example, 01 02 03
                ' 04 becomes "04030201", which is then used as a subkey name.
                Dim btBuffer2 As String = BitConverter.ToString(buffer2).Replace("-", "")
                'get the signature and open
                Dim regStr As Object = Microsoft.Win32.Registry.GetValue(String.Format("HKEY_CURRENT_USER\Software\Microsoft\Office\{0}\Outlook\Profiles\{1}\9375CFF0413111d3B88A00104B2A6676\{2}", readBuffer, defaultProfile, btBuffer2), "New Signature", Nothing)
                ' The value may be stored as UTF-16 bytes padded with NULs or as a string, so both
                ' forms are turned into a plain name.
                If TypeOf regStr Is Byte() Then
                    regStrDefaultSignature = System.Text.Encoding.Unicode.GetString(CType(regStr, Byte()))
                    regStrDefaultSignature = regStrDefaultSignature.Trim({" "c, ChrW(0)})
                Else
                    regStrDefaultSignature = CStr(regStr)
                End If


                ' The signature name must equal an .htm file's name without its extension; with no
                ' match, the result is "".
                Dim file As FileInfo = filesHtm.Where(Function(x) Path.GetFileNameWithoutExtension(x.Name) = regStrDefaultSignature).FirstOrDefault()

                If file Is Nothing Then Return ""

                ' The file is read with the system's default ANSI code page.
                Using reader As New StreamReader(file.FullName, System.Text.Encoding.Default)
                    template = reader.ReadToEnd()
                End Using

                If Not String.IsNullOrEmpty(template) Then
                    Dim FileName As String = Path.GetFileNameWithoutExtension(file.Name)
                    ' Relative references such as "Work_files/" become absolute paths under the
                    ' signature folder, so the images still resolve once the HTML is placed in
                    ' another message.
                    template = template.Replace(FileName + "_files/", signatureFolder + "/" + FileName + "_files/")
                End If

            End If

        End If

        Return template
    End Function


    ''' <summary>
    ''' Caller-side form of a custom Outlook property; CreateEmail copies each one into the external
    ''' sender's UserProperty. The type defaults to olText.
    ''' </summary>
    Public Class UserProperty
        Public Property Name As String
        Public Property Value As Object
        Public Property UserPropertyType As Microsoft.Office.Interop.Outlook.OlUserPropertyType = Microsoft.Office.Interop.Outlook.OlUserPropertyType.olText
    End Class

End Class
End Namespace
