' Logs in to a web service in two HTTP requests and keeps the returned XML so that device records
' can be read from it by index. GetAll first requests Mode=0 to get a KEY element and hashes that
' key with the password through EncodeMD5String. It then requests Mode=1 with the user name and
' the hash, using the same cookie container for both requests. The last loaded document stays in
' m_XMLData, which Item and Count read afterwards. Failures are not thrown to the caller; they are
' recorded through SetError and exposed by ErrorInfo.
Option Explicit On

Imports System.Net
Imports System.Runtime.InteropServices
Imports System.Net.Sockets

Imports System.IO
Imports System.Xml

Public Class cInternetConnection

#Region "Data Mmeber"

    Private m_XMLData As XmlDocument
    Private request As System.Net.HttpWebRequest = Nothing
    Private response As System.Net.HttpWebResponse = Nothing
    Private reader As System.IO.StreamReader = Nothing
    Private chip_data As String
    Private m_objError As CommunicarionErrorInfo

#End Region

#Region "Class Interface"
    ''' <summary>
    ''' Returns True only when both requests succeed and the account response has no ERROR element;
    ''' on any failure it returns False after SetError, and the caller reads ErrorInfo for the
    ''' reason.
    ''' </summary>
    Public Function GetAll(ByVal strUser As String, ByVal strPwd As String, ByVal strURL As String) As Boolean
        Dim RetVal As Boolean = True
        Dim HTTP_URL As String
        Dim KEY As String
        Dim PWD As String
        m_objError.URL = strURL
        ' Create a new CookieContainer.
        Dim cookieJar As New CookieContainer()
        ' Create a new HttpWebRequest 
        HTTP_URL = strURL & "?Mode=0"

        Try
            request = WebRequest.Create(HTTP_URL)

            ' Assign the CookieConatainer to the HttpWebRequest
            request.CookieContainer = cookieJar

            response = request.GetResponse()
            ' This first Catch covers creating the request, the network call and parsing the key
            ' response, so malformed XML at this step is also reported as a failure to connect.
            m_XMLData.Load(response.GetResponseStream())
            response.Close()
        Catch exHttpConnect As Exception
            SetError("GetAll", CommunicationErrorCodes.CE_InternetFaildToConnectToServer, exHttpConnect.ToString())
            Return False
        Finally
            If response IsNot Nothing Then response.Close()
        End Try


        ' Item(0) on an empty node list gives Nothing, so a response without a KEY element is
        ' reported with the whole response XML as the description.
        Dim keyNode As XmlNode = m_XMLData.GetElementsByTagName("KEY").Item(0)
        If keyNode Is Nothing Then
            SetError("GetAll", CommunicationErrorCodes.CE_InternetGeneralError, m_XMLData.InnerXml)
            Return False
        End If
        KEY = keyNode.InnerXml
        ' Only a placeholder; EncodeMD5String replaces it through ByRef with the 32-character hex
        ' digest.
        PWD = New String(vbNullChar, 32)

        EncodeMD5String(KEY, strPwd, PWD)

        '**************************************************************************
        ' Get the user's account information
        '**************************************************************************
        HTTP_URL = strURL & "?Mode=1&User=" & Uri.EscapeDataString(strUser) & "&Pass=" & PWD

        ' The query built above escapes the user name but not the hash, which is plain hex; for
        ' example, user "a b" is sent as User=a%20b.
        Try
            request = WebRequest.Create(HTTP_URL)

            ' Assign the CookieConatainer to the HttpWebRequest
            request.CookieContainer = cookieJar

            Try
                response = request.GetResponse()
            Catch httpReqExp As Exception
                SetError("GetAll", CommunicationErrorCodes.CE_InternetFaildToGetAccountInfo, httpReqExp.ToString())
                Return False
            End Try

            m_XMLData.Load(response.GetResponseStream())
            response.Close()
            chip_data = m_XMLData.InnerXml

            ' The server reports login problems inside a normal response, so the ERROR element's
            ' text becomes the error description, and that document remains in m_XMLData for Item
            ' and Count.
            If m_XMLData.GetElementsByTagName("ERROR").Count > 0 Then
                SetError("GetAll", CommunicationErrorCodes.CE_InternetAccountAccessError, m_XMLData.GetElementsByTagName("ERROR")(0).InnerText)
                Return False
            End If

            Return True
        Catch xmlExp As XmlException
            SetError("GetAll", CommunicationErrorCodes.CE_InternetGeneralError, xmlExp.ToString())
            Return False
        Finally
            If response IsNot Nothing Then response.Close()
        End Try

    End Function

    ''' <summary>
    ''' Builds a new ChipData from the attributes of the Index-th ICHIP element on each call, so
    ''' repeated calls return separate objects. An out-of-range index returns Nothing without
    ''' setting an error, while a malformed element is caught and recorded. Example: with three
    ''' ICHIP elements, indexes 0 to 2 return data and index 3 returns Nothing.
    ''' </summary>
    Default Public ReadOnly Property Item(ByVal Index As Integer) As ChipData
        Get
            Try
                Dim ICHIPnodes As XmlNodeList
                Dim chipNode As XmlNode
                Dim data As ChipData

                ICHIPnodes = m_XMLData.GetElementsByTagName("ICHIP")

                If Index < 0 Then
                    Return Nothing
                End If

                If ICHIPnodes.Count = 0 Then
                    Return Nothing
                End If

                If (ICHIPnodes.Count - 1) < Index Then
                    Return Nothing 'Requested IChip not found
                End If

                chipNode = ICHIPnodes(Index)
                data = New ChipData
                data.SetChipData(chipNode.Attributes)
                Return data

            Catch ex As Exception
                SetError("Item", CommunicationErrorCodes.CE_InternetGeneralError, ex.ToString())
                Return Nothing
            End Try
        End Get
    End Property


    ''' <summary>
    ''' Counts ICHIP elements anywhere in the last loaded document; before GetAll has loaded
    ''' anything the document is empty and this returns 0, and -1 is returned only when reading
    ''' fails.
    ''' </summary>
    Public ReadOnly Property Count() As Integer
        Get
            Try
                Dim ICHIPnodes As XmlNodeList
                ICHIPnodes = m_XMLData.GetElementsByTagName("ICHIP")
                Return ICHIPnodes.Count

            Catch ex As Exception
                SetError("Count", CommunicationErrorCodes.CE_InternetGeneralError, ex.ToString())
                Return -1
            End Try
        End Get

    End Property

    Public ReadOnly Property ErrorInfo() As CommunicarionErrorInfo
        Get
            Return m_objError
        End Get
    End Property

    ''' <summary>
    ''' Managed form of the MD5Dll call: the MD5 of the server key followed by the password, as 32 hex digits.
    ''' </summary>
    Public Shared Sub EncodeMD5String(ByRef RandStr As String, ByRef UserInput As String, ByRef MD5Result As String)
        Using objMD5 As System.Security.Cryptography.MD5 = System.Security.Cryptography.MD5.Create()
            ' Encoding.ASCII turns any non-ASCII character into "?" before hashing, and each byte
            ' becomes two lowercase hex digits, so the result is always 32 characters.
            MD5Result = String.Concat(objMD5.ComputeHash(System.Text.Encoding.ASCII.GetBytes(RandStr & UserInput)).Select(Function(b) b.ToString("x2")))
        End Using
    End Sub



#End Region

#Region "private methods"
    Public Sub New()
        Class_Initialize_Renamed()
    End Sub

    Private Sub Class_Initialize_Renamed()
        m_XMLData = New XmlDocument
    End Sub

    Private Sub Class_Terminate_Renamed()
        m_XMLData = Nothing
    End Sub


    ''' <summary>
    ''' Overwrites all three fields, so only the most recent failure is kept.
    ''' </summary>
    Private Sub SetError(ByVal FunctionName As String, ByVal ErrorCode As CommunicationErrorCodes, Optional ByVal ErrorDescription As String = "")
        m_objError.FunctionName = FunctionName
        m_objError.ErrorCode = ErrorCode
        m_objError.ErrorDescription = ErrorDescription
    End Sub
#End Region

End Class
