/*
 * Checks an application licence through native calls into Layout.dll and, when the check passes,
 * stores the returned days, level and dongle number in static fields. The rest of the code keeps a
 * list of machining job records. MachiningList wraps a List<MachiningInformation> with
 * range-checked accessors that return null or false for a bad index instead of throwing. It also
 * finds the job flagged as current and sums the estimated times. Its private enumerator walks the
 * same list object rather than a copy, and it reads Count on each step, so changing the list
 * during a foreach changes what is visited. MachiningInformation is a plain record whose fields
 * start as false, empty strings or zero.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Reflection;
using System.Runtime.InteropServices; //For DLLImport
using System.Windows;


namespace JobManager
{
    public static class Protection
    {
        //For check the correct licence for the activation of application
        [DllImport("Layout.dll", EntryPoint = "updateWindow", CallingConvention = CallingConvention.StdCall)]
        private static extern int UpdateDongleFromFile();

        [DllImport("Layout.dll", EntryPoint = "getWindowEnabled", CallingConvention = CallingConvention.StdCall)]
        private static extern int GetDongleNumber();

        [DllImport("Layout.dll", EntryPoint = "getWindowSize", CallingConvention = CallingConvention.StdCall)]
        private static extern int GetLicenceDays();

        [DllImport("Layout.dll", EntryPoint = "getWindowPlacement", CallingConvention = CallingConvention.StdCall)]
        private static extern int GetLicenceLevel();

        [DllImport("Layout.dll", EntryPoint = "getWindowLayout_1", CallingConvention = CallingConvention.StdCall)]
        private static extern bool CheckLicence(int applicationCode, int applicationVersion, int applicationOption, int applicationLevel, [MarshalAs(UnmanagedType.LPStr)] string applicationName, bool checkTemporaryLicence);

        /// <summary>
        /// These hold the results of the last passing CheckLicences call. They stay 0 until a check
        /// passes and are not reset when a later check fails.
        /// </summary>
        public static int LicenceDays = 0;
        public static int LicenceLevel = 0;
        public static int DongleNumber = 0;

        public static bool CheckLicences(int applicationCode, int applicationVersion, int applicationOption, int applicationLevel, string applicationName)
        {
            // This is the folder of the running assembly. Only its top level is searched for
            // licence files, not its subfolders.
            string rootFolder = Path.GetDirectoryName(Assembly.GetExecutingAssembly().Location);
            string[] licFiles = Directory.GetFiles(rootFolder, "UKDF*.lkd", SearchOption.TopDirectoryOnly);
            // The native update runs only when at least one UKDF*.lkd file is present, and it runs
            // before the check so that the check below sees its effect.
            if (licFiles.Length != 0)
                UpdateDongleFromFile();

            // The last argument is always true here. The three values are read from the native
            // side only after the check returns true.
            bool alloew = CheckLicence(applicationCode, applicationVersion, applicationOption, applicationLevel, applicationName, true);
            if (alloew)
            {
                LicenceDays = GetLicenceDays();
                LicenceLevel = GetLicenceLevel();
                DongleNumber = GetDongleNumber();
            }
            return alloew;
        }
    }
    /*-------------------------------------------------------------------------*/
    public class MachiningList : IEnumerable
    {
        /// <summary>
        /// Add does no checking, so null items and the same item added twice are both kept.
        /// </summary>
        private readonly List<MachiningInformation> _machiningInformations = new List<MachiningInformation>();
        public MachiningList()
        {

        }
        public void Add(MachiningInformation machInfo)
        {
            _machiningInformations.Add(machInfo);
        }
        public MachiningInformation GetAt(int index)
        {
            // Out-of-range indexes give null rather than an exception. For example, with 3 items,
            // GetAt(3) and GetAt(-1) both return null.
            if (index >= _machiningInformations.Count || index < 0)
                return null;
            else
                return _machiningInformations[index];
        }
        public MachiningInformation GetLast()
        {
            // Unlike GetAt, this throws InvalidOperationException when the list is empty, because
            // Enumerable.Last has no element to return.
            return _machiningInformations.Last();
        }
        public void Remove(MachiningInformation machInfoItem)
        {
            // Removes only the first matching item. MachiningInformation does not override Equals,
            // so items match by reference. Nothing happens if the item is absent.
            _machiningInformations.Remove(machInfoItem);
        }
        public bool RemoveAt(int indexToRemove)
        {
            if (indexToRemove >= _machiningInformations.Count || indexToRemove < 0)
                return false;
            else
            {
                _machiningInformations.RemoveAt(indexToRemove);
                return true;
            }
        }
        public bool InsertAt(int position, MachiningInformation machInfoItem)
        {
            // A position equal to Count is rejected, so this cannot append. With 2 items,
            // InsertAt(2, x) returns false; Add has to be used instead.
            if (position >= _machiningInformations.Count || position < 0)
                return false;
            else
            {
                _machiningInformations.Insert(position, machInfoItem);
                return true;
            }
        }
        public bool ModifyAt(int indexToModify, MachiningInformation machInfoItem)
        {
            if (indexToModify >= _machiningInformations.Count || indexToModify < 0)
                return false;
            else
            {
                _machiningInformations[indexToModify] = machInfoItem;
                return true;
            }
        }
        public bool EvaluateAt(int index)
        {
            bool bResult = true;
            // The result depends only on the range check. With 2 items, EvaluateAt(1) gives true
            // and EvaluateAt(2) gives false.
            if (index >= 0 && index < _machiningInformations.Count)
            {
                MachiningInformation item = _machiningInformations[index];
            }
            else
                bResult = false;

            return bResult;
        }
        public int Count
        {
            get => _machiningInformations.Count;
        }

        public void Clear()
        {
            _machiningInformations.Clear();
        }
        public int GetCurrentJobIndex()
        {
            int iCurrentMachIndex = -1;
            // Returns the index of the first item flagged as current. It returns -1 when the list
            // is empty or no item is flagged, and later flagged items are ignored.
            for (int i = 0; i < _machiningInformations.Count; i++)
            {
                if (_machiningInformations[i].isCurrentJob)
                {
                    iCurrentMachIndex = i;
                    break;
                }
            }
            return iCurrentMachIndex;
        }
        public uint GetTotalEstimatedTime()
        {
            uint lTotalEstimatedTime = 0;
            for (int i = 0; i < _machiningInformations.Count; i++)
            {
                // The sum is a uint and wraps in the default unchecked context. For example,
                // 4,000,000,000 + 500,000,000 yields 205,032,704.
                lTotalEstimatedTime += _machiningInformations[i].EstimatedTime;
            }
            return lTotalEstimatedTime;
        }
        public IEnumerator GetEnumerator()
        {
            return new MachiningListEnumerator(_machiningInformations);
        }
        #region MachiningListEnumerator
        //This Enumerator class will implement IEnumerator interface for MachiningList.
        private class MachiningListEnumerator : IEnumerator
        {
            /// <summary>
            /// Starting at -1 lets the first MoveNext land on index 0. Reading Current before that,
            /// or after MoveNext has returned false, makes the list indexer throw
            /// ArgumentOutOfRangeException.
            /// </summary>
            private int m_position = -1;
            public List<MachiningInformation> _machiningInformations = new List<MachiningInformation>();
            public MachiningListEnumerator(List<MachiningInformation> list)
            {
                // The field is replaced by the caller's list, so the enumerator reads the live
                // list owned by MachiningList.
                _machiningInformations = list;
            }
            private IEnumerator getEnumerator() => this;

            //MoveNext method of the enumerator and Current property
            public bool MoveNext()
            {
                m_position++;
                return m_position < _machiningInformations.Count;
            }
            public void Reset() => m_position = -1;

            public object Current
            {
                get => _machiningInformations[m_position];
            }
        }
        #endregion
    }
    /*-------------------------------------------------------------------------*/
    public class MachiningInformation
    {
        private bool m_bCurrentJob;
        private bool m_bJobFinished;
        private string m_sJobName;
        private string m_sJobType;
        private string m_sPalletName;
        private string m_sStockType;
        private string m_sStockThickness;
        private string m_sToolName;
        private uint m_lEstimatedTime;
        private uint m_lRemainingTime;
        private string m_sWorkingDirectory;
        private string m_sBitmapFileName;
        public MachiningInformation()
        {
            m_bCurrentJob = false;
            m_bJobFinished = false;
            m_sJobName = "";
            m_sJobType = "";
            m_sPalletName = "";
            m_sStockType = "";
            m_sStockThickness = "";
            m_sToolName = "";
            m_lEstimatedTime = 0;
            m_lRemainingTime = 0;
            m_sWorkingDirectory = "";
            m_sBitmapFileName = "";
        }
        public bool isCurrentJob { get => m_bCurrentJob; set => m_bCurrentJob = value; }
        public bool isJobDone { get => m_bJobFinished; set => m_bJobFinished = value; }
        public string JobName { get => m_sJobName; set => m_sJobName = value; }
        public string JobType { get => m_sJobType; set => m_sJobType = value; }
        public string PalletName { get => m_sPalletName; set => m_sPalletName = value; }
        public string StockType { get => m_sStockType; set => m_sStockType = value; }
        public string StockThickness { get => m_sStockThickness; set => m_sStockThickness = value; }
        public string ToolName { get => m_sToolName; set => m_sToolName = value; }
        public uint EstimatedTime { get => m_lEstimatedTime; set => m_lEstimatedTime = value; }
        public uint RemainingTime { get => m_lRemainingTime; set => m_lRemainingTime = value; }
        public string WorkingDirectory { get => m_sWorkingDirectory; set => m_sWorkingDirectory = value; }
        public string BitmapFileName { get => m_sBitmapFileName; set => m_sBitmapFileName = value; }
    }
}
