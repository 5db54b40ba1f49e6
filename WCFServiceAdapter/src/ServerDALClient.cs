/*
 * A WCF client proxy that forwards each IServerDAL operation to the channel provided by
 * ClientBase. Most methods that return data catch every exception and return an error result
 * instead of throwing. That result is a DataSet, or its first table, built by SetErrorResponse: it
 * holds one ErrorData row with a numeric code and a message. GetData and the three void methods do
 * not catch, so their failures reach the caller as exceptions. All error results share one DataSet
 * owned by the instance. GetWCFVersion reports the version of this assembly as both parts and a
 * single integer.
 */
using System;
using Microsoft.VisualBasic;
using System.ServiceModel;
using System.Reflection;
using System.Data;

namespace WCFServiceAdapter
{

    public class ServerDALClient : System.ServiceModel.ClientBase<WCFServiceAdapter.IServerDAL>, WCFServiceAdapter.IServerDAL
    {
        /// <summary>
        /// One DataSet is reused for every error result. SetErrorResponse clears and refills it, so
        /// a DataSet returned by an earlier failed call changes when a later call fails.
        /// </summary>
        private System.Data.DataSet m_dsResponse;
        /// <summary>
        /// Holds the ErrorData table currently inside m_dsResponse. It is disposed and replaced on
        /// the next failure.
        /// </summary>
        private System.Data.DataTable m_dtErrorResponse;
        private System.Data.DataRow m_dr;



        /// <summary>
        /// Every constructor creates m_dsResponse, because SetErrorResponse uses it without a null
        /// check.
        /// </summary>
        public ServerDALClient()
        {
            m_dsResponse = new DataSet();
        }

        public ServerDALClient(string endpointConfigurationName)
            : base(endpointConfigurationName)
        {
            m_dsResponse = new DataSet();
        }

        public ServerDALClient(string endpointConfigurationName, string remoteAddress)
            : base(endpointConfigurationName, remoteAddress)
        {
            m_dsResponse = new DataSet();
        }

        public ServerDALClient(string endpointConfigurationName, System.ServiceModel.EndpointAddress remoteAddress)
            : base(endpointConfigurationName, remoteAddress)
        {
            m_dsResponse = new DataSet();
        }

        public ServerDALClient(System.ServiceModel.Channels.Binding binding, System.ServiceModel.EndpointAddress remoteAddress)
            : base(binding, remoteAddress)
        {
            m_dsResponse = new DataSet();
        }

        /// <summary>
        /// There is no try/catch here, so a communication failure or service fault propagates to
        /// the caller as an exception.
        /// </summary>
        public string GetData(int value)
        {
            return base.Channel.GetData(value);
        }

        /// <summary>
        /// Failures are returned, not thrown. Callers should check the result for an ErrorData
        /// table before reading it as SetTags output.
        /// </summary>
        public System.Data.DataSet SetTags(System.Data.DataSet prmDS, int callerid)
        {
            try
            {
                return base.Channel.SetTags(prmDS, callerid);
            }
            catch (Exception ex)
            {
                return SetErrorResponse(ex, "SetTags");
            }
        }

        public System.Data.DataSet GetLastRecords(long FarmID, int HouseID)
        {
            try
            {
                return base.Channel.GetLastRecords(FarmID, HouseID);
            }
            catch (Exception ex)
            {
                return SetErrorResponse(ex, "GetLastRecords");
            }
        }

        public System.Data.DataSet GetAccountID(string accountname, string password)
        {
            try
            {
                return base.Channel.GetAccountID(accountname, password);
            }
            catch (Exception ex)
            {
                return SetErrorResponse(ex, "GetAccountID");
            }
        }

        public System.Data.DataSet GetClientSystemConfiguration(int AccountID)
        {
            try
            {
                return base.Channel.GetClientSystemConfiguration(AccountID);
            }
            catch (Exception ex)
            {
                return SetErrorResponse(ex, "GetClientSystemConfiguration");
            }
        }

        /// <summary>
        /// Like InsertRealTimeData and InsertRealTimeAlarmsData, this void call has no catch, so
        /// failures surface as exceptions.
        /// </summary>
        public void SetClientHousesConfiguration(DataSet prmDS, int AccountID)
        {
            base.Channel.SetClientHousesConfiguration(prmDS, AccountID);
        }

        public System.Data.DataSet GetHouseRealTimeData(int FarmID, int HouseID)
        {
            try
            {
                return base.Channel.GetHouseRealTimeData(FarmID, HouseID);
            }
            catch (Exception ex)
            {
                return SetErrorResponse(ex, "GetHouseRealTimeData");
            }
        }

        public System.Data.DataSet GetHouseRealTimeAlarms(int FarmID, int HouseID)
        {
            try
            {
                return Channel.GetHouseRealTimeAlarms(FarmID, HouseID);
            }
            catch (Exception ex)
            {
                return SetErrorResponse(ex, "GetHouseRealTimeAlarms");
            }
        }

        public void InsertRealTimeData(DataSet prmDS, int AccountID)
        {
            base.Channel.InsertRealTimeData(prmDS, AccountID);
        }

        public void InsertRealTimeAlarmsData(DataTable AlarmsData)
        {
            Channel.InsertRealTimeAlarmsData(AlarmsData);
        }

        public System.Data.DataTable GetHouseTagsData(int FarmID, int ControllerID, int FlockID, int HouseID)
        {
            try
            {
                return base.Channel.GetHouseTagsData(FarmID, ControllerID, FlockID, HouseID);
            }
            catch (Exception ex)
            {
                // Tables[0] is the ErrorData table, because SetErrorResponse clears the set before
                // adding it as the only table.
                return SetErrorResponse(ex, "GetHouseTagsData").Tables[0];
            }
        }

