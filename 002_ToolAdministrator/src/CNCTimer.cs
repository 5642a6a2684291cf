using System;

using System.IO;
using System.Threading;

namespace ToolAdministrator
{
    class CNCTimer
    {
        private long m_Timer;
        private string m_Directory;
        /// <summary>
        /// The timer is static, so a second instance replaces the timer that the first instance
        /// starts and stops.
        /// </summary>
        private static System.Timers.Timer ResetTimer;

        public long Timer
        {
            get { return m_Timer; }
            set { m_Timer = value; }
        }

        public string Directory
        {
            get { return m_Directory; }
            set { m_Directory = value; }
        }

        #region Private Members

        private string m_LastProcessedFileName = "";

        private FileSystemWatcher m_FileSystemWatcher = new FileSystemWatcher();

        #endregion

        #region Public Methods

        public CNCTimer()
        {
            ResetTimer = new System.Timers.Timer();
            // Every second the remembered file name is cleared, so a repeated change event for the
            // same file is ignored only within that window.
            ResetTimer.Interval = 1000;    //overflow per secondo
            ResetTimer.AutoReset = true;
            ResetTimer.Elapsed += new System.Timers.ElapsedEventHandler(ResetValue);
        }


        ~CNCTimer()
        {
            ResetTimer.Stop();
        }

        private void ResetValue(object source, System.Timers.ElapsedEventArgs e)
        {
            // Clearing this lets the next change to the same file be copied again.
            m_LastProcessedFileName = "";
        }

        /// <summary>
        /// Set up information for FileSystemWatcher to start watching - needs to be called before started watching
        /// </summary>
        /// <param name="pathToWatch"></param>
        public void initializeFileSystemWatcher(string pathToWatch)
        {
            // set up the file system watcher
            Directory = pathToWatch;
            // Only LastWrite changes outside subfolders raise events, so copies written into the
            // Test subfolder do not trigger this handler.
            m_FileSystemWatcher.Filter = "*.*";
            m_FileSystemWatcher.Path = pathToWatch;
            m_FileSystemWatcher.IncludeSubdirectories = false;
            m_FileSystemWatcher.NotifyFilter = NotifyFilters.LastWrite;
            // register for the one event we care about
            m_FileSystemWatcher.Changed += new FileSystemEventHandler(fileSystemWatcher_OnChanged);
        }

        /// <summary>
        /// Start watching the source directory
        /// </summary>
        public void startWatching()
        {
            // The reset timer runs only while the watcher is watching.
            ResetTimer.Start();
            m_FileSystemWatcher.EnableRaisingEvents = true;
        }

        /// <summary>
        /// Stops watching the folder
        /// </summary>
        public void stopWatching()
        {
            ResetTimer.Stop();
            m_FileSystemWatcher.EnableRaisingEvents = false;
        }

        #endregion

        #region Private Members

        /// <summary>
        /// An eventhandler for monitoring when files change in the source dir
        /// </summary>
        /// <param name="source"></param>
        /// <param name="e"></param>
        private void fileSystemWatcher_OnChanged(object source, FileSystemEventArgs e)
        {
            // file processing and the file change event handling are happening on separate threads,
            // if we copy the file which we're monitoring it raises the event again which we don't
            // want to process, so we'll keep track of the last file we processed as we're also
            // receiving 2 OnChanged events at twice per copy, so we're also going to fliter out
            // additional change events that occur

            // if the name of the file is the same as the one we received previously
            if (String.Compare(m_LastProcessedFileName, e.FullPath, true) == 0)
            {
                // just ignore it
                return;
            }

            // The copy goes into a Test subfolder of the watched directory, and that subfolder
            // must already exist for File.Copy to succeed.
            string newFullFileName = Directory + "\\Test\\" + e.Name;
            // see if it's a folder instead
            if (!File.GetAttributes(e.FullPath).HasFlag(FileAttributes.Directory))
            {
                string newFileNameTemp = newFullFileName;
                int i = 0;

                // get the extension of the changed file
                string currentFileExtension = System.IO.Path.GetExtension(e.FullPath);

                // A numeric suffix is added until the name is free. For example, a.txt becomes
                // a0.txt, then a1.txt. Each attempt rebuilds the name from the original, so
                // suffixes never pile up.
                while (File.Exists(newFileNameTemp))
                {
                    int indexToAppendedBefore = -1;

                    newFileNameTemp = newFullFileName;
                    // The last dot is searched in the full path, so a dot in a folder name with no
                    // extension on the file would cut the path there.
                    if ((indexToAppendedBefore = newFileNameTemp.LastIndexOf(".", StringComparison.OrdinalIgnoreCase)) > -1)
                    {
                        string filePrefix = newFileNameTemp.Substring(0, indexToAppendedBefore);
                        newFileNameTemp = string.Format("{0}{1}{2}", filePrefix, i, currentFileExtension);
                        i++;
                    }
                    else
                    {
                        newFileNameTemp = string.Format("{0}{1}", newFullFileName, i);
                        i++;
                    }
                }

                // update our last processed file to the current one 
                m_LastProcessedFileName = e.FullPath;

                // now copy the file to the destination directory
                try
                {
                    File.Copy(e.FullPath, newFileNameTemp);
                }
                catch (IOException)
                {
                    // the file is still held open by the writer; let a later change event copy it
                    m_LastProcessedFileName = "";
                }
            }
        }

        #endregion
    }
}
