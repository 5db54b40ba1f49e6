/*
 * Talks to a device through shared folders. Each request becomes a .req file whose name carries a
 * fresh GUID, the message type, the controller, the packed command and version, the offset and the
 * size. The caller then waits, over a set number of attempts, for a matching reply file. The
 * binary path waits asynchronously for a .complete marker and then reads a .resp file; it also
 * watches for a .err file. The XML path blocks while it waits for the .resp file itself.
 * CreateRequestFile sets m_strFileName and clears m_boolIsReadyResponse, and execMessage reads
 * both, so it must run first. SetRequestTimeOut sets each attempt's wait.
 */
using System;
using System.Text.RegularExpressions;
using System.Threading.Tasks;
using System.IO;
using System.Xml.Linq;
using System.Collections.Generic;
using PrireVan;
using static RN_MultiCommPortAdapter.CyroTixAPI;

namespace RN_MultiCommPortAdapter
{
    class MultiPortAPI
    {
        private const int DEVICE_PROCESS_TIME = 500;  //Time to wait while protocol converter process the request
        /// <summary>
        /// Used twice: as the pause between attempts in the binary path, and as the per-unit
        /// multiplier in DataTerminalTimeout.
        /// </summary>
        private const int DEVICE_SAVE_TIME = 1000;  //time to wait while protocol converter process the request
        private const int BUSY_HOLD_TIME = 500; //Time wait after send data or getting response from the device
        private const int DATA_HOLD_TIME = 30; //The time data held at the device before sent.
        private const int DEVICE_BAUD_RATE = 9600;
        /// <summary>
        /// A fixed amount added to every per-attempt timeout in SetRequestTimeOut.
        /// </summary>
        private const int WAIT_FOR_PARSI = 1500;
        /// <summary>
        /// The GUID plus the command and version tags, and the room in the XML path; this becomes
        /// the unique middle part of the request file name.
        /// </summary>
        private string m_strGd;
        /// <summary>
        /// Per instance, so requests of two instances in flight at once keep their own ready flag
        /// and file name; requests on one instance must not overlap.
        /// </summary>
        private bool m_boolIsReadyResponse = false;
        private string m_strFileName = "";
        /// <summary>
        /// The per-attempt wait in milliseconds that SetRequestTimeOut recomputes for every
        /// request.
        /// </summary>
        private int m_intWaitTimeForResponse;
        /// <summary>
        /// Added once to the next timeout and then reset to 0 by SetRequestTimeOut, so it affects a
        /// single request only.
        /// </summary>
        private int m_intTableDelay;
        private int m_intMsgSize;
        /// <summary>
        /// Created and started in the constructors on the complete and dump folders; execMessage
        /// awaits single files through WaitForFile and then reads IsFileReady.
        /// </summary>
        private RFileSystemWatcher m_objWatcher;
        /// <summary>
        /// The number of wait attempts per request. If it is 0, the wait loops never run.
        /// </summary>
        private int m_intNumberOfRetrays;
        private DelegateWriteToLog m_funcWriteToLog;
        /// <summary>
        /// These four folder strings are normalized in place by Tools.ValidateFolderName. Later
        /// code joins them directly to file names, as in CompleteLocation + CompleteFile.
        /// </summary>
        private string m_strCyroTixFolderLocationRequest = "";
        private string m_strCyroTixFolderLocationResponse = "";
        private string m_strCyroTixFolderLocationComplete = "";
        private string m_strCyroTixFolderLocationDumpt = "";
        /// <summary>
        /// Added as-is, in milliseconds, to every per-attempt timeout.
        /// </summary>
        private int m_intDeviceDelayTime = 1;
        private int m_intBaudrate = 9600;
        private string m_strDebugFolder = "";

