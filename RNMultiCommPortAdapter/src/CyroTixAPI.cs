/*
 * Wraps a multi-port communication adapter with controller-level calls: pinging a controller,
 * reading and writing raw byte messages, and exchanging XML queries for controllers, rooms and
 * values. Byte-based calls store their outcome in the shared m_objRequestResult, which callers,
 * RequestStatus and result then read. XML calls go through the XElement overload of ExecuteRead,
 * which returns a fresh ResultMessage and leaves that shared field alone. Ping and GetCommandSize
 * decode fixed-layout replies into small helper records. Exceptions from the adapter are caught
 * and recorded on a ResultMessage by SetError, and log lines pass through one Logger guarded by a
 * lock object.
 */
using System;
using System.Text;
using GatewayCommObjects;
using PrireVan;
using System.Xml.Linq;

namespace RN_MultiCommPortAdapter
{
    public class CyroTixAPI
    {
        private enum FIX_COMMANDS { PING = 0x00, VERSION = 0x01 }
        private enum FIX_COMMANDS_VERSION { PING = 0x00, VERSION = 0x01 }
        private enum FIX_COMMANDS_SIZE { PING = 0x01, VERSION = 0x01 }
        private enum RxHEADER { Unit, UnitType, MessageVersion, MessageCommand, Answer }
        private enum RESPONSE_MASKS : byte { ENDIAN_MASK = 0x80, UNIT_TYPE_MASK = 0x7F }
        /// <summary>
        /// Picked once in the constructor from the IsXMLProtocol flag.
        /// </summary>
        private enum ProtocolType { RawData, XMLData }

        /// <summary>
        /// Each static property builds a new instance carrying a fixed keyword string, which the
        /// XML ExecuteRead hands to the adapter.
        /// </summary>
        public class QueryType
        {
            private QueryType(string value) { Value = value; }
            public string Value { get; set; }
            public static QueryType Action { get { return new QueryType("COMMAND_ACTION"); } }
            public static QueryType Get { get { return new QueryType("GET"); } }
            public static QueryType Set { get { return new QueryType("SET"); } }
        }

        /// <summary>
        /// Carries the keyword string for a byte-based request; Ping, the byte ExecuteRead and the
        /// read and transmit methods pass one of these to the adapter.
        /// </summary>
        public class MessageType
        {
            private MessageType(string value) { Value = value; }
            public string Value { get; set; }
            public static MessageType Ping { get { return new MessageType("device_type"); } }
            public static MessageType ReadMetaData { get { return new MessageType("mdt"); } }
            public static MessageType ReadMessage { get { return new MessageType("get"); } }
            public static MessageType GetCommandSize { get { return new MessageType("attribute"); } }
            public static MessageType TransmitMessage { get { return new MessageType("set"); } }
            public static MessageType ReadDBMessage { get { return new MessageType("dbi"); } }
        }

        /// <summary>
        /// Outcome of one adapter call: the raw reply bytes, the XML reply, a completion flag and a
        /// clsResult holding the result type and any error details.
        /// </summary>
        public class ResultMessage
        {
            public byte[] ByteArr { get; set; }
            public XElement xData { get; set; }
            public bool isComplete { get; set; }
            public clsResult result { get; set; }

            /// <summary>
            /// Starts in the not-complete state, with an empty byte array and an empty Result
            /// element, so callers can read ByteArr and xData without null checks even if the
            /// request never ran.
            /// </summary>
            public ResultMessage()
            {
                isComplete = false;
                var enc = Encoding.UTF8;
                ByteArr = enc.GetBytes("");
                result = new clsResult();
                xData = new XElement("Result");
            }

            /// <summary>
            /// Same defaults as the parameterless constructor, but also records ClassName on the
            /// contained clsResult.
            /// </summary>
            public ResultMessage(string ClassName)
            {
                isComplete = false;
                var enc = Encoding.UTF8;
                ByteArr = enc.GetBytes("");
                result = new clsResult();
                result.sClassName = ClassName;
                xData = new XElement("Result");
            }
        }

