/*
 * Lets a caller wait for a file while FileSystemWatchers on the configured folders cut each wait
 * short. StartWatchAll creates one watcher per WatcherSetting. Each Created, Changed or Renamed
 * event releases a shared semaphore and then calls that setting's handler. WaitForFile checks for
 * the file, then alternates a semaphore wait of at most WAIT_POLL_TIME ms with another check,
 * until the file exists or TimeOut is used up.
 */
using System.Collections.Generic;
using System.IO;
using System.Threading;
using System.Threading.Tasks;

namespace PrireVan
{
    /// <summary>
    /// One folder to watch: path, file filter and the handlers called on a change or rename
    /// (either may be null).
    /// </summary>
    public class WatcherSetting
    {
        public string FolderPath;
        public string Filter;
        public string WatcherName;
        public NotifyFilters NotifyFilter;
        public OnChangeMethodDelegate OnChange;
        public OnRenameMethodDelegate OnRename;

        public WatcherSetting(string FolderPath, string Filter, string WatcherName, NotifyFilters NotifyFilter, OnChangeMethodDelegate OnChange, OnRenameMethodDelegate OnRename)
        {
            this.FolderPath = FolderPath;
            this.Filter = Filter;
            this.WatcherName = WatcherName;
            this.NotifyFilter = NotifyFilter;
            this.OnChange = OnChange;
            this.OnRename = OnRename;
        }
    }

    /// <summary>
    /// Watches several folders and waits for one file to appear; a watched folder's events end
    /// the wait at once, any other folder is checked every WAIT_POLL_TIME ms.
    /// </summary>
    public class RFileSystemWatcher
    {
        private const int WAIT_POLL_TIME = 50;
        private List<WatcherSetting> m_listWatcherSettings;
        private List<FileSystemWatcher> m_listWatchers = new List<FileSystemWatcher>();
        /// <summary>
        /// Starts at zero. Releases from events that nobody is waiting for pile up and let later
        /// waits return at once.
        /// </summary>
        private SemaphoreSlim m_objFolderChanged = new SemaphoreSlim(0);

        public bool IsFileReady { get; private set; }

        public RFileSystemWatcher(List<WatcherSetting> WatcherSettings)
        {
            m_listWatcherSettings = WatcherSettings;
        }

        public void StartWatchAll()
        {
            foreach (WatcherSetting objSetting in m_listWatcherSettings)
            {
                // Each handler captures its own setting, so an event calls the handlers of the
                // folder it came from.
                WatcherSetting objItem = objSetting;
                // Trailing separators are trimmed for the watcher. WaitForFile, however, joins
                // FolderName and FileName directly, so the folder passed there needs one.
                FileSystemWatcher objWatcher = new FileSystemWatcher(objItem.FolderPath.TrimEnd('\\', '/'), objItem.Filter);
                objWatcher.NotifyFilter = objItem.NotifyFilter;
                FileSystemEventHandler funcChanged = (sender, e) => { m_objFolderChanged.Release(); if (objItem.OnChange != null) objItem.OnChange(sender, e); };
                objWatcher.Created += funcChanged;
                objWatcher.Changed += funcChanged;
                objWatcher.Renamed += (sender, e) => { m_objFolderChanged.Release(); if (objItem.OnRename != null) objItem.OnRename(sender, e); };
                objWatcher.EnableRaisingEvents = true;
                m_listWatchers.Add(objWatcher);
            }
        }

        public async Task<bool> WaitForFile(string FolderName, string FileName, int TimeOut)
        {
            IsFileReady = File.Exists(FolderName + FileName);
            // intWaited grows by WAIT_POLL_TIME on each pass, even when an event ends the wait
            // early, so TimeOut caps the number of passes: a TimeOut of 1000 allows 20. A TimeOut
            // of zero or less leaves only the first check, and without StartWatchAll the loop is
            // plain polling.
            for (int intWaited = 0; !IsFileReady && intWaited < TimeOut; intWaited += WAIT_POLL_TIME)
            {
                await m_objFolderChanged.WaitAsync(WAIT_POLL_TIME).ConfigureAwait(false);
                IsFileReady = File.Exists(FolderName + FileName);
            }
            return IsFileReady;
        }
    }
}