        /// <summary>
        /// Stores the folders, the baud rate and the retry settings, and normalizes each folder in
        /// place. It then starts a watcher for *.complete files in the complete folder and *.err
        /// files in the dump folder, so requests can be awaited right after construction.
        /// </summary>
        public MultiPortAPI(int DeviceDelayTime, string RequestFolder, string ResponseFolder, string CompleteFolder, string DumptFolder, int Baudrate, int NumberOfRetrays, string LogsFolder,string SavedFilesForDebugFolder="")
        {
            m_strDebugFolder = SavedFilesForDebugFolder;
            m_strCyroTixFolderLocationRequest = RequestFolder;
            m_strCyroTixFolderLocationResponse = ResponseFolder;
            m_strCyroTixFolderLocationComplete = CompleteFolder;
            m_strCyroTixFolderLocationDumpt = DumptFolder;
            m_intBaudrate = Baudrate;
            m_intNumberOfRetrays = NumberOfRetrays;
            m_intDeviceDelayTime = DeviceDelayTime;
            // LogsFolder is normalized here, but it is only a local copy of the argument and no
            // field stores it.
            Tools.ValidateFolderName(ref LogsFolder, true, true, false);
            Tools.ValidateFolderName(ref m_strCyroTixFolderLocationRequest, true, true, false);
            Tools.ValidateFolderName(ref m_strCyroTixFolderLocationResponse, true, true, false);
            Tools.ValidateFolderName(ref m_strCyroTixFolderLocationComplete, true, true, false);
            Tools.ValidateFolderName(ref m_strCyroTixFolderLocationDumpt, true, true, false);
            List<WatcherSetting> WatcherFoldersSettings = new List<WatcherSetting>();
            // The same notify filters are used for both folders; only the path and the file
            // pattern differ.
            WatcherSetting WatItem = new WatcherSetting(m_strCyroTixFolderLocationComplete, "*.complete", "", NotifyFilters.FileName | NotifyFilters.DirectoryName | NotifyFilters.LastWrite | NotifyFilters.LastAccess, null, null);
            WatcherFoldersSettings.Add(WatItem);
            WatItem = new WatcherSetting(m_strCyroTixFolderLocationDumpt, "*.err", "", NotifyFilters.FileName | NotifyFilters.DirectoryName | NotifyFilters.LastWrite | NotifyFilters.LastAccess, null, null);
            WatcherFoldersSettings.Add(WatItem);
            // The watcher gets both settings at once, and StartWatchAll starts them together.
            m_objWatcher = new RFileSystemWatcher(WatcherFoldersSettings);
            m_objWatcher.StartWatchAll();
            m_funcWriteToLog("MultiPortAPI", "ctor", 0, 0, "Start Multi API", 0, false, false, "", false, true, true);
        }

