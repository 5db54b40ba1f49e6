/*
 * Declares the WCF service contract that the client channel is built from. Its operations read and
 * write account, configuration, tag, real-time, alarm, log, version and template data, mostly as
 * DataSet or DataTable objects. Each operation is bound to an explicit SOAP Action and ReplyAction
 * URI, and these strings must match the ones the service exposes for a call to be dispatched and
 * its reply accepted.
 */
using System;
using System.ServiceModel;
using System.Data;


namespace WCFServiceAdapter
{
    /// <summary>
    /// No Name or Namespace is given, so WCF derives the contract name from the interface and uses
    /// its default namespace. The service must expose the same contract identity.
    /// </summary>
    [ServiceContractAttribute()]
    public interface IServerDAL
    {

        /// <summary>
        /// GetData is a plain string round trip. Its client wrapper does not catch failures, unlike
        /// most operations here.
        /// </summary>
        [OperationContractAttribute(Action = "http://tempuri.org/IServerDAL/GetData", ReplyAction = "http://tempuri.org/IServerDAL/GetDataResponse")]
        string GetData(int value);

        /// <summary>
        /// SetTags sends a DataSet and receives one back. callerid is passed to the service
        /// unchanged.
        /// </summary>
        [OperationContractAttribute(Action = "http://tempuri.org/IServerDAL/SetTags", ReplyAction = "http://tempuri.org/IServerDAL/SetTagsResponse")]
        DataSet SetTags(DataSet prmDS, int callerid);

        [OperationContractAttribute(Action = "http://tempuri.org/IServerDAL/GetLastRecords", ReplyAction = "http://tempuri.org/IServerDAL/GetLastRecordsResponse")]
        DataSet GetLastRecords(long FarmID, int HouseID);

        [OperationContractAttribute(Action = "http://tempuri.org/IServerDAL/GetAccountID", ReplyAction = "http://tempuri.org/IServerDAL/GetAccountIDResponse")]
        DataSet GetAccountID(string accountname, string password);

        [OperationContractAttribute(Action = "http://tempuri.org/IServerDAL/GetClientSystemConfiguration", ReplyAction = "http://tempuri.org/IServerDAL/GetClientSystemConfigurationResponse")]
        DataSet GetClientSystemConfiguration(int AccountID);

        /// <summary>
        /// The void operations are still request-reply, because each has a ReplyAction and none is
        /// marked IsOneWay. The caller therefore waits for the service to finish and receives any
        /// fault it raises.
        /// </summary>
        [OperationContractAttribute(Action = "http://tempuri.org/IServerDAL/SetClientHousesConfiguration", ReplyAction = "http://tempuri.org/IServerDAL/SetClientHousesConfigurationResponse")]
        void SetClientHousesConfiguration(DataSet prmDS, int AccountID);

        [OperationContractAttribute(Action = "http://tempuri.org/IServerDAL/GetHouseRealTimeData", ReplyAction = "http://tempuri.org/IServerDAL/GetHouseRealTimeDataResponse")]
        DataSet GetHouseRealTimeData(int FarmID, int HouseID);

        [OperationContractAttribute(Action = "http://tempuri.org/IServerDAL/InsertRealTimeData", ReplyAction = "http://tempuri.org/IServerDAL/InsertRealTimeDataResponse")]
        void InsertRealTimeData(DataSet prmDS, int AccountID);

        [OperationContractAttribute(Action = "http://tempuri.org/IServerDAL/InsertRealTimeAlarmsData", ReplyAction = "http://tempuri.org/IServerDAL/InsertRealTimeAlarmsDataResponse")]
        void InsertRealTimeAlarmsData(DataTable AlarmsData);

        /// <summary>
        /// The ReplyAction here is the same URI as the Action, without the Response suffix used
        /// elsewhere. The service's reply must carry exactly this action.
        /// </summary>
        [OperationContractAttribute(Action = "http://tempuri.org/IServerDAL/GetHouseTagsData", ReplyAction = "http://tempuri.org/IServerDAL/GetHouseTagsData")]
        DataTable GetHouseTagsData(int FarmID, int ControllerID, int FlockID, int HouseID);

        /// <summary>
        /// A bool flag and a message string are sent, and a DataTable comes back. The table's
        /// contents are defined by the service.
        /// </summary>
        [OperationContractAttribute(Action = "http://tempuri.org/IServerDAL/CyroTixLogToFile", ReplyAction = "http://tempuri.org/IServerDAL/CyroTixLogToFileResponse")]
        DataTable CyroTixLogToFile(bool IsError, string LogMessage);

        [OperationContractAttribute(Action = "http://tempuri.org/IServerDAL/GetVersions", ReplyAction = "http://tempuri.org/IServerDAL/GetVersionsResponse")]
        DataTable GetVersions();

        [OperationContractAttribute(Action = "http://tempuri.org/IServerDAL/GetServerDateFormat", ReplyAction = "http://tempuri.org/IServerDAL/GetServerDateFormatResponse")]
        DataTable GetServerDateFormat();

        /// <summary>
        /// The DataTable is uploaded together with four integer keys. Changing the parameter order
        /// or names changes the wire contract.
        /// </summary>
        [OperationContractAttribute(Action = "http://tempuri.org/IServerDAL/UploadMainScreenMetaData", ReplyAction = "http://tempuri.org/IServerDAL/UploadMainScreenMetaDataResponse")]
        DataTable UploadMainScreenMetaData(DataTable MainScreenMetaData, int FarmID, int ControllerID, int FlockID, int HouseID);


        [OperationContractAttribute(Action = "http://tempuri.org/IServerDAL/GetHouseRealTimeAlarms", ReplyAction = "http://tempuri.org/IServerDAL/GetHouseRealTimeAlarmsResponse")]
        DataSet GetHouseRealTimeAlarms(int FarmID, int HouseID);

        /// <summary>
        /// Takes no arguments and returns a whole DataSet, so the response size depends entirely on
        /// what the service puts in it.
        /// </summary>
        [OperationContractAttribute(Action = "http://tempuri.org/IServerDAL/GetTablesTemplates", ReplyAction = "http://tempuri.org/IServerDAL/GetTablesTemplatesResponse")]
        DataSet GetTablesTemplates();

    }
}
