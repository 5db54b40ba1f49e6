''' <summary>
''' Sends mails through FilesUploader.clsMail to a local SMTP server object that a shared field
''' starts once on port 2525 before any test runs, and checks what arrives. Each test picks its own
''' farm name. MailOfFarm finds a mail by the subject text History - Farm: plus that name, locking
''' the server's message list while it searches; Single fails if no mail or more than one mail
''' matches. AssertAttached checks that the file name and the Base64 of the file's bytes appear in
''' the raw message. The tests also check that neither a failed upload nor earlier recipients carry
''' into the next mail on one instance.
''' </summary>
Public Class FilesUploaderTests
    ' The stand-in listens where FilesUploader's settings point clsMail (127.0.0.1:2525).
    Private Shared ReadOnly m_objServer As MailStandIn.SmtpStandIn = StartServer()

    Private Shared Function StartServer() As MailStandIn.SmtpStandIn
        Dim objServer As New MailStandIn.SmtpStandIn()
        objServer.Start(2525)
        Return objServer
    End Function

    Private Shared Function NewFile(strText As String) As String
        Dim strPath = Path.Combine(Path.GetTempPath(), "upload_" & Guid.NewGuid().ToString("N") & ".csv")
        File.WriteAllText(strPath, strText)
        Return strPath
    End Function

    Private Shared Function MailOfFarm(strFarm As String) As MailStandIn.ReceivedMail
        SyncLock m_objServer.Messages
            Return m_objServer.Messages.Single(Function(m) m.Data.Contains("Subject: History - Farm: " & strFarm))
        End SyncLock
    End Function

    Private Shared Sub AssertAttached(objMail As MailStandIn.ReceivedMail, strPath As String)
        Assert.Contains("filename=" & Path.GetFileName(strPath), objMail.Data)
        Assert.Contains(Convert.ToBase64String(File.ReadAllBytes(strPath)), objMail.Data)
    End Sub

    <Fact>
    Public Sub UploadFileMailsTheFileWithTheSettingsAccount()
        Dim strFile = NewFile("day;weight" & vbCrLf & "1;42")
        Dim objSet As New FilesUploader.UploadDefinitionSet With {.UploadedFilePath = strFile, .FarmName = "North",
            .MailTargetAddress = New List(Of String) From {"manager@farm.example", "office@farm.example"}, .MailSubject = "History", .MailBody = "see file"}
        Assert.True(New FilesUploader.clsMail().UploadFile(objSet))
        Dim objMail = MailOfFarm("North")
        Assert.Equal({"manager@farm.example", "office@farm.example"}, objMail.Recipients)
        Assert.Equal("uploader@mail.example", objMail.UserName)
        Assert.Equal("uploader@mail.example", objMail.Sender)
        AssertAttached(objMail, strFile)
    End Sub

    <Fact>
    Public Sub UploadFileByArgumentsMailsToTheTargetAddress()
        Dim strFile = NewFile("1;2")
        Assert.True(New FilesUploader.clsMail().UploadFile("", "", "", "West", "", "", strFile, "vet@farm.example", "", "History", "body"))
        Dim objMail = MailOfFarm("West")
        Assert.Equal({"vet@farm.example"}, objMail.Recipients)
        AssertAttached(objMail, strFile)
    End Sub

    <Fact>
    Public Sub SendMailAttachesEveryFileUnderTheGivenFarm()
        Dim strFile1 = NewFile("a"), strFile2 = NewFile("b")
        Assert.True(New FilesUploader.clsMail().SendMail("South", New List(Of String) From {strFile1, strFile2},
                                                         New List(Of String) From {"manager@farm.example"}, "", "History", "body"))
        Dim objMail = MailOfFarm("South")
        AssertAttached(objMail, strFile1)
        AssertAttached(objMail, strFile2)
    End Sub

    <Fact>
    Public Sub FailedUploadIsNotCarriedIntoTheNextMail()
        Dim strFailed = NewFile("failed"), strFile = NewFile("c")
        Dim objMail As New FilesUploader.clsMail() With {.MailTargetAddress = New List(Of String) From {"manager@farm.example"}, .MailSubject = "History",
                                                         .UploadedFilePath = strFailed, .MailSenderName = "not an address"}
        Assert.False(objMail.UploadFile())
        Assert.True(objMail.SendMail("East", New List(Of String) From {strFile}, New List(Of String) From {"manager@farm.example"}, "", "History", ""))
        Dim objReceived = MailOfFarm("East")
        AssertAttached(objReceived, strFile)
        Assert.DoesNotContain(Path.GetFileName(strFailed), objReceived.Data)
    End Sub

    <Fact>
    Public Sub EachMailThroughTheSameInstanceGoesOnlyToItsOwnRecipients()
        Dim objMail As New FilesUploader.clsMail()
        Assert.True(objMail.UploadFile("", "", "", "Upper", "", "", NewFile("d"), "vet@farm.example", "", "History", ""))
        Assert.True(objMail.UploadFile("", "", "", "Lower", "", "", NewFile("e"), "office@farm.example", "", "History", ""))
        Assert.Equal({"office@farm.example"}, MailOfFarm("Lower").Recipients)
        Assert.True(objMail.SendMail("Middle", New List(Of String) From {NewFile("f")}, New List(Of String) From {"manager@farm.example"}, "", "History", ""))
        Assert.Equal({"manager@farm.example"}, MailOfFarm("Middle").Recipients)
    End Sub
End Class
