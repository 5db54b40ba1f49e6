' Provides a WCF client proxy for a remote data-access service that exchanges sensor tag data,
' latest records, account lookups and client house configuration, mostly as DataSets. The
' interface defines the service contract. The client class implements it by handing every call to
' the channel its ClientBase parent supplies, so each method is one synchronous request and reply.
' A caller builds the client from an endpoint configuration or from a binding and address, calls
' the operations, and relies on the inherited ClientBase members such as Close and Abort to end
' the channel's lifetime.
Option Strict On
Option Explicit On

Imports System

Namespace SensorsDBWebService
    
    ''' <summary>
    ''' Every operation goes through MyBase.Channel, which ClientBase opens on first use and then
    ''' reuses. Once that channel faults, later calls on the same client fail, so a new client must
    ''' be built.
    ''' </summary>
    <System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0")>  _
    Public Class ServerDALClient
        Inherits System.ServiceModel.ClientBase(Of CyroTix.SensorsDBWebService.IServerDAL)
        Implements  CyroTix.SensorsDBWebService.IServerDAL
        
        ''' <summary>
        ''' Uses the single endpoint configured for this contract in the application config, and
        ''' ClientBase throws if none or several match.
        ''' </summary>
        Public Sub New()
            MyBase.New
        End Sub
        
        Public Sub New(ByVal endpointConfigurationName As String)
            MyBase.New(endpointConfigurationName)
        End Sub
        
        ''' <summary>
        ''' The address given here replaces the one in the named endpoint configuration, while the
        ''' binding and behaviors still come from config.
        ''' </summary>
        Public Sub New(ByVal endpointConfigurationName As String, ByVal remoteAddress As String)
            MyBase.New(endpointConfigurationName, remoteAddress)
        End Sub
        
        Public Sub New(ByVal endpointConfigurationName As String, ByVal remoteAddress As System.ServiceModel.EndpointAddress)
            MyBase.New(endpointConfigurationName, remoteAddress)
        End Sub
        
        ''' <summary>
        ''' Builds the endpoint entirely in code, with no configuration lookup.
        ''' </summary>
        Public Sub New(ByVal binding As System.ServiceModel.Channels.Binding, ByVal remoteAddress As System.ServiceModel.EndpointAddress)
            MyBase.New(binding, remoteAddress)
        End Sub
        
        Public Function GetData(ByVal value As Integer) As String Implements CyroTix.SensorsDBWebService.IServerDAL.GetData
            Return MyBase.Channel.GetData(value)
        End Function
        
        ''' <summary>
        ''' Returns nothing, yet the contract is request-reply, so the call waits for the empty
        ''' reply and service faults surface here as exceptions.
        ''' </summary>
        Public Sub SetTags(ByVal prmDS As System.Data.DataSet, ByVal callerid As Integer) Implements CyroTix.SensorsDBWebService.IServerDAL.SetTags
            MyBase.Channel.SetTags(prmDS, callerid)
        End Sub
        
        Public Function GetLastRecords(ByVal FarmID As Long, ByVal HouseID As Integer) As System.Data.DataSet Implements CyroTix.SensorsDBWebService.IServerDAL.GetLastRecords
            Return MyBase.Channel.GetLastRecords(FarmID, HouseID)
        End Function
        
        ''' <summary>
        ''' Credentials travel as ordinary message arguments, so any protection comes from the
        ''' binding. The result is a DataSet rather than a scalar ID.
        ''' </summary>
        Public Function GetAccountID(ByVal accountname As String, ByVal password As String) As System.Data.DataSet Implements CyroTix.SensorsDBWebService.IServerDAL.GetAccountID
            Return MyBase.Channel.GetAccountID(accountname, password)
        End Function
        
        Public Function GetClientSystemConfiguration(ByVal AccountID As Integer) As System.Data.DataSet Implements CyroTix.SensorsDBWebService.IServerDAL.GetClientSystemConfiguration
            Return MyBase.Channel.GetClientSystemConfiguration(AccountID)
        End Function
        
        Public Sub SetClientHousesConfiguration(ByVal prmDS As System.Data.DataSet, ByVal AccountID As Integer) Implements CyroTix.SensorsDBWebService.IServerDAL.SetClientHousesConfiguration
            MyBase.Channel.SetClientHousesConfiguration(prmDS, AccountID)
        End Sub
    End Class
    
    ''' <summary>
    ''' ConfigurationName must match the contract attribute of endpoint entries in config, or the
    ''' configuration-based constructors cannot find an endpoint.
    ''' </summary>
    <System.ServiceModel.ServiceContractAttribute(ConfigurationName:="SensorsDBWebService.IServerDAL"),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0")>  _
    Public Interface IServerDAL
        
        ''' <summary>
        ''' Action and ReplyAction identify each operation's request and response messages, and they
        ''' must equal the service's values for the call to be dispatched.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/IServerDAL/GetData", ReplyAction:="http://tempuri.org/IServerDAL/GetDataResponse")>  _
        Function GetData(ByVal value As Integer) As String
        
        <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/IServerDAL/SetTags", ReplyAction:="http://tempuri.org/IServerDAL/SetTagsResponse")>  _
        Sub SetTags(ByVal prmDS As System.Data.DataSet, ByVal callerid As Integer)
        
        <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/IServerDAL/GetLastRecords", ReplyAction:="http://tempuri.org/IServerDAL/GetLastRecordsResponse")>  _
        Function GetLastRecords(ByVal FarmID As Long, ByVal HouseID As Integer) As System.Data.DataSet
        
        <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/IServerDAL/GetAccountID", ReplyAction:="http://tempuri.org/IServerDAL/GetAccountIDResponse")>  _
        Function GetAccountID(ByVal accountname As String, ByVal password As String) As System.Data.DataSet
        
        <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/IServerDAL/GetClientSystemConfiguration", ReplyAction:="http://tempuri.org/IServerDAL/GetClientSystemConfigurationResponse")>  _
        Function GetClientSystemConfiguration(ByVal AccountID As Integer) As System.Data.DataSet
        
        ''' <summary>
        ''' Like SetTags, this returns nothing but still blocks until the reply message arrives.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/IServerDAL/SetClientHousesConfiguration", ReplyAction:="http://tempuri.org/IServerDAL/SetClientHousesConfigurationResponse")>  _
        Sub SetClientHousesConfiguration(ByVal prmDS As System.Data.DataSet, ByVal AccountID As Integer)
    End Interface
End Namespace