        /// <summary>
        /// Does the same setup as the other constructor but logs through a delegate the caller
        /// supplies. The delegate is passed by ref, but only its current value is copied into
        /// m_funcWriteToLog.
        /// </summary>
        public MultiPortAPI(int DeviceDelayTime, string RequestFolder, string ResponseFolder, string CompleteFolder, string DumptFolder, int Baudrate, int NumberOfRetrays, ref DelegateWriteToLog WriteToLog, string SavedFilesForDebugFolder = "")
        {


            m_strDebugFolder = SavedFilesForDebugFolder;
            m_funcWriteToLog = WriteToLog;
            m_strCyroTixFolderLocationRequest = RequestFolder;
            m_strCyroTixFolderLocationResponse = ResponseFolder;
            m_strCyroTixFolderLocationComplete = CompleteFolder;
            m_strCyroTixFolderLocationDumpt = DumptFolder;
            m_intBaudrate = Baudrate;
            m_intNumberOfRetrays = NumberOfRetrays;
            m_intDeviceDelayTime = DeviceDelayTime;
            Tools.ValidateFolderName(ref m_strCyroTixFolderLocationRequest, true, true, false);
            Tools.ValidateFolderName(ref m_strCyroTixFolderLocationResponse, true, true, false);
            Tools.ValidateFolderName(ref m_strCyroTixFolderLocationComplete, true, true, false);
            Tools.ValidateFolderName(ref m_strCyroTixFolderLocationDumpt, true, true, false);
            List<WatcherSetting> WatcherFoldersSettings = new List<WatcherSetting>();
            WatcherSetting WatItem = new WatcherSetting(m_strCyroTixFolderLocationComplete, "*.complete", "", NotifyFilters.FileName | NotifyFilters.DirectoryName | NotifyFilters.LastWrite | NotifyFilters.LastAccess, null, null);
            WatcherFoldersSettings.Add(WatItem);
            WatItem = new WatcherSetting(m_strCyroTixFolderLocationDumpt, "*.err", "", NotifyFilters.FileName | NotifyFilters.DirectoryName | NotifyFilters.LastWrite | NotifyFilters.LastAccess, null, null);
            WatcherFoldersSettings.Add(WatItem);
            m_objWatcher = new RFileSystemWatcher(WatcherFoldersSettings);
            m_objWatcher.StartWatchAll();
            m_funcWriteToLog("MultiPortAPI", "ctor", 0, 0, "Start Multi API", 0, false, false, "", false, true, true);
        }
        /// <summary>
        /// Binary request and reply. Each attempt first checks whether the .complete marker already
        /// exists. If not, it sleeps DEVICE_SAVE_TIME, looks for a .err file and otherwise awaits
        /// the marker. When the reply is ready and successful, the .resp bytes are read and copied
        /// into byteArr, and the reply files are deleted. Error files produce an Error result
        /// carrying the code from the file name; an exhausted wait gives code 119 and an exception
        /// gives code 112.
        /// </summary>
        public async Task<ResultMessage> execMessage(MessageType msgType, byte[] byteArr, int controllerID, int msgCommand, int msgSize, int Offset, int CommandVersion)
        {
            // This must run before the file names below are built: it sets m_strFileName and
            // clears the ready flag.
            ResultMessage res = CreateRequestFile(msgType, byteArr, controllerID, msgCommand, msgSize, Offset, CommandVersion);
            // Computes the wait for one attempt from the message size. The example under
            // SetRequestTimeOut shows the numbers.
            m_intWaitTimeForResponse = SetRequestTimeOut(msgSize);
            string ResponseLocation = m_strCyroTixFolderLocationResponse;
            string CompleteLocation = m_strCyroTixFolderLocationComplete;
            // The marker and the reply share the request's base name and differ only by extension.
            string CompleteFile = m_strFileName + ".complete";
            string ResponseFile = m_strFileName + ".resp";

            if (res.result.eResultType == resultType.Error)
            {
                return res;
            }
            int NumberOfRetrays = m_intNumberOfRetrays;
            #region new code with detect error file
            try
            {
                res.isComplete = false;
                // Each pass uses up one attempt. The loop ends early once a marker or an error
                // file sets the ready flag. Without a reply, the total wait is about attempts ×
                // (1000 ms + timeout).
                while (NumberOfRetrays > 0 && !m_boolIsReadyResponse)
                {
                    //check if file complete already exists (fast response)
                    if (File.Exists(CompleteLocation + CompleteFile))
                    {
                        m_boolIsReadyResponse = true;

                    }
                    else
                    {
                        // Pauses between the marker check and the error-file search, so a slow
                        // reply gets time to appear before the watcher wait.
                        System.Threading.Thread.Sleep(DEVICE_SAVE_TIME);
                        bool isErrFileFound = false;
                        // The pattern matches the base name followed by any text before .err, so a
                        // name that also carries an error code still matches. Only the top level
                        // of the dump folder is searched.
                        String[] ErrFileList = Directory.GetFiles(m_strCyroTixFolderLocationDumpt, m_strFileName + "*" + ".err", SearchOption.TopDirectoryOnly);
                        if (ErrFileList.Length > 0)
                        {
                            isErrFileFound = true;
                            // From here on, m_strFileName holds the path of the first match as
                            // Directory.GetFiles returned it, not the base name. Later messages
                            // use this value.
                            m_strFileName = ErrFileList[0].ToString();
                        }
                        if (!m_boolIsReadyResponse & isErrFileFound)
                        {
                            // The code is the text between "ERR" and ".err" in the matched name;
                            // see GetErrCodeFromFileName.
                            string ErrCode = GetErrCodeFromFileName(m_strFileName);
                            ResponseLocation = m_strCyroTixFolderLocationDumpt;
                            ResponseFile = m_strFileName;
                            res.result.eResultType = resultType.Error;
                            res.result.sErrDescription = ErrCode;
                            res.result.sFreeText = "Error file received from controller: {" + ResponseLocation + ResponseFile + "}.";
                            m_boolIsReadyResponse = true;
                        }
                        else
                        {
                            // Waits for the marker for at most the per-attempt timeout. Readiness
                            // comes from the watcher's IsFileReady after the wait, not from the
                            // returned task value.
                            await m_objWatcher.WaitForFile(CompleteLocation, CompleteFile, Convert.ToInt32(m_intWaitTimeForResponse));
                            m_boolIsReadyResponse = m_objWatcher.IsFileReady;
                        }
                    }
                    // Counted on every pass, including the one that found the reply.
                    NumberOfRetrays -= 1;
                }
                if (m_boolIsReadyResponse)
                {
                    if (res.result.eResultType == resultType.Success)
                    {
                        ReadResponseFile(ResponseLocation, ResponseFile, ref res);
                        if (byteArr != null)
                        {
                            // Copies min(reply length, buffer length) bytes into the caller's
                            // buffer. For example, a 10-byte reply into an 8-byte buffer copies 8
                            // bytes. A 6-byte reply copies 6 bytes and leaves the last 2 bytes of
                            // the buffer unchanged.
                            if (res.ByteArr.Length > byteArr.Length)
                            {
                                Array.Copy(res.ByteArr, byteArr, byteArr.Length);
                            }
                            else
                            {
                                Array.Copy(res.ByteArr, byteArr, res.ByteArr.Length);
                            }
                        }
                        res.isComplete = true;
                    }
                    // This deletion runs on the error-file path as well, using the location and
                    // name set there.
                    Tools.File_DeleteOne(ResponseLocation, ResponseFile);
                    Tools.File_DeleteOne(CompleteLocation, CompleteFile);

                }
                else
                {
                    // The loop ended without a ready flag, so every attempt was used. With a retry
                    // count of 0 this is reached without any wait.
                    if (!m_boolIsReadyResponse && NumberOfRetrays == 0)
                    {
                        res.result.eResultType = resultType.Error;
                        res.result.sErrDescription = "119";
                        res.result.sFreeText = "Error while waiting To Result File: {" + m_strCyroTixFolderLocationResponse + m_strFileName + ".resp}.";

                    }
                }
                return res;
            }
            catch (Exception e)
            {

                // Any exception while waiting or reading ends up here. Its full text goes into
                // sFreeText and the code is 112.
                res.result.eResultType = resultType.Error;
                res.result.sErrDescription = "112";
                res.result.sFreeText = string.Format("Error {0} while waiting To Result File: {1} {2}.resp.",e, m_strCyroTixFolderLocationResponse, m_strFileName);
                return res;
            }
            #endregion
        }


