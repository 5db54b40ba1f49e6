/*
 * Formats info and error lines, appends them to a log file described by a LoggerDefinition, and
 * can also echo them to the debug output. CreateLoggerInfoLine and CreateLoggerErrorLine build
 * their text through CreateLine. WriteLine writes a line and first calls ArchiveLog once the file
 * has grown past the size limit. The constructor writes a version line at once if the definition
 * asks for one.
 */
using System;
using System.IO;

namespace PrireVan
{
    /// <summary>
    /// Where and how a Logger writes: the log file, the archive that takes a full log and how
    /// many archived logs are kept.
    /// </summary>
    public class LoggerDefinition
    {
        public string LogFolder;
        public string LogFileName;
        public string Version;
        public string ArchiveFolder;
        public int MaxArchiveFiles;
        public int MaxFileSizeKB;
        public bool IsActive;
        public bool WriteToDebug;
        public bool WriteVersionHeader;

        public LoggerDefinition(string LogFolder, string LogFileName, string Version, string ArchiveFolder, int MaxArchiveFiles, int MaxFileSizeKB,
                                bool IsActive, bool WriteToDebug, bool WriteVersionHeader)
        {
            this.LogFolder = LogFolder;
            this.LogFileName = LogFileName;
            this.Version = Version;
            this.ArchiveFolder = ArchiveFolder;
            this.MaxArchiveFiles = MaxArchiveFiles;
            this.MaxFileSizeKB = MaxFileSizeKB;
            this.IsActive = IsActive;
            this.WriteToDebug = WriteToDebug;
            this.WriteVersionHeader = WriteVersionHeader;
        }
    }

    /// <summary>
    /// Builds info and error lines and appends them to the log file; a log past MaxFileSizeKB
    /// moves to the archive folder, which keeps the newest MaxArchiveFiles logs.
    /// </summary>
    public class Logger
    {
        private LoggerDefinition m_objDefinition;
        /// <summary>
        /// Serializes the size check, the archiving and the append within one Logger instance. Two
        /// Logger objects writing to the same file do not share this lock.
        /// </summary>
        private object m_objFileLock = new object();

        public Logger(LoggerDefinition Definition)
        {
            m_objDefinition = Definition;
            // The header goes through WriteLine, so it is dropped when IsActive is false, and it
            // can itself trigger archiving.
            if (m_objDefinition.WriteVersionHeader)
                WriteLine(CreateLoggerInfoLine("Logger", "", 0, 0, "Version: " + m_objDefinition.Version));
        }

        public string CreateLoggerInfoLine(string module_nm = "", string func_nm = "", byte control_num = 0, int table_number = 0, string log_str = "", int attempt = 0, bool write_anyway = false,
                                           bool ShowMiliSec = false, string debugModule = "", bool WriteToDebugModuleOnly = false, bool EmphasisMsg = false)
        {
            string strLine = CreateLine("[INFO MSG:] ", module_nm, func_nm, control_num, table_number, log_str, attempt, ShowMiliSec);
            if (EmphasisMsg)
            {
                string strStars = new string('*', 86);
                // With EmphasisMsg the line is framed as: newline, tab, 86 stars, newline, tab,
                // the line, newline, tab, 86 stars.
                strLine = String.Format("{0}\t{1}{0}\t{2}{0}\t{1}", Environment.NewLine, strStars, strLine);
            }
            return strLine;
        }

        public string CreateLoggerErrorLine(string module_nm = "", string func_nm = "", byte control_num = 0, int table_number = 0, string log_str = "", int attempt = 0,
                                            bool ShowMiliSec = false, string debugModule = "")
        {
            return CreateLine("[ERROR MSG:] ", module_nm, func_nm, control_num, table_number, log_str, attempt, ShowMiliSec);
        }

        public void WriteLine(string LogLine)
        {
            // An inactive logger writes nowhere, not even to the debug output.
            if (!m_objDefinition.IsActive)
                return;
            if (m_objDefinition.WriteToDebug)
                System.Diagnostics.Debug.WriteLine(LogLine);
            lock (m_objFileLock)
            {
                string strFolder = m_objDefinition.LogFolder;
                // The folder is passed by ref, so the name used below is whatever
                // ValidateFolderName leaves in it, joined to LogFileName by plain concatenation. A
                // failed validation skips the file write, but the debug output has already
                // happened.
                if (Tools.ValidateFolderName(ref strFolder).eResultType == resultType.error)
                    return;
                // The long multiply keeps a large KB limit from overflowing int; a limit of 500
                // compares against 512000 bytes. The check runs before the append, so the file can
                // pass the limit by one line.
                if (Tools.File_GetFileSize(strFolder + m_objDefinition.LogFileName) > m_objDefinition.MaxFileSizeKB * 1024L)
                    ArchiveLog(strFolder);
                Tools.File_AppendText(strFolder, m_objDefinition.LogFileName, LogLine + Environment.NewLine);
            }
        }

        private string CreateLine(string Kind, string module_nm, string func_nm, byte control_num, int table_number, string log_str, int attempt, bool ShowMiliSec)
        {
            // Optional parts are left out when they are empty or zero, while log_str always
            // follows a comma and a space. For example, module "Gw", house 3, log "ok" and attempt
            // 2 give "[INFO MSG:] [Date: …],[Module: Gw],[House: 3], ok,[Attempt: 2]".
            string strLine = Kind + "[Date: " + DateTime.Now.ToString() + (ShowMiliSec ? ":" + DateTime.Now.Millisecond : "") + "]";
            if (module_nm != "") strLine += ",[Module: " + module_nm + "]";
            if (func_nm != "") strLine += ",[Function: " + func_nm + "]";
            if (control_num > 0) strLine += ",[House: " + control_num + "]";
            if (table_number > 0) strLine += ",[Table: " + table_number + "]";
            strLine += ", " + log_str;
            if (attempt > 0) strLine += ",[Attempt: " + attempt + "]";
            return strLine;
        }

        private void ArchiveLog(string LogFolder)
        {
            string strArchive = m_objDefinition.ArchiveFolder;
            if (Tools.ValidateFolderName(ref strArchive, true).eResultType == resultType.error)
                return;
            // The copy's name is the log's base name, an underscore and a time string, then the
            // extension, so app.log becomes app_<time>.log. That is the pattern matched below.
            string strName = Path.GetFileNameWithoutExtension(m_objDefinition.LogFileName) + "_" + Tools.GetCurrentTimeAsClearString() + Path.GetExtension(m_objDefinition.LogFileName);
            Tools.File_CopyOne(LogFolder, m_objDefinition.LogFileName, strArchive, strName, true, Tools.eYesNo.yes, true);
            FileInfo[] arrArchived = new DirectoryInfo(strArchive).GetFiles(Path.GetFileNameWithoutExtension(m_objDefinition.LogFileName) + "_*");
            // Sorting puts the oldest first, and the loop deletes the first Length minus
            // MaxArchiveFiles entries. With 7 archived files and a limit of 5, the two oldest go;
            // with 5 or fewer, nothing is deleted.
            Array.Sort(arrArchived, (a, b) => a.LastWriteTime.CompareTo(b.LastWriteTime));
            for (int i = 0; i < arrArchived.Length - m_objDefinition.MaxArchiveFiles; i++)
                arrArchived[i].Delete();
        }
    }
}
