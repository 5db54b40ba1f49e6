' Serves demo-mode table reads from an XML file. ReadMessage finds the Controller whose House
' attribute equals the controller ID, then the Table under it whose table_cmd equals the command,
' and returns whether both were found.
Imports System.Xml

Public Class clsCommunicationSimulator

#Region "Members"
    Dim m_strDEMOFile As String = System.IO.Path.Combine(My.Application.Info.DirectoryPath, My.Settings.DemoFile)
#End Region


#Region "Methods"
    Public Function ReadMessage(ByRef conv_buf As Byte(), ByVal ControllerID As Byte, ByVal MessageCommand As Byte, ByVal TotalMessageSize As UShort, ByVal MessageOffset As UShort, ByVal MessageVersion As Byte) As Boolean
        Try
            ' Declare an instance of XmlDocument
            Dim xmlDoc As XmlDocument
            xmlDoc = New XmlDocument
            xmlDoc.XmlResolver = Nothing

            xmlDoc.Load(Me.m_strDEMOFile)

            Dim strSearch As String = "//Controller[@House='" & ControllerID & "']"
            Dim xn As XmlNode = xmlDoc.SelectSingleNode(strSearch)

            If xn Is Nothing Then
                Return False
            End If

            ' The leading dot limits the search to the matched controller, so for ID 3 and command
            ' 17 only Table elements inside House='3' can match.
            strSearch = ".//Table[@table_cmd='" & MessageCommand & "']"
            xn = xn.SelectSingleNode(strSearch)

            If xn Is Nothing Then
                Return False
            End If

            Debug.WriteLine("Version=" & xn.SelectSingleNode("Table_Version").InnerText)
            Debug.WriteLine("Size=" & xn.SelectSingleNode("Table_Length").InnerText)
            Debug.WriteLine("Version=" & xn.SelectSingleNode("Table_Data").InnerText)

            Return True
        Catch ex As Exception
            ' A missing file, malformed XML or a missing child element such as Table_Version all
            ' end here as False.
            Return False
        End Try
    End Function
#End Region

End Class