        /// <summary>
        /// XML request and reply, and synchronous. Each attempt checks whether the .resp file
        /// already exists and otherwise blocks on the watcher for it. If that fails, it checks for
        /// a .err file with exactly the base name. Whichever file is found is loaded as XML into
        /// res.xData and then deleted. Unlike the binary path there is no sleep between attempts,
        /// and errors are described in text rather than by numeric codes.
        /// </summary>
        public ResultMessage execMessage(QueryType msgType, XElement xData, int controllerID, int RoomNumber, int msgCommand, string msgName, int msgSize, int Offset, int CommandVersion)
        {
            ResultMessage res = CreateRequestFile(msgType, xData, controllerID, RoomNumber, msgCommand, msgName, msgSize, Offset, CommandVersion);
            m_intWaitTimeForResponse = SetRequestTimeOut(msgSize);
            string ResponseLocation = m_strCyroTixFolderLocationResponse;
            string ResponseFile = m_strFileName + ".resp";

            if (res.result.eResultType == resultType.Error)
            {
                return res;
            }
            int NumberOfRetrays = m_intNumberOfRetrays;
            m_funcWriteToLog("MultiPortAPI", "execMessage", 0, 0, "request file: " + ResponseFile + "  NumberOfRetrays:" + NumberOfRetrays.ToString() + "  m_intWaitTimeForResponse:" + m_intWaitTimeForResponse, 0, false, false, "", false, false, true);

            try
            {
                res.isComplete = false;
                while (NumberOfRetrays > 0 && !m_boolIsReadyResponse)
                {

                    m_funcWriteToLog("MultiPortAPI", "execMessage", 0, 0, "NumberOfRetrays: " + NumberOfRetrays.ToString() + "  m_boolIsReadyResponse:" + m_boolIsReadyResponse, 0, false, false, "", false, false, true);
                    //check if response file already exists (fast response)
                    if (File.Exists(ResponseLocation + ResponseFile))
                    {
                        m_funcWriteToLog("MultiPortAPI", "execMessage", 0, 0, "Response file found, NumberOfRetrays: " + NumberOfRetrays.ToString() + "  m_boolIsReadyResponse:" + m_boolIsReadyResponse, 0, false, false, "", false, false, true);
                        m_boolIsReadyResponse = true;
                        
                    }
                    else
                    {
                        // .Result blocks the calling thread until the wait ends or times out. The
                        // returned value is only held; readiness is read from IsFileReady.
                        var frw = m_objWatcher.WaitForFile(ResponseLocation, ResponseFile, Convert.ToInt32(m_intWaitTimeForResponse)).Result;
                        m_funcWriteToLog("MultiPortAPI", "execMessage", 0, 0, "Response file found, NumberOfRetrays: " + NumberOfRetrays.ToString() + "  m_boolIsReadyResponse:" + m_boolIsReadyResponse, 0, false, false, "", false, false, true);
                        m_boolIsReadyResponse = m_objWatcher.IsFileReady;
                    }
                    // The error file is looked for only after a wait that found nothing, and only
                    // under the exact base name plus ".err".
                    if (!m_boolIsReadyResponse && File.Exists(m_strCyroTixFolderLocationDumpt + m_strFileName + ".err"))
                    {
                        ResponseLocation = m_strCyroTixFolderLocationDumpt;
                        ResponseFile = m_strFileName + ".err";
                        res.result.eResultType = resultType.Error;
                        res.result.sErrDescription = "Controller return an error";
                        res.result.sFreeText = "Error file received from controller: {" + ResponseLocation + ResponseFile + "}.";
                        m_boolIsReadyResponse = true;
                    }
                    NumberOfRetrays -= 1;
                }
                if (m_boolIsReadyResponse)
                {
                    // The XML is read from whichever file was found, the .resp or the .err file.
                    ReadXMLResponseFile(ResponseLocation, ResponseFile, ref res);
                    // Success is set only when XML was loaded and no error file was found;
                    // otherwise the result left by the read is kept.
                    if (res.xData != null && res.result.eResultType != resultType.Error)
                    {
                        res.result.eResultType = resultType.Success;
                    }
                    // The file just read is deleted, whether it was the reply or the error file.
                    Tools.File_DeleteOne(ResponseLocation, ResponseFile);
                    // This is set true whenever a file was found, even if loading it failed or it
                    // was an error file. Callers must check result.eResultType as well.
                    res.isComplete = true;
                }
                else
                {
                    // All attempts ended without a reply or error file; the message names the
                    // expected .resp path.
                    if (!m_boolIsReadyResponse && NumberOfRetrays == 0)
                    {
                        res.result.eResultType = resultType.Error;
                        res.result.sErrDescription = "Time out waiting for response";
                        res.result.sFreeText = "Error while waiting To Result File: {" + m_strCyroTixFolderLocationResponse + m_strFileName + ".resp}.";

                    }
                }
                return res;
            }
            catch (Exception e)
            {

                res.result.eResultType = resultType.Error;
                res.result.sErrDescription = e.ToString();
                res.result.sFreeText = "Error while waiting To Result File: {" + m_strCyroTixFolderLocationResponse + m_strFileName + ".resp}.";
                return res;
            }
        }
        /// <summary>
        /// Builds the binary request name and writes the .req file. For TransmitMessage the file
        /// holds byteArr; every other type gets an empty file made by appending empty text. On an
        /// exception the error is returned in the result instead of being thrown.
        /// </summary>
        private ResultMessage CreateRequestFile(MessageType msgType, byte[] byteArr, int controllerID, int msgCommand, int msgSize, int Offset, int CommandVersion)
        {
            ResultMessage ret = new ResultMessage();
            ulong mCommand = ((ulong)msgCommand);
            ulong mVersion = ((ulong)CommandVersion);
            // Packs the command into bits 24 and up and the version into bits 16 to 23. For
            // example, command 5 and version 2 give (5<<24)|(2<<16) = 83886080 + 131072 =
            // 84017152.
            ulong mCommData = (mCommand << 24) | (mVersion << 16);

            m_intMsgSize = msgSize;
            // Resets the ready flag; without this the wait loop would skip at once after a
            // previous reply.
            m_boolIsReadyResponse = false;
            // The colons in the cmd and ver tags remain in m_strGd; they are replaced only in the
            // file name below.
            m_strGd = Guid.NewGuid().ToString() + "{cmd:" + mCommand.ToString() + "}" + "{ver:" + mVersion.ToString() + "}";
            m_strFileName = "";
            m_strFileName += "RNBL";
            m_strFileName = m_strFileName + "$" + m_strGd.ToString();
            m_strFileName = m_strFileName + "$" + msgType.Value;
            m_strFileName = m_strFileName + "$" + controllerID.ToString();
            m_strFileName = m_strFileName + "$" + mCommData.ToString();
            m_strFileName = m_strFileName + "$" + Offset.ToString();
            m_strFileName = m_strFileName + "$" + msgSize.ToString();
            // Colons are replaced because ":" is not allowed in Windows file names. The final name
            // looks like RNBL$<guid>{cmd_5}{ver_2}$<type>$<controller>$84017152$<offset>$<size>.
            m_strFileName = m_strFileName.Replace(":", "_");
            try
            {
                // Only transmit messages carry a payload; for other types the request name alone
                // carries the parameters.
                if (msgType.Value == MessageType.TransmitMessage.Value)
                {
                    ret.result = Tools.File_CreateFromByteArray(m_strCyroTixFolderLocationRequest, m_strFileName + ".req", byteArr, Tools.eYesNo.Yes, "");
                }
                else
                {
                    ret.result = Tools.File_AppendText(m_strCyroTixFolderLocationRequest, m_strFileName + ".req", "", Tools.eYesNo.No, Tools.eYesNo.Yes, "");

                }
            }
            catch (Exception e)
            {
                ret.result.eResultType = resultType.Error;
                ret.result.sErrDescription = e.ToString();
                ret.result.sFreeText = "Failed Creating The File: {" + m_strFileName + ".req}.";
            }
            return ret;
        }

