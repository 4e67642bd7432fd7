using System;
using System.Collections.ObjectModel;
using System.IO;
using System.Linq;

namespace TalveLio.MainWindowParts
{
    /// <summary>
    /// Most recently used files, newest first and without duplicates; kept between runs in a text
    /// file (one path per line) under the user's application data folder.
    /// </summary>
    public class RecentFileList
    {
        private const int MaxFiles = 10;
        private readonly string m_StoreFile;

        public RecentFileList(string storeName)
        {
            m_StoreFile = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData), "TORVONIX", storeName + ".txt");
            if (File.Exists(m_StoreFile))
                foreach (string file in File.ReadAllLines(m_StoreFile).Where(l => l.Trim() != "").Take(MaxFiles))
                    RecentFiles.Add(file);
        }

        private readonly ObservableCollection<string> m_RecentFiles = new ObservableCollection<string>();

        public ObservableCollection<string> RecentFiles
        {
            get { return m_RecentFiles; }
        }

        public void InsertFile(string path)
        {
            foreach (string file in RecentFiles.Where(f => string.Equals(f, path, StringComparison.OrdinalIgnoreCase)).ToList())
                RecentFiles.Remove(file);
            RecentFiles.Insert(0, path);
            while (RecentFiles.Count > MaxFiles)
                RecentFiles.RemoveAt(RecentFiles.Count - 1);
            Directory.CreateDirectory(Path.GetDirectoryName(m_StoreFile));
            File.WriteAllLines(m_StoreFile, RecentFiles);
        }
    }

    /// <summary>
    /// The main window's menu; its items are declared in MainWindow.xaml. Holds the recent project
    /// files and the saved templates listed under File.
    /// </summary>
    public class MainWindowMenu : System.Windows.Controls.Menu
    {
        private readonly RecentFileList m_RecentFileList = new RecentFileList("RecentFiles");
        private readonly RecentFileList m_TemplateList = new RecentFileList("Templates");

        public RecentFileList RecentFileList
        {
            get { return m_RecentFileList; }
        }

        public RecentFileList TemplateList
        {
            get { return m_TemplateList; }
        }
    }
}