        public System.Data.DataTable CyroTixLogToFile(bool IsError, string LogMessage)
        {
            try
            {
                return base.Channel.CyroTixLogToFile(IsError, LogMessage);
            }
            catch (Exception ex)
            {
                return SetErrorResponse(ex, "CyroTixLogToFile").Tables[0];
            }
        }

        public System.Data.DataTable GetVersions()
        {
            try
            {
                return base.Channel.GetVersions();
            }
            catch (Exception ex)
            {
                return SetErrorResponse(ex, "GetVersions").Tables[0];
            }
        }

        public System.Data.DataTable GetServerDateFormat()
        {
            try
            {
                return base.Channel.GetServerDateFormat();
            }
            catch (Exception ex)
            {
                return SetErrorResponse(ex, "GetServerDateFormat").Tables[0];
            }
        }

        /// <summary>
        /// Builds the version from the executing assembly: Major unpadded, Minor and Revision
        /// padded to two digits, and Build not used. For 2.5.13, strVersion is "20513" and
        /// intVersion is 20513. A Revision of 100 or more takes three digits, so 1.2.345 gives
        /// "102345".
        /// </summary>
        public WCFVersion GetWCFVersion()
        {
            WCFVersion WCFVersionStruct = default(WCFVersion);

            WCFVersionStruct.Major = (int)(Assembly.GetExecutingAssembly().GetName().Version.Major);
            WCFVersionStruct.Minor = (int)Assembly.GetExecutingAssembly().GetName().Version.Minor;
            WCFVersionStruct.Revision = (int)Assembly.GetExecutingAssembly().GetName().Version.Revision;
            WCFVersionStruct.strVersion = string.Format("{0:0}{1:00}{2:00}", WCFVersionStruct.Major, WCFVersionStruct.Minor, WCFVersionStruct.Revision);
            WCFVersionStruct.intVersion = Microsoft.VisualBasic.CompilerServices.Conversions.ToInteger(WCFVersionStruct.strVersion);
            return WCFVersionStruct;
        }

        /// <summary>
        /// A value type with public fields, filled and returned by copy from GetWCFVersion.
        /// </summary>
        public struct WCFVersion
        {
            public int Major;
            public int Minor;
            public int Revision;
            public string strVersion;
            public int intVersion;
        }


        public DataTable UploadMainScreenMetaData(System.Data.DataTable MainScreenMetaData, int FarmID, int ControllerID, int FlockID, int HouseID)
        {
            try
            {
                return base.Channel.UploadMainScreenMetaData(MainScreenMetaData, FarmID, ControllerID, FlockID, HouseID);
            }
            catch (Exception ex)
            {
                return SetErrorResponse(ex, "UploadMainScreenMetaData").Tables[0];
            }

        }

        public DataSet GetTablesTemplates()
        {
            try
            {
                return base.Channel.GetTablesTemplates();
            }
            catch (Exception ex)
            {
                return SetErrorResponse(ex, "GetTablesTemplates");
            }
        }

        /// <summary>
        /// Turns an exception into a one-row ErrorData table inside the shared m_dsResponse. Func
        /// names the failing operation in the message.
        /// </summary>
        private System.Data.DataSet SetErrorResponse(Exception ex, string Func)
        {

            // The previous error table is disposed here, even though a caller may still hold it
            // through an earlier result.
            if ((m_dtErrorResponse != null))
            {
                m_dtErrorResponse.Dispose();
                m_dtErrorResponse = null;
            }

            // Clearing first leaves ErrorData as the only table, which the Tables[0] callers
            // depend on.
            m_dsResponse.Tables.Clear();

            m_dtErrorResponse = new DataTable("ErrorData");

            // Columns added by name alone have type string, so the codes below are stored as text
            // such as "-800".
            m_dtErrorResponse.Columns.Add("ErrorCode");
            m_dtErrorResponse.Columns.Add("ErrorMessage");

            m_dr = m_dtErrorResponse.NewRow();
            // The code is chosen by matching the exception type's short name: -800 by default,
            // -801 for ActionNotSupported, -802 for EndpointNotFound or Timeout, and -804 for
            // ServerTooBusy. The checks run in order and each match overwrites the last, so a
            // TimeoutException ends as -802.
            m_dr["ErrorCode"] = -800;

            if (ex.GetType().Name.Contains("ActionNotSupported"))
            {
                m_dr["ErrorCode"] = -801;
            }

            // The single | evaluates both Contains calls, but the outcome is the same as with ||.
            if (ex.GetType().Name.Contains("EndpointNotFound") | ex.GetType().Name.Contains("Timeout"))
            {
                m_dr["ErrorCode"] = -802;
            }

            if (ex.GetType().Name.Contains("ServerTooBusy"))
            {
                m_dr["ErrorCode"] = -804;
            }

            // The message is the function name, a CRLF, then ex.ToString(), which includes the
            // stack trace and any inner exceptions.
            m_dr["ErrorMessage"] = "Function Name:" + Func + "\r\n" + ex.ToString();

            // For an unsupported action, the detailed text is replaced by a short line naming only
            // the function.
            if (ex.GetType().Name.Contains("ActionNotSupported"))
            {
                m_dr["ErrorMessage"] = "Function Name:" + Func + " Not Supported By The Remote WCF";
            }

            m_dtErrorResponse.Rows.Add(m_dr);
            m_dsResponse.Tables.Add(m_dtErrorResponse);

          
            // Returns the shared instance rather than a copy, so its contents last only until the
            // next failure on this client.
            return m_dsResponse;
        }
    }
}