        /// <summary>
        /// Builds the XML request name in the same $-separated layout as the binary path, with a
        /// room tag added. The request body comes from GatewayCommObjects.GWCommAPI and is saved as
        /// the .req XML file. Exceptions are returned in the result.
        /// </summary>
        private ResultMessage CreateRequestFile(QueryType msgType, XElement Request, int controllerID, int RoomNumber, int msgCommand, string msgName, int msgSize, int Offset, int CommandVersion)
        {
            ResultMessage ret = new ResultMessage();
            ulong mCommand = ((ulong)msgCommand);
            ulong mVersion = ((ulong)CommandVersion);
            ulong mCommData = (mCommand << 24) | (mVersion << 16);

            m_intMsgSize = msgSize;
            m_boolIsReadyResponse = false;
            // Underscores are used here instead of colons, so m_strFileName keeps no colons from
            // the tags. The replace at save time still applies to the other parts.
            m_strGd = Guid.NewGuid().ToString() + "{cmd_" + mCommand.ToString() + "}" + "{ver_" + mVersion.ToString() + "}" + "{room_" + RoomNumber.ToString() + "}";
            m_strFileName = "";
            m_strFileName += "RNBL";
            m_strFileName = m_strFileName + "$" + m_strGd;
            m_strFileName = m_strFileName + "$" + msgType.Value;
            m_strFileName = m_strFileName + "$" + controllerID.ToString();
            m_strFileName = m_strFileName + "$" + mCommData.ToString();
            m_strFileName = m_strFileName + "$" + Offset.ToString();
            m_strFileName = m_strFileName + "$" + msgSize.ToString();
            try
            {
                GatewayCommObjects.eRequestType reqType = GatewayCommObjects.eRequestType.None;
                XElement Data = null;
                // Set with a non-empty element becomes a Post that carries the element. Set with a
                // null or empty element stays None with no data. Every other query type becomes a
                // Get.
                if (msgType.Value == QueryType.Set.Value)
                {
                    if (Request != null && !Request.IsEmpty)
                    {
                        reqType = GatewayCommObjects.eRequestType.Post;
                        Data = Request;
                    }
                }
                else
                {
                    reqType = GatewayCommObjects.eRequestType.Get;
                }
                GatewayCommObjects.GWCommAPI v2api = new GatewayCommObjects.GWCommAPI();
                GatewayCommObjects.clsRequestData request = new GatewayCommObjects.clsRequestData(reqType, msgType.Value, controllerID.ToString(), RoomNumber.ToString(), msgCommand.ToString(), msgName, msgSize.ToString(), Offset.ToString(), CommandVersion.ToString(), Data);
                XElement requestXml = v2api.CreateRequest(request);
                // The saved name has colons replaced, but the wait in execMessage uses
                // m_strFileName as it stands.
                ret.result = Tools.SaveObjectAsXMLFile(m_strCyroTixFolderLocationRequest, m_strFileName.Replace(":", "_") + ".req", requestXml);
            }
            catch (Exception e)
            {
                ret.result.eResultType = resultType.Error;
                ret.result.sErrDescription = e.ToString();
                ret.result.sFreeText = "Failed Creating The File: {" + m_strFileName + ".req}.";
            }
            return ret;
        }

