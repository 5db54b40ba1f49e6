''' <summary>
''' Sends files as email attachments over SMTP, implementing the uploader contract from
''' clsBaseUploader. The constructor reads host, port, account and SSL settings from My.Settings and
''' builds one SmtpClient and one MailMessage that all later calls reuse. The UploadFile overloads
''' that take arguments store their values in the held definition set and then call the
''' parameterless UploadFile, which fills the message, attaches the file and sends it. SendMail does
''' the same for several attachments. Each send returns True on success and False on any exception,
''' clearing attachments left on the shared message.
''' </summary>
Public Class clsMail
    Inherits clsBaseUploader


    Private m_objMailMessage As Net.Mail.MailMessage
    Private m_objSMTPClient As Net.Mail.SmtpClient
    Private m_objAttachment As Net.Mail.Attachment

    Sub New()
        m_objUploadDefinitionSet = New UploadDefinitionSet
        m_objUploadDefinitionSet.Domain = My.Settings.MailHost
        m_objUploadDefinitionSet.CredentialUserName = My.Settings.MailUserName
        m_objUploadDefinitionSet.CredentialPassword = My.Settings.MailPassword
        m_objUploadDefinitionSet.DomainPortNumber = My.Settings.MailPort
        m_objCredential = New System.Net.NetworkCredential(m_objUploadDefinitionSet.CredentialUserName, m_objUploadDefinitionSet.CredentialPassword)
        m_objMailMessage = New System.Net.Mail.MailMessage()
        ' The string port setting is converted to the integer port the client expects; host, port
        ' and credentials are fixed here for the object's lifetime.
        m_objSMTPClient = New System.Net.Mail.SmtpClient(m_objUploadDefinitionSet.Domain, m_objUploadDefinitionSet.DomainPortNumber)
        m_objSMTPClient.Credentials = m_objCredential
        m_objSMTPClient.EnableSsl = My.Settings.MailEnableSsl

    End Sub

    Public Overrides Function UploadFile() As Boolean
        Try
            m_objMailMessage.Body = MailBody
            ' Farm name comes from the held definition set, e.g. subject "Backup" and farm "North"
            ' give "Backup - Farm: North".
            m_objMailMessage.Subject = MailSubject & " - Farm: " & m_objUploadDefinitionSet.FarmName
            ' The message is reused, so recipients from the previous send must be cleared first.
            m_objMailMessage.To.Clear()
            For i As Integer = 0 To MailTargetAddress.Count - 1
                m_objMailMessage.To.Add(New System.Net.Mail.MailAddress(MailTargetAddress(i))) ' send mail to multiple address
            Next
            m_objAttachment = New System.Net.Mail.Attachment(UploadedFilePath) 'file path
            m_objMailMessage.Attachments.Add(m_objAttachment)
            ' An empty sender name falls back to the MailUserName setting, which must be a valid
            ' address or MailAddress throws.
            If MailSenderName = "" Then MailSenderName = My.Settings.MailUserName
            m_objMailMessage.From = New System.Net.Mail.MailAddress(MailSenderName)
            m_objSMTPClient.Send(m_objMailMessage)
            ' Detaching and disposing the attachment releases the file and keeps the next send on
            ' this shared message from including it again.
            m_objMailMessage.Attachments.RemoveAt(0)
            m_objAttachment.Dispose()
            m_objAttachment = Nothing
            Return True
        Catch ex As Exception
            ' On failure the attachment is still on the shared message, so it is removed to keep
            ' later sends clean.
            If m_objMailMessage.Attachments.Count > 0 Then m_objMailMessage.Attachments.Clear()
            Return False
        End Try
    End Function

    Public Overrides Function UploadFile(ByVal UploadDefinitionSet As UploadDefinitionSet) As Boolean
        Try
            ' Only file, farm and mail fields are copied; the SMTP host, port and credentials stay
            ' as set by the constructor.
            m_objUploadDefinitionSet.UploadedFilePath = UploadDefinitionSet.UploadedFilePath
            m_objUploadDefinitionSet.FarmName = UploadDefinitionSet.FarmName
            m_objUploadDefinitionSet.MailTargetAddress = UploadDefinitionSet.MailTargetAddress
            m_objUploadDefinitionSet.MailSenderName = UploadDefinitionSet.MailSenderName
            m_objUploadDefinitionSet.MailBody = UploadDefinitionSet.MailBody
            m_objUploadDefinitionSet.MailSubject = UploadDefinitionSet.MailSubject
            Return UploadFile()
        Catch ex As Exception
            Return False
        End Try
    End Function

    Public Overrides Function UploadFile(ByVal Domain As String, ByVal DomainPortNumber As String, ByVal TargetDomainDirectory As String, ByVal FarmName As String, ByVal CredentialUserName As String, ByVal CredentialPassword As String, ByVal UploadedFilePath As String, ByVal TargetMailAddress As String, Optional ByVal MailSenderName As String = "", Optional ByVal MailSubject As String = "", Optional ByVal MailBody As String = "") As Boolean
        Try
            ' A fresh set replaces the previous one, but the SMTP client was already configured in
            ' the constructor, so the connection is unaffected.
            m_objUploadDefinitionSet = New UploadDefinitionSet

            m_objUploadDefinitionSet.UploadedFilePath = UploadedFilePath
            m_objUploadDefinitionSet.FarmName = FarmName
            ' The single address is wrapped in a one-item list so the shared send path can loop
            ' over recipients.
            m_objUploadDefinitionSet.MailTargetAddress = New List(Of String) From {TargetMailAddress}
            m_objUploadDefinitionSet.MailSenderName = MailSenderName
            m_objUploadDefinitionSet.MailBody = MailBody
            m_objUploadDefinitionSet.MailSubject = MailSubject
            Return UploadFile()
        Catch ex As Exception
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Send to list of target mail address
    ''' </summary>
    Public Overrides Function SendMail(ByVal FarmName As String, ByVal AttachmentFilesPath As List(Of String), ByVal TargetMailAddresses As List(Of String), ByVal MailSenderName As String, _
                            ByVal MailSubject As String, ByVal MailBody As String) As Boolean
        Try
            ' Keeps its own references to the attachments so each can be disposed after sending.
            Dim oAttachments = New List(Of Net.Mail.Attachment)
            m_objMailMessage.Body = MailBody
            m_objMailMessage.Subject = MailSubject & " - Farm: " & FarmName
            MailTargetAddress = TargetMailAddresses
            m_objMailMessage.To.Clear()

            For i As Integer = 0 To MailTargetAddress.Count - 1
                m_objMailMessage.To.Add(New System.Net.Mail.MailAddress(MailTargetAddress(i))) ' send mail to multiple address
            Next

            ' Each path opens an attachment; a missing file throws, and the catch clears any
            ' already added.
            For i As Integer = 0 To AttachmentFilesPath.Count - 1
                m_objAttachment = New Net.Mail.Attachment(AttachmentFilesPath(i)) 'file path
                oAttachments.Add(m_objAttachment)
                m_objMailMessage.Attachments.Add(m_objAttachment)
            Next

            ' The sender is always taken from the MailUserName setting, whatever value is passed
            ' in.
            MailSenderName = My.Settings.MailUserName
            m_objMailMessage.From = New System.Net.Mail.MailAddress(MailSenderName)
            m_objSMTPClient.Send(m_objMailMessage)
            ' Removing index 0 once per attachment empties the list in order, while the local list
            ' disposes each to release its file.
            For i As Integer = 0 To AttachmentFilesPath.Count - 1
                m_objMailMessage.Attachments.RemoveAt(0)
                oAttachments(i).Dispose()
                oAttachments(i) = Nothing
            Next
            Return True
        Catch ex As Exception
            If m_objMailMessage.Attachments.Count > 0 Then m_objMailMessage.Attachments.Clear()
            Return False
        End Try
    End Function

End Class