        /// <summary>
        /// Shared by every request method.
        /// </summary>
        private MultiPortAPI m_objCommPortAddpter;
        /// <summary>
        /// Holds the result of the most recent byte-based request or Ping; an XML request does not
        /// replace it.
        /// </summary>
        private ResultMessage m_objRequestResult;

        public event BytesReceivedEvent BytesReceived;
        public event RNPErrorEvent RNPError;

        public string sCyroTix_Timeout = "5";
        private string m_strDebugFolder = "";
        private ProtocolType m_enumProtocolType;
        private Logger m_objLogger;
        private DelegateWriteToLog m_funcWriteToLog;
        /// <summary>
        /// Lock that serialises log-line creation in WriteToLog.
        /// </summary>
        private object m_objSynckLock;

        #region # - # Helper TYPE CLASS # - #
        /// <summary>
        /// Decoding target for a Ping reply. The field widths are 2+2+2+1+4 = 11 bytes, which
        /// matches the size of 11 that Ping requests.
        /// </summary>
        private class DeviceMetadData
        {
            public UInt16 ControllerType;
            public UInt16 ControllerSubType;
            public UInt16 ControllerID;
            public byte deviceStatus;
            public UInt32 deviceSerialNumber;
        }

        /// <summary>
        /// Decoding target for a GetCommandSize reply. The field widths are 4+4+4+1+1 = 14 bytes,
        /// which matches the size that GetCommandSize forces.
        /// </summary>
        private class TableAttribute
        {
            public UInt32 Size;
            public UInt32 TimeDate;
            public UInt32 CRC;
            public byte CustomSize;
            public byte CustomData;
        }
        #endregion
        #region # - # TYPE PROPERTIES # - #
        /// <summary>
        /// Casts the result type of the most recent byte-based request or Ping to a byte.
        /// </summary>
        public byte RequestStatus { get { return (byte)m_objRequestResult.result.eResultType; } }
        public ResultMessage result { get { return m_objRequestResult; } }

        #endregion
        /// <summary>
        /// Device status value that Ping treats as connected.
        /// </summary>
        private const int DS_CONNECTED = 0x03;

        /// <summary>
        /// The lock object, the log delegate and the logger are created before the first WriteToLog
        /// call, because WriteToLog needs both the lock and the logger. m_objRequestResult gets a
        /// default value first so that RequestStatus works before any request. The adapter receives
        /// the same log delegate by ref, so its messages reach this logger as well.
        /// </summary>
        public CyroTixAPI(int WaitTimeOut, string RequestFolder, string ResponseFolder, string CompleteFolder, string DumptFolder, int Baudrate,
                            int NumberOfRetrays = 5, string LogsFolder = "", bool IsXMLProtocol = true, string SavedFilesForDebugFolder = "")
        {
            this.m_objSynckLock = new object();
            this.m_strDebugFolder = SavedFilesForDebugFolder;
            this.m_funcWriteToLog = new DelegateWriteToLog(this.WriteToLog);

            LoggerDefinition objLoggerDefinition = new LoggerDefinition(LogsFolder, "RNMultiCommPortAddapter.log", this.Version(), LogsFolder + @"Archive", 0x05, 100, true, false, true);
            this.m_objLogger = new Logger(objLoggerDefinition);

            this.m_objRequestResult = new ResultMessage();
            this.WriteToLog("CyroTixAPI", "ctor", 0, 0, "Start RNP", 0, false, false, "", false, false, true);
            this.m_objCommPortAddpter = new MultiPortAPI(WaitTimeOut, RequestFolder, ResponseFolder, CompleteFolder, DumptFolder, Baudrate,
                                                            NumberOfRetrays, ref this.m_funcWriteToLog, "");

            if (IsXMLProtocol)
                this.m_enumProtocolType = ProtocolType.XMLData;
            else
                this.m_enumProtocolType = ProtocolType.RawData;
        }


