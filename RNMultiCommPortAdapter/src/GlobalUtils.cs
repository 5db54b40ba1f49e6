/*
 * Appends text lines to a single log file, named by a fixed constant, inside the folder held in
 * the public LogFolder field. Both methods make the same Tools.File_AppendText call. Set LogFolder
 * before the first write.
 */
using GatewayCommObjects;
using PrireVan;
using static RN_MultiCommPortAdapter.CyroTixAPI;


namespace RN_MultiCommPortAdapter
{
    static class GlobalUtils
    {
        #region cosnt
        private const string LOGGER_FILE_NAME = "RNComPortAddpter.log";
        #endregion cosnt

        #region members
        /// <summary>
        /// The caller sets this folder. It is passed to Tools.File_AppendText as the folder, with
        /// the fixed file name as a separate argument.
        /// </summary>
        public static string LogFolder = "";
        private static string m_strLoggerFile = "";
        #endregion members
        #region public static methodes
        /// <summary>
        /// Each call appends one line through Tools.File_AppendText with the same fixed flags.
        /// </summary>
        public static void WriteToLog(string LogLine)
        {
            m_strLoggerFile = LogFolder + LOGGER_FILE_NAME;
            Tools.File_AppendText(LogFolder, LOGGER_FILE_NAME, LogLine, Tools.eYesNo.No, Tools.eYesNo.Yes, "");
        }
        
        /// <summary>
        /// This writes the line to the same file, with the same call, as WriteToLog.
        /// </summary>
        public static void WriteErrorToLog(string LogFile, string LogLine)
        {
            m_strLoggerFile = LogFolder + LOGGER_FILE_NAME;
            Tools.File_AppendText(LogFolder, LOGGER_FILE_NAME, LogLine, Tools.eYesNo.No, Tools.eYesNo.Yes, "");
        }

        #endregion public static methodes
    }
}
