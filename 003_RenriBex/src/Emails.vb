''' <summary>
''' Holds an outgoing message and sends it one of three ways. SendEmail serializes the whole object
''' to JSON and posts it to /Emails/SendEmail. SendEmailWithAttachments posts that same JSON as a
''' "data" form field with the attachment files' bytes alongside, then deletes the local files.
''' SendSMTPEmail skips the API and delivers directly over SMTP on port 587 with SSL enabled. The
''' two API methods return a PFDataResponse filled from the API result by ProcessRMAPIError, while
''' the SMTP path returns 0 and lets exceptions propagate.
''' </summary>
Public Class Emails

    Public Const SupportEmailAddress As String = "support@example.com"
    Public Property ToAddresses As String
    ''' <summary>
    ''' These lists start empty, so the JSON from SerializeObject(Me) carries [] rather than null.
    ''' Attachments below has no initializer and serializes as null unless set.
    ''' </summary>
    Public Property ToEmailContacts As List(Of Contact) = New List(Of Contact)
    Public Property BCC As String
    Public Property BCCEmailContacts As List(Of Contact) = New List(Of Contact)
    Public Property CC As String
    Public Property CCEmailContacts As List(Of Contact) = New List(Of Contact)
    Public Property Subject As String
    Public Property FromAddress As String
    Public Property DisplayName As String
    Public Property FromName As String
    Public Property BodyText As String
    Public Property IsHTML As Boolean
    Public Property UserID As Integer
    Public Property EmailSentFolder As Integer
    Public Property MetaTag As String
    Public Property Attachments As List(Of EmailAttachment)
    ''' <summary>
    ''' Because it is public, this default HTML is serialized with every API send. SendSMTPEmail
    ''' does not append it.
    ''' </summary>
    Public Property Signature As String = $"Support Team<br>555-010-0100<br><href=mailto:support@example.com>support@example.com<br><br><a href=""mailservice.example""><img src=""http://www.dataservice.example/installation/picture_library/Logo_Email_Signature.png"" width=""136"" height=""42"" alt=""Mail Service""></a>"

    Public Class EmailAttachment
        Public Property File As File
    End Class

    Public Class EmailAttachmentFile
        Public Property MetaTag As String
    End Class

    Public Function SendEmail(ByVal RestURL As String, ByVal APIToken As String) As RenriBex.PFDataResponse
        Dim api As New RenriBex.RentManagerAPIHelper()
        Dim response As New PFDataResponse()


        Dim PostData As String = Newtonsoft.Json.JsonConvert.SerializeObject(Me)
        Dim EndPoint As String = "/Emails/SendEmail"
        Dim rmResponse As RMAPIResponse = api.PostRentManagerData(RestURL, APIToken, EndPoint, PostData)

        response.ProcessRMAPIError(rmResponse)

        Return response

    End Function

    Public Function SendEmailWithAttachments(ByVal RestURL As String, ByVal APIToken As String, ByVal Attachments As List(Of Attachment)) As RenriBex.PFDataResponse
        Dim api As New RenriBex.RentManagerAPIHelper()
        Dim response As New PFDataResponse()

        ' Prepare the email data as a JSON string
        Dim PostData As String = Newtonsoft.Json.JsonConvert.SerializeObject(Me)

        ' Create a dictionary to hold the form data
        Dim formData As New Dictionary(Of String, Object)
        formData.Add("data", PostData)

        ' Add each file to the form data
        For Each attachment In Attachments
            ' Ensure the attachment is available locally (if DownloadURL is present)
            If Not String.IsNullOrEmpty(attachment.DownloadURL) Then
                api.CreateLocalFileFromRentManagerUrl(attachment.DownloadURL, attachment.Path, APIToken)
            End If

            ' Now add the attachment to the form data
            If System.IO.File.Exists(attachment.Path) Then
                ' Each file is keyed by its MetaTag, and Dictionary.Add throws on a repeated
                ' MetaTag or one equal to "data". Attachments whose Path still does not exist
                ' after the download step are skipped without error.
                formData.Add(attachment.MetaTag, New RenriBex.RentManagerAPIHelper.FileParameter With {
                    .File = System.IO.File.ReadAllBytes(attachment.Path),
                    .FileName = System.IO.Path.GetFileName(attachment.Path)
                })
            End If
        Next

        ' Define the endpoint
        Dim EndPoint As String = "/Emails/SendEmail"

        ' Use PostRentManagerFiles to send the form data
        Dim rmResponse As RMAPIResponse = api.PostRentManagerFiles(RestURL, APIToken, EndPoint, formData)

        ' Process the response and handle errors
        response.ProcessRMAPIError(rmResponse)

        ' Clean up by deleting the temp attachment files after sending
        For Each attachment In Attachments
            ' Every attachment Path is deleted, including files that existed before the call, so
            ' callers should pass disposable copies. If the post or the error processing throws,
            ' this cleanup does not run.
            System.IO.File.Delete(attachment.Path)
        Next

        Return response
    End Function

    Public Function SendSMTPEmail() As Integer
        Dim SMTPClient As New System.Net.Mail.SmtpClient()

        Dim mail As System.Net.Mail.MailMessage = Nothing

        Try
        SMTPClient.UseDefaultCredentials = False

        ' The mail account comes from the program's SMTPUserName and SMTPPassword app settings.
        SMTPClient.Credentials = New System.Net.NetworkCredential(System.Configuration.ConfigurationManager.AppSettings("SMTPUserName"), System.Configuration.ConfigurationManager.AppSettings("SMTPPassword"))
        SMTPClient.Host = "smtp.mailhost.example"
        SMTPClient.DeliveryMethod = System.Net.Mail.SmtpDeliveryMethod.Network
        SMTPClient.Port = 587
        SMTPClient.EnableSsl = True

        mail = New System.Net.Mail.MailMessage With {
                .From = New System.Net.Mail.MailAddress(Me.FromAddress),
                .Subject = Me.Subject,
                .IsBodyHtml = Me.IsHTML,
                .Body = Me.BodyText
            }
        ' MailAddressCollection.Add parses a comma-separated list, so ToAddresses may hold several
        ' recipients. CC, BCC, DisplayName and Attachments are not used on this path.
        mail.To.Add(Me.ToAddresses)

        SMTPClient.Send(mail)

        ' Disposing and clearing mail here stops the Finally block from disposing it a second
        ' time.
        mail.Dispose()
        mail = Nothing

        ' Success always returns 0. Any failure surfaces as an exception, since there is no Catch.
        Return 0
        Finally
            If mail IsNot Nothing Then mail.Dispose()
            SMTPClient.Dispose()
        End Try
    End Function

End Class