        /// <summary>
        /// Sends the metadata request by default, or the device-type request when PerformRealPing
        /// is set, and asks for 11 bytes. When a complete reply comes back, the out values are
        /// filled, with BigEndian always false and ProtocolVersion always 1. The method returns
        /// true only when the decoded status equals DS_CONNECTED. Any other status, an incomplete
        /// reply or an exception gives false.
        /// </summary>
        public bool Ping(int controllerID, ref int ProtocolVersion, ref int ControlleType, ref bool BigEndian, bool PerformRealPing = false)
        {
            // Device Type              - Used For CW - its is Fix Command For CW - its working with the old protocol.
            //                          - The old protocol its the "get 1 0 0" format.
            // Meta Data (Device Type)  - Work with the realy new protocol
            MessageType objMessageType = MessageType.ReadMetaData;

            DeviceMetadData objDeviceMetadData = new DeviceMetadData();
            byte[] ByteArr = null;
            int intOffset = 0;

            if (PerformRealPing)
            {
                objMessageType = MessageType.Ping;
            }

            try
            {
                // Blocks on the adapter's task through Result and replaces the shared request
                // result with what it returns.
                m_objRequestResult = m_objCommPortAddpter.execMessage(objMessageType, ByteArr, controllerID, 0,
                                                                        11, 0, 0).Result;

                if (m_objRequestResult.isComplete)
                {
                    ByteArr = m_objRequestResult.ByteArr;
                    // intOffset is passed by ref to each converter call, so any advance made by
                    // one decode carries into the next. The fields are read in reply order: type,
                    // subtype, ID, status, serial.
                    Tools.ElementConverterA(ref ByteArr, ref objDeviceMetadData.ControllerType, Tools.DataDirection.fromByteArray, ref intOffset);
                    Tools.ElementConverterA(ref ByteArr, ref objDeviceMetadData.ControllerSubType, Tools.DataDirection.fromByteArray, ref intOffset);
                    Tools.ElementConverterA(ref ByteArr, ref objDeviceMetadData.ControllerID, Tools.DataDirection.fromByteArray, ref intOffset);

                    Tools.ElementConverterA(ref ByteArr, ref objDeviceMetadData.deviceStatus, Tools.DataDirection.fromByteArray, ref intOffset);
                    Tools.ElementConverterA(ref ByteArr, ref objDeviceMetadData.deviceSerialNumber, Tools.DataDirection.fromByteArray, ref intOffset);
                    ControlleType = objDeviceMetadData.ControllerType;
                    BigEndian = false;
                    ProtocolVersion = 1;

                    if (objDeviceMetadData.deviceStatus == DS_CONNECTED)
                    {
                        return true;
                    }

                    return false;
                }
                return false;
            }
            catch (Exception ex)
            {
                // When execMessage itself throws, m_objRequestResult still holds the previous
                // request's object, and the error is written onto that object.
                SetError(ex.ToString(), System.Reflection.MethodBase.GetCurrentMethod().Name, ref m_objRequestResult);
                return false;
            }
        }

        #region # - # API Methods # - #
        /// <summary>
        /// Sends an action query with controller 0 and command 0x01. The reply's xData is
        /// deep-copied back into ControllerResponse through the XElement copy constructor.
        /// </summary>
        public bool GetControllers(ref XElement ControllerResponse, string msgName)
        {
            ResultMessage objRequestResult = ExecuteRead(QueryType.Action, System.Reflection.MethodBase.GetCurrentMethod().Name,
                                                            ControllerResponse, 0, 0,
                                                            0x01, msgName, 0, 0, 0);
            ControllerResponse = new XElement(objRequestResult.xData);
            return objRequestResult.isComplete;
        }

