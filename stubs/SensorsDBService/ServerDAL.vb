''' <summary>
''' Stand-in for the sensors database web service: the IServerDAL contract of CyroTix's
''' SensorsDBWebService/Reference.vb, keeping in memory (and, given a folder, as XML files) every
''' data set it is sent. GetLastRecords gives back the rows last sent for a farm and house.
''' </summary>
<ServiceContract(Name:="IServerDAL", [Namespace]:="http://tempuri.org/")>
Public Interface IServerDAL
    <OperationContract(Action:="http://tempuri.org/IServerDAL/GetData", ReplyAction:="http://tempuri.org/IServerDAL/GetDataResponse")>
    Function GetData(ByVal value As Integer) As String
    <OperationContract(Action:="http://tempuri.org/IServerDAL/SetTags", ReplyAction:="http://tempuri.org/IServerDAL/SetTagsResponse")>
    Sub SetTags(ByVal prmDS As DataSet, ByVal callerid As Integer)
    <OperationContract(Action:="http://tempuri.org/IServerDAL/GetLastRecords", ReplyAction:="http://tempuri.org/IServerDAL/GetLastRecordsResponse")>
    Function GetLastRecords(ByVal FarmID As Long, ByVal HouseID As Integer) As DataSet
    <OperationContract(Action:="http://tempuri.org/IServerDAL/GetAccountID", ReplyAction:="http://tempuri.org/IServerDAL/GetAccountIDResponse")>
    Function GetAccountID(ByVal accountname As String, ByVal password As String) As DataSet
    <OperationContract(Action:="http://tempuri.org/IServerDAL/GetClientSystemConfiguration", ReplyAction:="http://tempuri.org/IServerDAL/GetClientSystemConfigurationResponse")>
    Function GetClientSystemConfiguration(ByVal AccountID As Integer) As DataSet
    <OperationContract(Action:="http://tempuri.org/IServerDAL/SetClientHousesConfiguration", ReplyAction:="http://tempuri.org/IServerDAL/SetClientHousesConfigurationResponse")>
    Sub SetClientHousesConfiguration(ByVal prmDS As DataSet, ByVal AccountID As Integer)
End Interface

<ServiceBehavior(InstanceContextMode:=InstanceContextMode.Single, ConcurrencyMode:=ConcurrencyMode.Single, UseSynchronizationContext:=False)>
Public Class ServerDAL
    Implements IServerDAL

    ''' <summary>
    ''' Every data set received by SetTags, oldest first.
    ''' </summary>
    Public ReadOnly Received As New List(Of DataSet)
    Private ReadOnly m_dicConfigurations As New Dictionary(Of Integer, DataSet)
    Private ReadOnly m_strStoreFolder As String

    Public Sub New(ByVal StoreFolder As String)
        m_strStoreFolder = StoreFolder
        If StoreFolder <> "" Then IO.Directory.CreateDirectory(StoreFolder)
    End Sub

    Public Function GetData(ByVal value As Integer) As String Implements IServerDAL.GetData
        Return value.ToString
    End Function

    Public Sub SetTags(ByVal prmDS As DataSet, ByVal callerid As Integer) Implements IServerDAL.SetTags
        Received.Add(prmDS)
        If m_strStoreFolder <> "" Then prmDS.WriteXml(IO.Path.Combine(m_strStoreFolder, $"{callerid}_{Now:yyyyMMdd_HHmmss_fff}.xml"), XmlWriteMode.WriteSchema)
    End Sub

    ''' <summary>
    ''' The tables of the last data set that holds rows of this farm and house, with those rows only.
    ''' </summary>
    Public Function GetLastRecords(ByVal FarmID As Long, ByVal HouseID As Integer) As DataSet Implements IServerDAL.GetLastRecords
        Dim dsResult As New DataSet
        For i = Received.Count - 1 To 0 Step -1
            For Each dtTable As DataTable In Received(i).Tables
                Dim drRows = dtTable.Select($"FarmID = {FarmID} AND HouseID = {HouseID}")
                If drRows.Length > 0 Then
                    Dim dtRows As DataTable = dtTable.Clone
                    For Each drRow In drRows
                        dtRows.ImportRow(drRow)
                    Next
                    dsResult.Tables.Add(dtRows)
                End If
            Next
            If dsResult.Tables.Count > 0 Then Exit For
        Next
        Return dsResult
    End Function

    ''' <summary>
    ''' Sign-in stand-in: every account name is account 1.
    ''' </summary>
    Public Function GetAccountID(ByVal accountname As String, ByVal password As String) As DataSet Implements IServerDAL.GetAccountID
        Dim dsAccount As New DataSet
        dsAccount.Tables.Add("Account").Columns.Add("AccountID", GetType(Integer))
        dsAccount.Tables(0).Rows.Add(1)
        Return dsAccount
    End Function

    Public Function GetClientSystemConfiguration(ByVal AccountID As Integer) As DataSet Implements IServerDAL.GetClientSystemConfiguration
        If m_dicConfigurations.ContainsKey(AccountID) Then Return m_dicConfigurations(AccountID)
        Return New DataSet
    End Function

    Public Sub SetClientHousesConfiguration(ByVal prmDS As DataSet, ByVal AccountID As Integer) Implements IServerDAL.SetClientHousesConfiguration
        m_dicConfigurations(AccountID) = prmDS
    End Sub

    ''' <summary>
    ''' Hosts the service at Address (http://127.0.0.1:port/path) with a plain BasicHttpBinding
    ''' (self-hosting with BasicHttpBinding works on Mono 6.8).
    ''' </summary>
    Public Shared Function Host(ByVal Service As ServerDAL, ByVal Address As String) As ServiceHost
        Dim objHost As New ServiceHost(Service, New Uri(Address))
        Dim objBinding As New BasicHttpBinding With {.MaxReceivedMessageSize = Integer.MaxValue}
        objHost.AddServiceEndpoint(GetType(IServerDAL), objBinding, "")
        ' Mono's Open leaves an ambient transaction on the thread that opens the host (which a
        ' database connection opened later on that thread would enlist in), so it opens on its own.
        Dim objOpening As New Threading.Thread(Sub() objHost.Open())
        objOpening.Start()
        objOpening.Join()
        If objHost.State <> CommunicationState.Opened Then Throw New CommunicationException("The service stand-in could not listen at " & Address)
        Return objHost
    End Function
End Class