        /// <summary>
        /// Reads the whole reply file as bytes. On success it stores them in res.ByteArr and marks
        /// res complete. On failure it copies the read result into res.result. An exception becomes
        /// an Error result that names the file.
        /// </summary>
        private void ReadResponseFile(string ResponseLocation, string ResponseFile, ref ResultMessage res)
        {
            byte[] Data = new byte[0];
            try
            {
                // Data starts as an empty array, so it is never null even if the read does not
                // replace it.
                clsResult result = Tools.File_ReadBinaryFile(ResponseLocation, ResponseFile, ref Data);
                if (result.eResultType == resultType.Success)
                {
                    res.ByteArr = Data;
                    res.isComplete = true;
                }
                else
                {
                    res.result.eResultType = result.eResultType;
                    res.result.sErrDescription = result.sErrDescription;
                    res.result.sFreeText = result.sFreeText;
                }
            }
            catch (Exception e)
            {
                res.result.eResultType = resultType.Error;
                res.result.sErrDescription = e.ToString();
                res.result.sFreeText = "Error while reading Response File: {" + ResponseFile + "}.";
            }
        }

        /// <summary>
        /// Loads the reply file as XML into a copy in res.xData. A load failure copies the load
        /// result into res.result. A copy failure or any exception sets Error and leaves isComplete
        /// false.
        /// </summary>
        private void ReadXMLResponseFile(string ResponseLocation, string ResponseFile, ref ResultMessage res)
        {
            clsResult result;
            // A placeholder element that the load replaces through the ref parameter.
            XElement Data = new XElement("XMLResponse");
            try
            {
                result = Tools.LoadXMLFileToObject<XElement>(ResponseLocation, ResponseFile, ref Data);
                if (result.eResultType == resultType.Success)
                {
                    try
                    {
                        // The XElement copy constructor makes a deep copy, so res.xData does not
                        // share nodes with the loaded tree.
                        res.xData = new XElement(Data);
                        res.isComplete = true;
                    }
                    catch (Exception e)
                    {
                        res.xData = null;
                        res.isComplete = false;
                        res.result.eResultType = resultType.Error;
                        res.result.sErrDescription = e.ToString();
                        res.result.sFreeText = " Failed to parse XML result file: {" + ResponseFile + "}";
                    }
                }
                else
                {
                    res.result.eResultType = result.eResultType;
                    res.result.sErrDescription = result.sErrDescription;
                    res.result.sFreeText = result.sFreeText;
                }
            }
            catch (Exception e)
            {
                res.result.eResultType = resultType.Error;
                res.result.sErrDescription = e.ToString();
                res.result.sFreeText = "Error while reading Response File: {" + ResponseFile + "}.";
            }
        }