        /// <summary>
        /// Same action-query path as GetControllers, but for the given controllerID with command
        /// 0x00.
        /// </summary>
        public bool GetRooms(ref XElement ControllerResponse, int controllerID, string msgName)
        {
            ResultMessage objRequestResult = ExecuteRead(QueryType.Action, System.Reflection.MethodBase.GetCurrentMethod().Name,
                                                            ControllerResponse, controllerID, 0,
                                                            0x00, msgName, 0, 0, 0);
            ControllerResponse = new XElement(objRequestResult.xData);
            return objRequestResult.isComplete;
        }

        /// <summary>
        /// Success is read from the shared m_objRequestResult, which the byte ExecuteRead has just
        /// replaced, or has left as it was if the call threw.
        /// </summary>
        public bool ReadMessage(ref byte[] ByteArr, int controllerID, int msgCommand, int msgSize, int Offset, int CommandVersion)
        {
            ExecuteRead(MessageType.ReadMessage, System.Reflection.MethodBase.GetCurrentMethod().Name, ref ByteArr,
                            controllerID, msgCommand, msgSize,
                            Offset, CommandVersion);
            return m_objRequestResult.isComplete;
        }

        /// <summary>
        /// Sends a Get query for one room and command. On failure, ControllerResponse becomes a
        /// copy of whatever xData the returned result holds.
        /// </summary>
        public bool ReadMessage(ref XElement ControllerResponse, int controllerID, int RoomNumber, int msgCommand, string msgName, int msgSize, int Offset, int CommandVersion)
        {
            ResultMessage objRequestResult = ExecuteRead(QueryType.Get, System.Reflection.MethodBase.GetCurrentMethod().Name,
                                                            ControllerResponse, controllerID, RoomNumber,
                                                            msgCommand, msgName, msgSize, Offset, CommandVersion);
            ControllerResponse = new XElement(objRequestResult.xData);
            return objRequestResult.isComplete;
        }

        /// <summary>
        /// Follows the same path as the six-argument byte overload; notInUse is not read.
        /// </summary>
        public bool ReadMessage(ref byte[] ByteArr, int controllerID, int msgCommand, int msgSize, int Offset, int CommandVersion, bool notInUse)
        {
            ExecuteRead(MessageType.ReadMessage, System.Reflection.MethodBase.GetCurrentMethod().Name, ref ByteArr,
                            controllerID, msgCommand, msgSize,
                            Offset, CommandVersion);

            return m_objRequestResult.isComplete;
        }

        /// <summary>
        /// The caller's msgSize is replaced by 14, the size of the attribute record, and the
        /// request always starts at offset 0. On success, the first 4 reply bytes, which are the
        /// Size field, are copied into ByteArr. ByteArr must therefore hold at least 4 bytes, or
        /// Array.Copy throws outside any try block.
        /// </summary>
        public bool GetCommandSize(ref byte[] ByteArr, int controllerID, int msgCommand, int msgSize, int CommandVersion)
        {
            TableAttribute objTableAttribute = new TableAttribute();
            int intOffset = 0;

            msgSize = 14;
            byte[] byteResult = new byte[msgSize];
            ExecuteRead(MessageType.GetCommandSize, System.Reflection.MethodBase.GetCurrentMethod().Name, ref byteResult,
                            controllerID, msgCommand, msgSize,
                            0, CommandVersion);

            if (m_objRequestResult.isComplete)
            {
                byteResult = m_objRequestResult.ByteArr;
                Tools.ElementConverterA(ref byteResult, ref objTableAttribute.Size, Tools.DataDirection.fromByteArray, ref intOffset);
                Tools.ElementConverterA(ref byteResult, ref objTableAttribute.TimeDate, Tools.DataDirection.fromByteArray, ref intOffset);
                Tools.ElementConverterA(ref byteResult, ref objTableAttribute.CRC, Tools.DataDirection.fromByteArray, ref intOffset);
                Tools.ElementConverterA(ref byteResult, ref objTableAttribute.CustomSize, Tools.DataDirection.fromByteArray, ref intOffset);
                Tools.ElementConverterA(ref byteResult, ref objTableAttribute.CustomData, Tools.DataDirection.fromByteArray, ref intOffset);
                Array.Copy(byteResult, 0, ByteArr, 0, 4);
                return true;
            }

            return false;
        }

