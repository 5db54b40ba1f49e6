''' Stand-in for an SMTP server (see Program.vb): takes EHLO/HELO, AUTH PLAIN/LOGIN (any password,
''' the user name is kept), MAIL FROM, RCPT TO and DATA, and keeps each mail as received.
Public Class ReceivedMail
    Public UserName As String = ""
    Public Sender As String = ""
    Public Recipients As New List(Of String)
    Public Data As String = ""
End Class

Public Class SmtpStandIn
    Private m_objListener As Net.Sockets.TcpListener
    Public ReadOnly Messages As New List(Of ReceivedMail)
    Public Event MessageReceived(objMessage As ReceivedMail)

    Public ReadOnly Property Port As Integer
        Get
            Return CType(m_objListener.LocalEndpoint, Net.IPEndPoint).Port
        End Get
    End Property

    Public Sub Start(intPort As Integer)
        m_objListener = New Net.Sockets.TcpListener(Net.IPAddress.Loopback, intPort)
        m_objListener.Start()
        Dim objThread As New Threading.Thread(AddressOf AcceptLoop) With {.IsBackground = True}
        objThread.Start()
    End Sub

    Public Sub [Stop]()
        m_objListener.Stop()
    End Sub

    Private Sub AcceptLoop()
        Try
            Do
                Dim objClient = m_objListener.AcceptTcpClient()
                Dim objThread As New Threading.Thread(Sub() Serve(objClient)) With {.IsBackground = True}
                objThread.Start()
            Loop
        Catch ex As Exception
            ' The listener was stopped.
        End Try
    End Sub

    Private Sub Serve(objClient As Net.Sockets.TcpClient)
        Using objClient
            Dim objStream = objClient.GetStream()
            Dim objReader As New IO.StreamReader(objStream, Text.Encoding.ASCII)
            Dim objWriter As New IO.StreamWriter(objStream, Text.Encoding.ASCII) With {.AutoFlush = True, .NewLine = vbCrLf}
            Dim objMail As New ReceivedMail()
            Dim strUser As String = ""
            objWriter.WriteLine("220 localhost mail stand-in")
            Do
                Dim strLine = objReader.ReadLine()
                If strLine Is Nothing Then Exit Do
                Dim strCommand = strLine.ToUpperInvariant()
                If strCommand.StartsWith("EHLO") OrElse strCommand.StartsWith("HELO") Then
                    objWriter.WriteLine("250-localhost" & vbCrLf & "250 AUTH PLAIN LOGIN")
                ElseIf strCommand.StartsWith("AUTH PLAIN") Then
                    Dim strToken = strLine.Substring(10).Trim()
                    If strToken = "" Then objWriter.WriteLine("334 ") : strToken = objReader.ReadLine()
                    strUser = FromBase64(strToken).Split(ChrW(0))(1)
                    objWriter.WriteLine("235 Authentication successful")
                ElseIf strCommand.StartsWith("AUTH LOGIN") Then
                    objWriter.WriteLine("334 VXNlcm5hbWU6")
                    strUser = FromBase64(objReader.ReadLine())
                    objWriter.WriteLine("334 UGFzc3dvcmQ6")
                    objReader.ReadLine()
                    objWriter.WriteLine("235 Authentication successful")
                ElseIf strCommand.StartsWith("MAIL FROM:") Then
                    objMail = New ReceivedMail() With {.UserName = strUser, .Sender = Address(strLine)}
                    objWriter.WriteLine("250 OK")
                ElseIf strCommand.StartsWith("RCPT TO:") Then
                    ' RCPT TO is accepted even before MAIL FROM, and the recipient joins whatever
                    ' mail object is current. A server keeping RFC 5321 answers such an
                    ' out-of-order command with 503.
                    objMail.Recipients.Add(Address(strLine))
                    objWriter.WriteLine("250 OK")
                ElseIf strCommand = "DATA" Then
                    objWriter.WriteLine("354 End data with <CR><LF>.<CR><LF>")
                    Dim objData As New Text.StringBuilder()
                    Do
                        strLine = objReader.ReadLine()
                        ' If the client closes the connection in the middle of DATA, the text read
                        ' so far is still stored and raised as a mail. RFC 5321 does not let a
                        ' server deliver a message that lacks the closing dot line.
                        If strLine Is Nothing OrElse strLine = "." Then Exit Do
                        If strLine.StartsWith(".") Then strLine = strLine.Substring(1)
                        objData.Append(strLine).Append(vbCrLf)
                    Loop
                    objMail.Data = objData.ToString()
                    SyncLock Messages
                        Messages.Add(objMail)
                    End SyncLock
                    RaiseEvent MessageReceived(objMail)
                    objWriter.WriteLine("250 OK queued")
                ElseIf strCommand = "QUIT" Then
                    objWriter.WriteLine("221 Bye")
                    Exit Do
                ElseIf strCommand = "RSET" OrElse strCommand = "NOOP" Then
                    objWriter.WriteLine("250 OK")
                Else
                    objWriter.WriteLine("502 Command not implemented")
                End If
            Loop
        End Using
    End Sub

    Private Shared Function Address(strLine As String) As String
        Return strLine.Substring(strLine.IndexOf(":"c) + 1).Trim().Trim("<"c, ">"c)
    End Function

    Private Shared Function FromBase64(strText As String) As String
        Return Text.Encoding.UTF8.GetString(Convert.FromBase64String(strText))
    End Function
End Class
