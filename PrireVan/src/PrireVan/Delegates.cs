using System.IO;

namespace PrireVan
{
    #region File Watcher delegates
    /// <summary>
    /// File Watcher OnChange() delegate type
    /// </summary>
    public delegate void OnChangeMethodDelegate(object sender, FileSystemEventArgs e);
    /// <summary>
    /// File Watcher OnRename() delegate type
    /// </summary>
    public delegate void OnRenameMethodDelegate(object sender, RenamedEventArgs e);
    #endregion
}