        /// <summary>
        /// Same flow as the byte ReadMessage, but sent with the database-read message type.
        /// </summary>
        public bool ReadDBMessage(ref byte[] ByteArr, int controllerID, int msgCommand, int msgSize, int Offset, int CommandVersion)
        {
            ExecuteRead(MessageType.ReadDBMessage, System.Reflection.MethodBase.GetCurrentMethod().Name, ref ByteArr,
                            controllerID, msgCommand, msgSize,
                            Offset, CommandVersion);
            return m_objRequestResult.isComplete;
        }

        /// <summary>
        /// Goes through the same byte ExecuteRead as the reads, with the set message type. ByteArr
        /// is both the outgoing payload and, afterwards, the reply bytes.
        /// </summary>
        public bool TransmitMessage(ref byte[] ByteArr, int controllerID, int msgCommand, int msgSize, int Offset, int CommandVersion, bool endOfDataToSendIndicator, int tableDelay)
        {
            ExecuteRead(MessageType.TransmitMessage, System.Reflection.MethodBase.GetCurrentMethod().Name, ref ByteArr,
                            controllerID, msgCommand, msgSize, Offset,
                            CommandVersion);

            return m_objRequestResult.isComplete;
        }

        /// <summary>
        /// Sends a Set query with the given XML as its data. Only the completion flag comes back;
        /// the reply element is discarded.
        /// </summary>
        public bool TransmitMessage(XElement data, int controllerID, int RoomNumber, int msgCommand, string msgName, int msgSize, int Offset, int CommandVersion)
        {
            return ExecuteRead(QueryType.Set, System.Reflection.MethodBase.GetCurrentMethod().Name, data, controllerID, RoomNumber,
                                msgCommand, msgName, msgSize, Offset, CommandVersion).isComplete;
        }
        #endregion
        #region # - # API Abort & Resume # - #
        public void AbortProtoclProcess()
        {

        }

        public void ResumeProtoclProcess()
        {

        }
        #endregion
        #region # - Private methodes # - #
        private void ParseMetaDataResponse()
        {
        }
        #endregion
        #region # - # Supporting Methods # - #
        
        /// <summary>
        /// Builds the version string from the assembly's Major, Minor and Revision values. They are
        /// formatted as strings, so the numeric format specifiers have no effect: Major 1, Minor 2
        /// and Revision 3 give "1.2.3".
        /// </summary>
        private string Version()
        {
            string Major = System.Reflection.Assembly.GetExecutingAssembly().GetName().Version.Major.ToString();
            string Minor = System.Reflection.Assembly.GetExecutingAssembly().GetName().Version.Minor.ToString();
            string Build = System.Reflection.Assembly.GetExecutingAssembly().GetName().Version.Revision.ToString();

            string sVersion = String.Format("{0:0}.{1:00}.{2:00}", Major, Minor, Build);

            int result = Convert.ToInt32(sVersion.Replace(".", ""));
            return sVersion;
        }

        /// <summary>
        /// The line is built inside the lock and written outside it, so concurrent callers cannot
        /// interleave line creation. When IsInfo is false, the error-line builder is used, and it
        /// does not take write_anyway, WriteToDebugModuleOnly or EmphasisMsg.
        /// </summary>
        private void WriteToLog(string module_nm = "", string func_nm = "", byte control_num = 0, int table_number = 0, string log_str = "", int attempt = 0, bool write_anyway = false,
                                bool ShowMiliSec = false, string debugModule = "", bool WriteToDebugModuleOnly = false, bool EmphasisMsg = false, bool IsInfo = true)
        {
            string strLogLine = "";

            lock (this.m_objSynckLock)
            {
                if (IsInfo)
                    strLogLine = this.m_objLogger.CreateLoggerInfoLine(module_nm, func_nm, control_num, table_number, log_str, attempt, write_anyway, ShowMiliSec, debugModule, WriteToDebugModuleOnly, EmphasisMsg);
                else
                    strLogLine = this.m_objLogger.CreateLoggerErrorLine(module_nm, func_nm, control_num, table_number, log_str, attempt, ShowMiliSec, debugModule);
            }
            this.m_objLogger.WriteLine(strLogLine);
        }