        /// <summary>
        /// Per-attempt timeout = transfer time at the configured baud rate + transfer time at 9600
        /// baud + 500 + 30 + 500 + device delay + table delay + 1500 ms. For example, at 9600 baud,
        /// size 100 and device delay 1, both transfer terms are 0, giving 2531 ms. With size 1000
        /// each transfer term is 1000, giving 4531 ms.
        /// </summary>
        private int SetRequestTimeOut(int SizeOfMessage)
        {
            int ret = DataTerminalTimeout(m_intBaudrate, SizeOfMessage) + BUSY_HOLD_TIME +
                DATA_HOLD_TIME + DataTerminalTimeout(DEVICE_BAUD_RATE, SizeOfMessage) +
                BUSY_HOLD_TIME + m_intDeviceDelayTime + m_intTableDelay + WAIT_FOR_PARSI;
            // Resetting here makes any table delay apply to a single request.
            m_intTableDelay = 0;

            return ret;
        }

        /// <summary>
        /// Returns whole seconds of transfer time, in units of DEVICE_SAVE_TIME, assuming 10 bits
        /// per byte. Integer division truncates, so a term stays 0 until DataSize × 10 reaches the
        /// baud rate. A baud rate of 0 throws DivideByZeroException.
        /// </summary>
        private int DataTerminalTimeout(int BaudRate, int DataSize)
        {
            return ((DataSize * 10) / BaudRate) * DEVICE_SAVE_TIME;
        }
        /// <summary>
        /// Pulls the text between "ERR" and the final "?err" out of a file name or path. For
        /// example, "...$8ERR42.err" gives "42". With no match, the group is empty and "" is
        /// returned.
        /// </summary>
        private string GetErrCodeFromFileName(string fileName)
        {
            try
            {
                // The match is case-sensitive. ".*" is greedy, so the capture runs from the first
                // "ERR" to the last ".err". The unescaped "." before "err" matches any character.
                Regex rx = new Regex(@"ERR(.*).err");
                string ret = rx.Match(fileName).Groups[1].ToString();
                return ret;
            }
            catch (Exception e)
            {
                throw new Exception(e.ToString());
            }
        }
    }
}