        /// <summary>
        /// Has no return value: the outcome lands in m_objRequestResult, and ByteArr is replaced
        /// with the reply bytes. If the adapter throws, ByteArr stays unchanged and the error is
        /// set on the previous shared result.
        /// </summary>
        private void ExecuteRead(MessageType ReadMessageType, string caller, ref byte[] ByteArr, int controllerID, int msgCommand, int msgSize, int Offset, int CommandVersion)
        {
            try
            {
                m_objRequestResult = m_objCommPortAddpter.execMessage(ReadMessageType, ByteArr, controllerID, msgCommand, msgSize,
                                                                        Offset, CommandVersion).Result;

                ByteArr = m_objRequestResult.ByteArr;
            }
            catch (Exception ex)
            {
                SetError(ex.ToString(), caller, ref m_objRequestResult);
            }
        }

        /// <summary>
        /// Works on a local ResultMessage and returns it without touching m_objRequestResult. On
        /// success, it logs the ControllerResponse argument it was given. Any result type other
        /// than RT_SUCCESS is marked incomplete with a fixed failure description, and an exception
        /// is marked with its text.
        /// </summary>
        private ResultMessage ExecuteRead(QueryType MessageQueryType, string caller, XElement ControllerResponse, int controllerID,
                                            int RoomNumber, int msgCommand, string msgName, int msgSize, int Offset, int CommandVersion)
        {
            ResultMessage objRequestResult = new ResultMessage();

            try
            {
                objRequestResult = m_objCommPortAddpter.execMessage(MessageQueryType, ControllerResponse, controllerID, RoomNumber, msgCommand,
                                                                        msgName, msgSize, Offset, CommandVersion);

                if (objRequestResult.result.eResultType == resultType.RT_SUCCESS)
                {
                    WriteToLog("CyroTixAPI", "ExecuteRead", 0, 0, "Response:\n" + ControllerResponse.ToString() + "\n",
                                   0, true, false, "", false, false, true);
                    return objRequestResult;
                }
                else
                {
                    SetError("Failed to received response from controller", caller, ref objRequestResult);
                }
            }
            catch (Exception ex)
            {
                SetError(ex.ToString(), caller, ref objRequestResult);
            }
            return objRequestResult;
        }

        /// <summary>
        /// Clears isComplete and stamps the local time in the current culture's format, along with
        /// the description and the calling method's name. The result type is left as it was.
        /// </summary>
        private void SetError(string ErrorDescription, string FunctionName, ref ResultMessage ErrResponse)
        {
            ErrResponse.isComplete = false;
            ErrResponse.result.sErrDateTime = DateTime.Now.ToString(); ;
            ErrResponse.result.sErrDescription = ErrorDescription;
            ErrResponse.result.sMethodName = FunctionName;
        }
        #endregion
    }
    /// <summary>
    /// Events declared on CyroTixAPI use this delegate type.
    /// </summary>
    public delegate void BytesReceivedEvent(int BytesReceived);
    public delegate void RNPErrorEvent(object objProtocolError);

    /// <summary>
    /// Has the same signature as WriteToLog, so the constructor can bind that method and pass it to
    /// MultiPortAPI.
    /// </summary>
    public delegate void DelegateWriteToLog(string module_nm = "", string func_nm = "", byte control_num = 0, int table_number = 0, string log_str = "", int attempt = 0, bool write_anyway = false,
                                            bool ShowMiliSec = false, string debugModule = "", bool WriteToDebugModuleOnly = false, bool EmphasisMsg = false, bool IsInfo = true);
}
