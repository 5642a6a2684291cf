/*
 * Wraps three per-model native controller classes behind one object. Nearly every public method
 * switches on m_controllerType and forwards to IDWX52DController, IDWX52DCController or
 * IDWX52DCiController, passing m_controllerArrayRefIndex as the handle of the connected machine.
 * The expected order is: load the library (through the type constructor, LoadDefault or the
 * _machineName setter), call CreateController to obtain the index, then use the operation
 * wrappers; DeleteController and FreeDefault release what was obtained. Most wrappers turn the
 * library's byte result into a bool, copy out-values into the caller's ref parameters and append
 * an entry to a per-process log file through WriteLogFileSync. A final group turns status, result
 * and sequence codes into text, colours and per-model constants without calling the library. With
 * the type left at UNKNOWN every switch falls to its default, so calls return 0, false, -1 or a
 * placeholder string.
 */
#region <<< INCLUDE >>>
using System;
using System.Collections.Generic;
using System.Text;
using System.Windows.Forms;
using System.Drawing;
using System.Runtime.InteropServices;
using System.Diagnostics;
using System.IO;
using System.Threading;

using Properties = JobManager.Properties;
#endregion

public class MachineController
{
    #region <<< ENUMERATES >>>
    /// <summary>
    /// Selects which of the three native classes each switch calls. The members are numbered DWX52D
    /// = 0, DWX52DC = 1 and DWX52DCi = 2; UNKNOWN (-1) matches no case anywhere, so forwarding
    /// methods skip the library and return their initial value.
    /// </summary>
    public enum MachineTypeEnum
    {
        UNKNOWN = -1,
        DWX52D,
        DWX52DC,
        DWX52DCi
    }

    /// <summary>
    /// Bit flags for BeginAutomaticCorrection's optionList. Because each value is a distinct power
    /// of two they can be OR-ed together; for example CLEAR_MANUAL | DETAIL_PROCESS_LOG gives 0x01
    /// | 0x04 = 5.
    /// </summary>
    public enum MachineAutomaticCorrectionOption
    {
        AUTOMATIC_CORRECTION_OPTION_NONE = 0,
        AUTOMATIC_CORRECTION_OPTION_CLEAR_MANUAL = (0x01),
        AUTOMATIC_CORRECTION_OPTION_CLEAR_FIRST = (0x02),
        AUTOMATIC_CORRECTION_OPTION_DETAIL_PROCESS_LOG = (0x04)
    }

    /// <summary>
    /// Keys for GetGenericEnum, which answers each one with a per-model integer; the ordinal values
    /// of these members are never passed to the library by the code here.
    /// </summary>
    public enum MachineGenericEnum
    {
        TOOL_STOCK_SIZE,
        TOOL_TYPE_SIZE,
        SAME_TOOL_TYPE_SIZE,
        TOOL_NAME_MAX_LENGTH,
        JOB_NAME_MAX_LENGTH,
        CLEANING_TOOL_NUMBER,
        CLEANING_TOOL_STOCKER_NUMBER,
        DISC_ADAPTER_STOCK_SIZE,
        DISC_ADAPTER_NAME_MAX_LENGTH,
        SYSTEM_REPORT_MAX_LENGTH,
        AUTOMATIC_CORRECTION_NECESSARY_TIME,
        SPINDLE_RUN_IN_NECESSARY_TIME
    }

    /// <summary>
    /// Declared in the same order as the codes GetSimpleStatusEnum returns and
    /// GetMachineStatusString decodes, so SIMPLESTATUS_OFFLINE is 0 and SIMPLESTATUS_COVEROPEN is
    /// 6; IsConnected relies on 0 being the offline code.
    /// </summary>
    public enum MachineSimpleStatusEnum
    {
        SIMPLESTATUS_OFFLINE = 0,
        SIMPLESTATUS_READY,
        SIMPLESTATUS_BUSY,
        SIMPLESTATUS_PAUSE,
        SIMPLESTATUS_FINISH,
        SIMPLESTATUS_ERROR,
        SIMPLESTATUS_COVEROPEN
    }

    /// <summary>
    /// Declared in the order of the codes 0 to 8 that GetOperationStatusString turns into text and
    /// colours; GetOperationStatusEnum translates members of this enum back into those codes per
    /// model.
    /// </summary>
    public enum MachineOperationStatusEnum
    {
        OPERATIONSTATUS_OFFLINE = 0,
        OPERATIONSTATUS_INITIAL,
        OPERATIONSTATUS_READY,
        OPERATIONSTATUS_ERROR,
        OPERATIONSTATUS_MILLING,
        OPERATIONSTATUS_PAUSE,
        OPERATIONSTATUS_CANCELING,
        OPERATIONSTATUS_FINISH,
        OPERATIONSTATUS_MAINTENANCE
    }
    #endregion

    #region <<< DATA MEMBERS >>>
    /// <summary>
    /// Set by the constructor that takes a MachineTypeEnum; a successful FreeDefault clears it.
    /// </summary>
    private bool m_APILoaded = false;
    /// <summary>
    /// Name the controller is created against. It is written by the _machineName setter, by the
    /// copy constructor and by CreateController when that receives a non-empty name, and it appears
    /// in every log entry.
    /// </summary>
    private string m_machineName = "";
    /// <summary>
    /// Handle filled by the library's CreateController through an out argument and passed as the
    /// last argument of the per-machine calls. It stays 0 until CreateController succeeds, and
    /// DeleteController does not reset it.
    /// </summary>
    private uint m_controllerArrayRefIndex = 0;
    /// <summary>
    /// Chosen by a constructor, by the _controllerType setter or by name matching in the
    /// _machineName setter; every switch in the class dispatches on it.
    /// </summary>
    private MachineTypeEnum m_controllerType = MachineTypeEnum.UNKNOWN;
    /// <summary>
    /// Incremented each time WriteLogFileSync catches an exception, so a failed log write is
    /// counted instead of reaching the caller.
    /// </summary>
    private int writerTimeouts = 0;
    /// <summary>
    /// Serialises the log writes made through this instance. The lock belongs to the instance, so
    /// separate MachineController objects writing to the same log path each hold their own lock.
    /// </summary>
    private ReaderWriterLock m_readerWriterLock = new ReaderWriterLock();
    /// <summary>
    /// Evaluated once per instance from the temp folder, a LAB subfolder and the process name, so
    /// every instance in the same process resolves to the same APICallsLog.log. Path.GetTempPath
    /// returns a path ending in a separator, which is why plain concatenation yields a valid path.
    /// </summary>
    private readonly string logFileName = Path.GetTempPath() + "LAB\\" + Process.GetCurrentProcess().ProcessName + "\\APICallsLog.log";
    #endregion

    #region <<< DATA MODIFIERS >>>
    /// <summary>
    /// Setting the type here changes which native class later calls use, but unlike the
    /// _machineName setter it loads no library.
    /// </summary>
    public MachineTypeEnum _controllerType
    {
        get { return m_controllerType; }
        set { m_controllerType = value; }
    }

    /// <summary>
    /// Read-only to callers; the underlying index is written only by CreateController.
    /// </summary>
    public uint _controllerRefIndex
    {
        get { return m_controllerArrayRefIndex; }
    }

    /// <summary>
    /// Besides storing the name, the setter derives the model from it and, while m_APILoaded is
    /// false, loads that model's library. The load result is discarded and m_APILoaded is left
    /// unchanged, so the flag only reflects loads made by the type constructor.
    /// </summary>
    public string _machineName
    {
        get { return m_machineName; }
        set
        {
            m_machineName = value;
            // The longest pattern is tested first because each shorter one is contained in the
            // longer: a name containing "DWX-52DCi" also contains "DWX-52DC" and "DWX-52D", so
            // testing in the reverse order would classify it as DWX52D. A name matching none of
            // the three leaves m_controllerType as it was, and a null name throws
            // NullReferenceException at IndexOf.
            if (-1 != m_machineName.IndexOf("DWX-52DCi"))
            {
                m_controllerType = MachineTypeEnum.DWX52DCi;
                // m_APILoaded can only be true after the type constructor's load returned nonzero,
                // so on an instance built that way no second load happens here.
                if (!m_APILoaded)
                    IDWX52DCiController.LoadDefault();
            }
            else if (-1 != m_machineName.IndexOf("DWX-52DC"))
            {
                m_controllerType = MachineTypeEnum.DWX52DC;
                if (!m_APILoaded)
                    IDWX52DCController.LoadDefault();
            }
            else if (-1 != m_machineName.IndexOf("DWX-52D"))
            {
                m_controllerType = MachineTypeEnum.DWX52D;
                if (!m_APILoaded)
                    IDWX52DController.LoadDefault();
            }
        }
    }
    #endregion

    #region <<< LOGGING >>>
    /// <summary>
    /// Appends one entry per call to the shared log file: it creates the folder and the file on
    /// first use, flattens the parameter list into numbered pairs and writes the entry while
    /// holding the writer lock. Any exception, including a failure to acquire the lock, is caught
    /// and counted in writerTimeouts, so logging never changes the result that the wrapping method
    /// returns.
    /// </summary>
    private void WriteLogFileSync(string _functionName, List<String> paramPassed, string _resultValue)
    {
        try
        {
            // int.MaxValue milliseconds is about 24.8 days, so the wait is effectively unbounded.
            // The acquire sits outside the inner try so that, if it throws, ReleaseWriterLock is
            // not called for a lock this thread never obtained.
            m_readerWriterLock.AcquireWriterLock(int.MaxValue);
            try
            {
                // Path.GetDirectoryName strips APICallsLog.log, leaving the per-process folder;
                // CreateDirectory also creates the LAB parent if it is missing.
                if (!Directory.Exists(Path.GetDirectoryName(logFileName)))
                    Directory.CreateDirectory(Path.GetDirectoryName(logFileName));

                // File.Create returns an open FileStream; closing it at once leaves an empty file
                // that File.AppendText below can open.
                if (!File.Exists(logFileName))
                    File.Create(logFileName).Close();

                string paramString = "";
                // A null list skips the loop and leaves paramString empty. Each pass puts the
                // accumulated text in front, so the list ["3", "256"] becomes " Param1: 3 Param2:
                // 256", with a leading space before the first pair.
                for (int i = 0; paramPassed != null && i < paramPassed.Count; i++)
                    paramString = string.Format("{0} Param{1}: {2}", paramString, i + 1, paramPassed[i]);

                // Each entry begins on a new line with a row of '#' characters, then on the next
                // line the local time, the managed thread id, the machine name, the function name,
                // the parameter pairs and the result text.
                string logEntry = string.Format("{0}#########################{1} {2} - THREAD ID: {3}: MACHINE NAME: {4} Function: {5} {6} Result: {7}",
                    Environment.NewLine, Environment.NewLine, DateTime.Now, Thread.CurrentThread.ManagedThreadId, m_machineName, _functionName, paramString, _resultValue);
                // File.AppendText opens the file for appending each time, so earlier entries are
                // kept and the stream is closed again after this single write.
                StreamWriter writer = File.AppendText(logFileName);
                // TextWriter.Synchronized returns a new wrapper on each call, so the ordering of
                // entries between calls comes from the writer lock acquired above, not from this
                // wrapper.
                TextWriter.Synchronized(writer).Write(logEntry);
                writer.Close();
            }
            finally
            {
                m_readerWriterLock.ReleaseWriterLock();
            }
        }
        catch (Exception)
        {
            // Interlocked keeps the count correct when several threads fail at the same time;
            // nothing is rethrown and no message is shown.
            Interlocked.Increment(ref writerTimeouts);
        }
    }
    #endregion

    #region <<< LIFE CYCLES >>>
    /// <summary>
    /// Copies only the model and the name, assigning the name field directly so the _machineName
    /// setter's library load does not run. m_controllerArrayRefIndex stays 0 and m_APILoaded stays
    /// false, so per-machine calls on the copy pass index 0 until the copy's own CreateController
    /// runs. A null argument throws NullReferenceException on the first property read.
    /// </summary>
    public MachineController(MachineController machController)
    {
        m_controllerType = machController._controllerType;
        m_machineName = machController._machineName;
    }
    /// <summary>
    /// Loads the library of the given model and records the outcome in m_APILoaded, which lets the
    /// _machineName setter and LoadDefault skip a second load. For UNKNOWN no library is touched,
    /// result stays 0 and the flag stays false; the outcome is logged in every case.
    /// </summary>
    public MachineController(MachineTypeEnum controllerType)
    {
        byte result = 0;
        m_controllerType = controllerType;
        switch (m_controllerType)
        {
            case MachineTypeEnum.DWX52D:
                result = IDWX52DController.LoadDefault();
                break;

            case MachineTypeEnum.DWX52DC:
                result = IDWX52DCController.LoadDefault();
                break;

            case MachineTypeEnum.DWX52DCi:
                result = IDWX52DCiController.LoadDefault();
                break;

            default:
                break;
        }
        // Convert.ToBoolean maps any nonzero byte to true, for example 1 or 255, and only 0 to
        // false.
        m_APILoaded = Convert.ToBoolean(result);
        WriteLogFileSync("LoadDefault", null, string.Format("{0}", result));
    }

    /// <summary>
    /// Reads the simple status and treats any nonzero code as connected, since 0 is the offline
    /// code in MachineSimpleStatusEnum. The entry is logged under the name GetSimpleStatus, so the
    /// log does not distinguish this call from GetSimpleStatus itself. With an UNKNOWN type the
    /// status stays 0 and the answer is false.
    /// </summary>
    public bool IsConnected()
    {
        bool bRet = false;
        uint simpleStatus = 0;
        switch (m_controllerType)
        {
            case MachineTypeEnum.DWX52D:
                simpleStatus = IDWX52DController.GetSimpleStatus(m_controllerArrayRefIndex);
                break;

            case MachineTypeEnum.DWX52DC:
                simpleStatus = IDWX52DCController.GetSimpleStatus(m_controllerArrayRefIndex);
                break;

            case MachineTypeEnum.DWX52DCi:
                simpleStatus = IDWX52DCiController.GetSimpleStatus(m_controllerArrayRefIndex);
                break;

            default:
                break;
        }
        WriteLogFileSync("GetSimpleStatus", null, string.Format("{0}", simpleStatus));
        // For example a status of 1 (ready) or 6 (cover open) both count as connected; only 0
        // returns false.
        if (simpleStatus != 0)
            bRet = true;

        return bRet;
    }
    
    /// <summary>
    /// Loads the current model's library when m_APILoaded is false and returns that call's result,
    /// but does not store the result in the flag, so on such an instance each call loads again.
    /// When the flag is already true no library call is made and true is returned.
    /// </summary>
    public bool LoadDefault()
    {
        if (!m_APILoaded)
        {
            byte result = 0;
            switch (m_controllerType)
            {
                case MachineTypeEnum.DWX52D:
                    result = IDWX52DController.LoadDefault();
                    break;

                case MachineTypeEnum.DWX52DC:
                    result = IDWX52DCController.LoadDefault();
                    break;

                case MachineTypeEnum.DWX52DCi:
                    result = IDWX52DCiController.LoadDefault();
                    break;

                default:
                    break;
            }
            WriteLogFileSync("LoadDefault", null, string.Format("{0}", result));
            return Convert.ToBoolean(result);
        }
        else
        {
            // The logged result here is the bool, written as "True", while the other branch logs
            // the library's numeric byte.
            WriteLogFileSync("LoadDefault", null, string.Format("{0}", m_APILoaded));
            return m_APILoaded;
        }
    }

    /// <summary>
    /// Unloads the library for the current model. A successful unload resets m_APILoaded, so a later
    /// LoadDefault on this instance loads the library again.
    /// </summary>
    public bool FreeDefault()
    {
        // For UNKNOWN nothing is unloaded: result stays 0, the method returns false and
        // m_APILoaded keeps its value.
        byte result = 0;
        switch (m_controllerType)
        {
            case MachineTypeEnum.DWX52D:
                result = IDWX52DController.FreeDefault();
                break;

            case MachineTypeEnum.DWX52DC:
                result = IDWX52DCController.FreeDefault();
                break;

            case MachineTypeEnum.DWX52DCi:
                result = IDWX52DCiController.FreeDefault();
                break;

            default:
                break;
        }
        if (Convert.ToBoolean(result))
            m_APILoaded = false;
        WriteLogFileSync("FreeDefault", null, string.Format("{0}", result));
        return Convert.ToBoolean(result);
    }
    #endregion

    #region <<< APIs >>>

    /// <summary>
    /// Reads the version text of the current model's library. "NOT_SET" is returned and logged when
    /// the type matches no case.
    /// </summary>
    public string GetAPIVersion()
    {
        string result = "NOT_SET";
        switch (m_controllerType)
        {
            case MachineTypeEnum.DWX52D:
                // Marshal.PtrToStringUni copies the UTF-16 characters up to the terminating null
                // from the returned pointer into a managed string; this method does not free the
                // pointer.
                result = Marshal.PtrToStringUni(IDWX52DController.GetAPIVersion());
                break;

            case MachineTypeEnum.DWX52DC:
                result = Marshal.PtrToStringUni(IDWX52DCController.GetAPIVersion());
                break;

            case MachineTypeEnum.DWX52DCi:
                result = Marshal.PtrToStringUni(IDWX52DCiController.GetAPIVersion());
                break;

            default:
                break;
        }
        WriteLogFileSync("GetAPIVersion", null, string.Format("{0}", result));
        return result;
    }

    /// <summary>
    /// Gives the library a 256-character buffer and its size, then treats the returned number as
    /// the count of characters written and builds the result from that prefix. A return of 18
    /// yields the first 18 characters and a return of 0 an empty string; a return above 256 makes
    /// the string constructor throw ArgumentOutOfRangeException. UNKNOWN type returns "NOT_SET".
    /// </summary>
    public string GetSupportFileDirectoryPath()
    {
        uint maxLength = 256;
        uint retVal = 0;
        string result = "NOT_SET";
        char[] strOut = new char[maxLength];
        GCHandle gchPath = GCHandle.Alloc(strOut, GCHandleType.Pinned);
        List<String> paramPassed = new List<String>() { string.Format("{0}", strOut), string.Format("{0}", maxLength) };
        switch (m_controllerType)
        {
            case MachineTypeEnum.DWX52D:
                retVal = IDWX52DController.GetSupportFileDirectoryPath(strOut, maxLength);
                // System.Convert.ToInt32 throws OverflowException if the uint exceeds
                // int.MaxValue, before the string is built.
                result = new string(strOut, 0, System.Convert.ToInt32(retVal));
                break;

            case MachineTypeEnum.DWX52DC:
                retVal = IDWX52DCController.GetSupportFileDirectoryPath(strOut, maxLength);
                result = new string(strOut, 0, System.Convert.ToInt32(retVal));
                break;

            case MachineTypeEnum.DWX52DCi:
                retVal = IDWX52DCiController.GetSupportFileDirectoryPath(strOut, maxLength);
                result = new string(strOut, 0, System.Convert.ToInt32(retVal));
                break;

            default:
                break;
        }
        // The pin is released before logging; the result string already holds its own copy of the
        // characters.
        gchPath.Free();
        WriteLogFileSync("GetSupportFileDirectoryPath", paramPassed, string.Format("{0}", result));

        return result;
    }

    /// <summary>
    /// Returns the library's machine count as an int. CreateController calls this first and skips
    /// controller creation when the count is 0 or less; UNKNOWN type returns 0.
    /// </summary>
    public int EnumMachines()
    {
        int retVal = 0;
        switch (m_controllerType)
        {
            case MachineTypeEnum.DWX52D:
                retVal = IDWX52DController.EnumMachines();
                break;

            case MachineTypeEnum.DWX52DC:
                retVal = IDWX52DCController.EnumMachines();
                break;

            case MachineTypeEnum.DWX52DCi:
                retVal = IDWX52DCiController.EnumMachines();
                break;

            default:
                break;
        }
        WriteLogFileSync("EnumMachines", null, string.Format("{0}", retVal));
        return retVal;
    }

    /// <summary>
    /// Asks the library for the machine name at index into a 256-character buffer and keeps the
    /// first retVal characters, so a return of 10 gives a ten-character name. The index is logged
    /// as the first parameter and the built name as the result.
    /// </summary>
    public string GetMachineName(int index)
    {
        uint maxLength = 256;
        uint retVal = 0;
        string result = "NOT_SET";
        char[] machineName = new char[maxLength];
        GCHandle gchName = GCHandle.Alloc(machineName, GCHandleType.Pinned);
        List<String> paramPassed = new List<String>() { string.Format("{0}", index), string.Format("{0}", machineName), string.Format("{0}", maxLength)};
        switch (m_controllerType)
        {
            case MachineTypeEnum.DWX52D:
                retVal = IDWX52DController.GetMachineName(index, machineName, maxLength);
                // Only the counted prefix is kept; characters beyond retVal in the buffer, such as
                // a terminating null, are not part of the string.
                result = new string(machineName, 0, System.Convert.ToInt32(retVal));
                break;

            case MachineTypeEnum.DWX52DC:
                retVal = IDWX52DCController.GetMachineName(index, machineName, maxLength);
                result = new string(machineName, 0, System.Convert.ToInt32(retVal));
                break;

            case MachineTypeEnum.DWX52DCi:
                retVal = IDWX52DCiController.GetMachineName(index, machineName, maxLength);
                result = new string(machineName, 0, System.Convert.ToInt32(retVal));
                break;

            default:
                break;
        }
        gchName.Free();
        WriteLogFileSync("GetMachineName", paramPassed, string.Format("{0}", result));
        return result;
    }

    /// <summary>
    /// Asks the library whether a name is acceptable for this model and returns the answer as a
    /// bool. For DWX52DC no library call is made and the answer is true; UNKNOWN type gives false.
    /// A null name throws NullReferenceException at ToCharArray before anything is logged.
    /// </summary>
    public bool IsValidMachineName(string name)
    {
        byte retVal = 0;
        uint maxLength = 256;
        char[] machineName = new char[maxLength];
        GCHandle gchName = GCHandle.Alloc(machineName, GCHandleType.Pinned);
        machineName = name.ToCharArray();
        List<String> paramPassed = new List<String>() { string.Format("{0}", new string(machineName)) };
        switch (m_controllerType)
        {
            case MachineTypeEnum.DWX52D:
                retVal = IDWX52DController.IsValidMachineName(machineName);
                break;

            case MachineTypeEnum.DWX52DC:
                retVal = 1; // No need to check since it can handle all MDX-52D, 52DC, and 52DCi  
                break;

            case MachineTypeEnum.DWX52DCi:
                retVal = IDWX52DCiController.IsValidMachineName(machineName);
                break;

            default:
                break;
        }
        gchName.Free();
        WriteLogFileSync("IsValidMachineName", paramPassed, string.Format("{0}", retVal));
        return Convert.ToBoolean(retVal);
    }
    /// <summary>
    /// Chooses the name to connect to, checks it and asks the library for a controller handle,
    /// which the out argument writes straight into m_controllerArrayRefIndex. An empty argument
    /// reuses the stored name; a non-empty one replaces it without going through the _machineName
    /// setter, so the model is not re-derived from the new name.
    /// </summary>
    public bool CreateController(string machineName)
    {
        uint maxLength = 256;
        byte retVal = 0;

        char[] machName = new char[maxLength];

        // When both names are empty the method returns false at once and writes no log entry. A
        // null machineName throws NullReferenceException here.
        if (machineName.Length == 0 && m_machineName.Length == 0)
            return false;

        if (machineName.Length > 0)
            m_machineName = machineName;

        // EnumMachines runs before the name check, so a call that gets past the empty-name test
        // writes three log entries in order: EnumMachines, IsValidMachineName and
        // CreateController.
        int machineCount = EnumMachines();
        GCHandle gchName = GCHandle.Alloc(machName, GCHandleType.Pinned);
        machName = m_machineName.ToCharArray();
        // The logged parameter is the name actually used, which is the stored name when the
        // argument was empty.
        List<String> paramPassed = new List<String>() { string.Format("{0}", new string(machName)) };

        // Only use the machine when it's the one we're looking for.
        if (IsValidMachineName(m_machineName))
        {
            switch (m_controllerType)
            {
                case MachineTypeEnum.DWX52D:
                    // With no machines found, or with a name rejected by IsValidMachineName, the
                    // library call is skipped, retVal stays 0, false is returned and the stored
                    // index keeps its earlier value.
                    if (machineCount > 0)
                    {
                        retVal = IDWX52DController.CreateController(machName, out m_controllerArrayRefIndex);
                    }
                    break;

                case MachineTypeEnum.DWX52DC:
                    if (machineCount > 0)
                    {
                        retVal = IDWX52DCController.CreateController(machName, out m_controllerArrayRefIndex);
                    }
                    break;

                case MachineTypeEnum.DWX52DCi:
                    if (machineCount > 0)
                    {
                        retVal = IDWX52DCiController.CreateController(machName, out m_controllerArrayRefIndex);
                    }
                    break;

                default:
                    break;
            }
        }
        gchName.Free();
        WriteLogFileSync("CreateController", paramPassed, string.Format("{0}", retVal));
        return Convert.ToBoolean(retVal);
    }
    /// <summary>
    /// Releases the controller identified by the stored index. The index is not cleared afterwards,
    /// so later per-machine calls still pass the old value until CreateController runs again.
    /// </summary>
    public bool DeleteController()
    {
        byte retVal = 0;
        switch (m_controllerType)
        {
            case MachineTypeEnum.DWX52D:
                retVal = IDWX52DController.DeleteController(m_controllerArrayRefIndex);
                break;

            case MachineTypeEnum.DWX52DC:
                retVal = IDWX52DCController.DeleteController(m_controllerArrayRefIndex);
                break;

            case MachineTypeEnum.DWX52DCi:
                retVal = IDWX52DCiController.DeleteController(m_controllerArrayRefIndex);
                break;

            default:
                break;
        }
        WriteLogFileSync("DeleteController", null, string.Format("{0}", retVal));
        return Convert.ToBoolean(retVal);
    }
    /// <summary>
    /// Unlike DeleteController this passes no index, so the call is not tied to this instance's
    /// handle; the stored index is left as it was.
    /// </summary>
    public bool DeleteAllControllers()
    {
        byte retVal = 0;
        switch (m_controllerType)
        {
            case MachineTypeEnum.DWX52D:
                retVal = IDWX52DController.DeleteAllControllers();
                break;

            case MachineTypeEnum.DWX52DC:
                retVal = IDWX52DCController.DeleteAllControllers();
                break;

            case MachineTypeEnum.DWX52DCi:
                retVal = IDWX52DCiController.DeleteAllControllers();
                break;

            default:
                break;
        }
        WriteLogFileSync("DeleteAllControllers", null, string.Format("{0}", retVal));
        return Convert.ToBoolean(retVal);
    }
    /// <summary>
    /// Returns the library's count directly with no success flag. UNKNOWN type gives 0, which a
    /// caller cannot tell apart from a real count of 0.
    /// </summary>
    public uint GetUpdateCount()
    {
        uint retVal = 0;
        switch (m_controllerType)
        {
            case MachineTypeEnum.DWX52D:
                retVal = IDWX52DController.GetUpdateCount(m_controllerArrayRefIndex);
                break;

            case MachineTypeEnum.DWX52DC:
                retVal = IDWX52DCController.GetUpdateCount(m_controllerArrayRefIndex);
                break;

            case MachineTypeEnum.DWX52DCi:
                retVal = IDWX52DCiController.GetUpdateCount(m_controllerArrayRefIndex);
                break;

            default:
                break;
        }
        WriteLogFileSync("GetUpdateCount", null, string.Format("{0}", retVal));
        return retVal;
    }
    /// <summary>
    /// Returns the raw simple status code for the stored controller; the numbering follows
    /// MachineSimpleStatusEnum and GetMachineStatusString turns it into text and a colour.
    /// </summary>
    public uint GetSimpleStatus()
    {
        uint retVal = 0;
        switch (m_controllerType)
        {
            case MachineTypeEnum.DWX52D:
                retVal = IDWX52DController.GetSimpleStatus(m_controllerArrayRefIndex);
                break;

            case MachineTypeEnum.DWX52DC:
                retVal = IDWX52DCController.GetSimpleStatus(m_controllerArrayRefIndex);
                break;

            case MachineTypeEnum.DWX52DCi:
                retVal = IDWX52DCiController.GetSimpleStatus(m_controllerArrayRefIndex);
                break;

            default:
                break;
        }
        WriteLogFileSync("GetSimpleStatus", null, string.Format("{0}", retVal));
        return retVal;
    }
    /// <summary>
    /// Returns the raw operation status code, numbered as in MachineOperationStatusEnum and decoded
    /// by GetOperationStatusString. UNKNOWN type returns 0, the offline code.
    /// </summary>
    public uint GetOperationStatus()
    {
        uint retVal = 0;
        switch (m_controllerType)
        {
            case MachineTypeEnum.DWX52D:
                retVal = IDWX52DController.GetOperationStatus(m_controllerArrayRefIndex);
                break;

            case MachineTypeEnum.DWX52DC:
                retVal = IDWX52DCController.GetOperationStatus(m_controllerArrayRefIndex);
                break;

            case MachineTypeEnum.DWX52DCi:
                retVal = IDWX52DCiController.GetOperationStatus(m_controllerArrayRefIndex);
                break;

            default:
                break;
        }
        WriteLogFileSync("GetOperationStatus", null, string.Format("{0}", retVal));
        return retVal;
    }
    /// <summary>
    /// The caller's variable is declared ref here but passed to the library as out, so on a
    /// supported model it receives the library's value, while for UNKNOWN it keeps whatever the
    /// caller put in. The bool only says whether the library's byte was nonzero.
    /// </summary>
    public bool GetCurrentToolNumber(ref uint number)
    {
        byte retVal = 0;
        switch (m_controllerType)
        {
            case MachineTypeEnum.DWX52D:
                retVal = IDWX52DController.GetCurrentToolNumber(out number, m_controllerArrayRefIndex);
                break;

            case MachineTypeEnum.DWX52DC:
                retVal = IDWX52DCController.GetCurrentToolNumber(out number, m_controllerArrayRefIndex);
                break;

            case MachineTypeEnum.DWX52DCi:
                retVal = IDWX52DCiController.GetCurrentToolNumber(out number, m_controllerArrayRefIndex);
                break;

            default:
                break;
        }
        // The list is built after the call, so the log shows the value the library returned, not
        // the value the caller passed in.
        List<String> paramPassed = new List<String>() { string.Format("{0}", number) };
        WriteLogFileSync("GetCurrentToolNumber", paramPassed, string.Format("{0}", retVal));
        return Convert.ToBoolean(retVal);
    }
    /// <summary>
    /// Same ref-to-out pattern as GetCurrentToolNumber: rpm receives the library's reading, and the
    /// returned bool reports only whether the byte result was nonzero, not whether the spindle
    /// turns.
    /// </summary>
    public bool GetActualSpindleSpeed(ref uint rpm)
    {
        byte retVal = 0;
        switch (m_controllerType)
        {
            case MachineTypeEnum.DWX52D:
                retVal = IDWX52DController.GetActualSpindleSpeed(out rpm, m_controllerArrayRefIndex);
                break;

            case MachineTypeEnum.DWX52DC:
                retVal = IDWX52DCController.GetActualSpindleSpeed(out rpm, m_controllerArrayRefIndex);
                break;

            case MachineTypeEnum.DWX52DCi:
                retVal = IDWX52DCiController.GetActualSpindleSpeed(out rpm, m_controllerArrayRefIndex);
                break;

            default:
                break;
        }

        List<String> paramPassed = new List<String>() { string.Format("{0}", rpm) };
        WriteLogFileSync("GetActualSpindleSpeed", paramPassed, string.Format("{0}", retVal));
        return Convert.ToBoolean(retVal);
    }
    /// <summary>
    /// Fills three outputs in one call: an id, a parameter and a type, each logged in that order
    /// after the call. For UNKNOWN all three keep the caller's values and false is returned.
    /// </summary>
    public bool GetError(ref ushort id, ref ushort param, ref uint type)
    {
        byte retVal = 0;
        switch (m_controllerType)
        {
            case MachineTypeEnum.DWX52D:
                retVal = IDWX52DController.GetError(out id, out param, out type, m_controllerArrayRefIndex);
                break;

            case MachineTypeEnum.DWX52DC:
                retVal = IDWX52DCController.GetError(out id, out param, out type, m_controllerArrayRefIndex);
                break;

            case MachineTypeEnum.DWX52DCi:
                retVal = IDWX52DCiController.GetError(out id, out param, out type, m_controllerArrayRefIndex);
                break;

            default:
                break;
        }
        List<String> paramPassed = new List<String>() { string.Format("{0}", id), string.Format("{0}", param), string.Format("{0}", type)};
        WriteLogFileSync("GetError", paramPassed, string.Format("{0}", retVal));
        return Convert.ToBoolean(retVal);
    }
    /// <summary>
    /// Only the DWX52DC branch calls the library. For DWX52D, DWX52DCi and UNKNOWN, bBuffering
    /// keeps the value passed in, false is returned and a log entry is still written.
    /// </summary>
    public bool GetDataBufferingState(ref bool bBuffering)
    {
        byte retVal = 0;
        switch (m_controllerType)
        {
            case MachineTypeEnum.DWX52D:
                break;

            case MachineTypeEnum.DWX52DC:
                retVal = IDWX52DCController.GetDataBufferingState(out bBuffering, m_controllerArrayRefIndex);
                break;

            case MachineTypeEnum.DWX52DCi:
                break;

            default:
                break;
        }
        List<String> paramPassed = new List<String>() { string.Format("{0}", bBuffering) };
        WriteLogFileSync("GetDataBufferingState", paramPassed, string.Format("{0}", retVal));
        return Convert.ToBoolean(retVal);
    }
    /// <summary>
    /// Hands a file path to the library as a character array built from the string with
    /// ToCharArray, and logs the path as passed. The handle on the string is freed after the switch
    /// and before logging. A null path throws at GCHandle.Alloc's caller side before any library
    /// call.
    /// </summary>
    public bool OutputFile(string filePath)
    {
        byte retVal = 0;
        GCHandle gchName = GCHandle.Alloc(filePath, GCHandleType.Pinned);
        List<String> paramPassed = new List<String>() { string.Format("{0}", filePath) };
        switch (m_controllerType)
        {
            case MachineTypeEnum.DWX52D:
                // ToCharArray adds no terminating null; the array holds exactly filePath.Length
                // characters.
                retVal = IDWX52DController.OutputFile(filePath.ToCharArray(), m_controllerArrayRefIndex);
                break;

            case MachineTypeEnum.DWX52DC:
                retVal = IDWX52DCController.OutputFile(filePath.ToCharArray(), m_controllerArrayRefIndex);
                break;

            case MachineTypeEnum.DWX52DCi:
                retVal = IDWX52DCiController.OutputFile(filePath.ToCharArray(), m_controllerArrayRefIndex);
                break;

            default:
                break;
        }
        gchName.Free();
        WriteLogFileSync("OutputFile", paramPassed, string.Format("{0}", retVal));
        return Convert.ToBoolean(retVal);
    }
    /// <summary>
    /// Sends the cancel request for the stored controller index. Like the other parameterless job
    /// commands it logs null parameters and returns the byte result as a bool.
    /// </summary>
    public bool CancelJob()
    {
        byte retVal = 0;
        switch (m_controllerType)
        {
            case MachineTypeEnum.DWX52D:
                retVal = IDWX52DController.CancelJob(m_controllerArrayRefIndex);
                break;

            case MachineTypeEnum.DWX52DC:
                retVal = IDWX52DCController.CancelJob(m_controllerArrayRefIndex);
                break;

            case MachineTypeEnum.DWX52DCi:
                retVal = IDWX52DCiController.CancelJob(m_controllerArrayRefIndex);
                break;

            default:
                break;
        }
        WriteLogFileSync("CancelJob", null, string.Format("{0}", retVal));
        return Convert.ToBoolean(retVal);
    }
    /// <summary>
    /// Pauses through the stored controller index; ResumeJob has the same shape. The bool only
    /// reflects whether the library's byte was nonzero.
    /// </summary>
    public bool PauseJob()
    {
        byte retVal = 0;
        switch (m_controllerType)
        {
            case MachineTypeEnum.DWX52D:
                retVal = IDWX52DController.PauseJob(m_controllerArrayRefIndex);
                break;

            case MachineTypeEnum.DWX52DC:
                retVal = IDWX52DCController.PauseJob(m_controllerArrayRefIndex);
                break;

            case MachineTypeEnum.DWX52DCi:
                retVal = IDWX52DCiController.PauseJob(m_controllerArrayRefIndex);
                break;

            default:
                break;
        }
        WriteLogFileSync("PauseJob", null, string.Format("{0}", retVal));
        return Convert.ToBoolean(retVal);
    }
    /// <summary>
    /// Counterpart of PauseJob, addressed only by m_controllerArrayRefIndex; UNKNOWN type returns
    /// false without a call.
    /// </summary>
    public bool ResumeJob()
    {
        byte retVal = 0;
        switch (m_controllerType)
        {
            case MachineTypeEnum.DWX52D:
                retVal = IDWX52DController.ResumeJob(m_controllerArrayRefIndex);
                break;

            case MachineTypeEnum.DWX52DC:
                retVal = IDWX52DCController.ResumeJob(m_controllerArrayRefIndex);
                break;

            case MachineTypeEnum.DWX52DCi:
                retVal = IDWX52DCiController.ResumeJob(m_controllerArrayRefIndex);
                break;

            default:
                break;
        }
        WriteLogFileSync("ResumeJob", null, string.Format("{0}", retVal));
        return Convert.ToBoolean(retVal);
    }

    /// <summary>
    /// Reads the name and the estimated and remaining seconds of the job at index into a
    /// 256-character buffer. Unlike the other string getters it does not use the return value as a
    /// length; the name comes from the whole buffer instead. name is an out parameter and is
    /// therefore assigned on every path; for UNKNOWN the buffer is all nulls and name becomes an
    /// empty string. Any nonzero uint return becomes true.
    /// </summary>
    public bool GetProcessingJobInfo(uint index, out string name, ref uint estimatedSec, ref uint remainingSec)
    {
        uint retVal = 0;
        uint maxLength = 256;
        char[] jobName = new char[maxLength];
        GCHandle gchName = GCHandle.Alloc(jobName, GCHandleType.Pinned);

        switch (m_controllerType)
        {
            case MachineTypeEnum.DWX52D:
                retVal = IDWX52DController.GetProcessingJobInfo(index, jobName, maxLength, out estimatedSec, out remainingSec, m_controllerArrayRefIndex);
                break;

            case MachineTypeEnum.DWX52DC:
                retVal = IDWX52DCController.GetProcessingJobInfo(index, jobName, maxLength, out estimatedSec, out remainingSec, m_controllerArrayRefIndex);
                break;

            case MachineTypeEnum.DWX52DCi:
                retVal = IDWX52DCiController.GetProcessingJobInfo(index, jobName, maxLength, out estimatedSec, out remainingSec, m_controllerArrayRefIndex);
                break;

            default:
                break;
        }
        // Every '\0' is removed wherever it occurs, so a buffer holding "JOB1" followed by 252
        // nulls becomes "JOB1"; this relies on the unused part of the buffer being null
        // characters.
        name = new string(jobName).Replace("\0", string.Empty);

        List<String> paramPassed = new List<String>() { string.Format("{0}", index), string.Format("{0}", name), string.Format("{0}", estimatedSec), string.Format("{0}", remainingSec) };
        WriteLogFileSync("GetProcessingJobInfo", paramPassed, string.Format("{0}", retVal));
        // Here the pin is released after logging, the reverse of the order in the other string
        // getters; name already holds its own string either way.
        gchName.Free();
        return Convert.ToBoolean(retVal);
    }

    /// <summary>
    /// count receives the number of jobs the library reports for the stored controller; for UNKNOWN
    /// it keeps the caller's value and false is returned.
    /// </summary>
    public bool GetProcessingJobCount(ref uint count)
    {
        byte retVal = 0;
        switch (m_controllerType)
        {
            case MachineTypeEnum.DWX52D:
                retVal = IDWX52DController.GetProcessingJobCount(out count, m_controllerArrayRefIndex);
                break;

            case MachineTypeEnum.DWX52DC:
                retVal = IDWX52DCController.GetProcessingJobCount(out count, m_controllerArrayRefIndex);
                break;

            case MachineTypeEnum.DWX52DCi:
                retVal = IDWX52DCiController.GetProcessingJobCount(out count, m_controllerArrayRefIndex);
                break;

            default:
                break;
        }
        List<String> paramPassed = new List<String>() { string.Format("{0}", count) };
        WriteLogFileSync("GetProcessingJobCount", paramPassed, string.Format("{0}", retVal));
        return Convert.ToBoolean(retVal);
    }

    /// <summary>
    /// The index is an int here, while GetProcessingJobInfo and DeleteProcessingJob take a uint, so
    /// passing this value on requires an explicit cast.
    /// </summary>
    public bool GetCurrentJobIndex(ref int index)
    {
        byte retVal = 0;
        switch (m_controllerType)
        {
            case MachineTypeEnum.DWX52D:
                retVal = IDWX52DController.GetCurrentJobIndex(out index, m_controllerArrayRefIndex);
                break;

            case MachineTypeEnum.DWX52DC:
                retVal = IDWX52DCController.GetCurrentJobIndex(out index, m_controllerArrayRefIndex);
                break;

            case MachineTypeEnum.DWX52DCi:
                retVal = IDWX52DCiController.GetCurrentJobIndex(out index, m_controllerArrayRefIndex);
                break;

            default:
                break;
        }
        List<String> paramPassed = new List<String>() { string.Format("{0}", index) };
        WriteLogFileSync("GetCurrentJobIndex", paramPassed, string.Format("{0}", retVal));
        return Convert.ToBoolean(retVal);
    }

    /// <summary>
    /// Removes the job at index through the stored controller; the index is the only logged
    /// parameter, and the bool reflects the library's byte.
    /// </summary>
    public bool DeleteProcessingJob(uint index)
    {
        byte retVal = 0;
        switch (m_controllerType)
        {
            case MachineTypeEnum.DWX52D:
                retVal = IDWX52DController.DeleteProcessingJob(index, m_controllerArrayRefIndex);
                break;

            case MachineTypeEnum.DWX52DC:
                retVal = IDWX52DCController.DeleteProcessingJob(index, m_controllerArrayRefIndex);
                break;

            case MachineTypeEnum.DWX52DCi:
                retVal = IDWX52DCiController.DeleteProcessingJob(index, m_controllerArrayRefIndex);
                break;

            default:
                break;
        }
        List<String> paramPassed = new List<String>() { string.Format("{0}", index) };
        WriteLogFileSync("DeleteProcessingJob", paramPassed, string.Format("{0}", retVal));
        return Convert.ToBoolean(retVal);
    }

    /// <summary>
    /// seconds receives the library's elapsed-time value; for UNKNOWN it keeps the caller's value
    /// and false is returned.
    /// </summary>
    public bool GetJobElapsedTime(ref uint seconds)
    {
        byte retVal = 0;
        switch (m_controllerType)
        {
            case MachineTypeEnum.DWX52D:
                retVal = IDWX52DController.GetJobElapsedTime(out seconds, m_controllerArrayRefIndex);
                break;

            case MachineTypeEnum.DWX52DC:
                retVal = IDWX52DCController.GetJobElapsedTime(out seconds, m_controllerArrayRefIndex);
                break;

            case MachineTypeEnum.DWX52DCi:
                retVal = IDWX52DCiController.GetJobElapsedTime(out seconds, m_controllerArrayRefIndex);
                break;
            default:
                break;
        }
        List<String> paramPassed = new List<String>() { string.Format("{0}", seconds) };
        WriteLogFileSync("GetJobElapsedTime", paramPassed, string.Format("{0}", retVal));
        return Convert.ToBoolean(retVal);
    }

    /// <summary>
    /// The single output receives the total remaining time of the queued jobs.
    /// </summary>
    public bool GetTotalJobRemainingTime(ref uint seconds)
    {
        byte retVal = 0;
        switch (m_controllerType)
        {
            case MachineTypeEnum.DWX52D:
                retVal = IDWX52DController.GetTotalJobRemainingTime(out seconds, m_controllerArrayRefIndex);
                break;

            case MachineTypeEnum.DWX52DC:
                retVal = IDWX52DCController.GetTotalJobRemainingTime(out seconds, m_controllerArrayRefIndex);
                break;

            case MachineTypeEnum.DWX52DCi:
                retVal = IDWX52DCiController.GetTotalJobRemainingTime(out seconds, m_controllerArrayRefIndex);
                break;

            default:
                break;
        }
        // The logged value is the output read back after the call, not what the caller passed in.
        List<String> paramPassed = new List<String>() { string.Format("{0}", seconds) };
        WriteLogFileSync("GetTotalJobRemainingTime", paramPassed, string.Format("{0}", retVal));
        return Convert.ToBoolean(retVal);
    }

    /// <summary>
    /// The single output receives the total estimated time of the queued jobs.
    /// </summary>
    public bool GetTotalJobEstimatedTime(ref uint seconds)
    {
        byte retVal = 0;
        switch (m_controllerType)
        {
            case MachineTypeEnum.DWX52D:
                retVal = IDWX52DController.GetTotalJobEstimatedTime(out seconds, m_controllerArrayRefIndex);
                break;

            case MachineTypeEnum.DWX52DC:
                retVal = IDWX52DCController.GetTotalJobEstimatedTime(out seconds, m_controllerArrayRefIndex);
                break;

            case MachineTypeEnum.DWX52DCi:
                retVal = IDWX52DCiController.GetTotalJobEstimatedTime(out seconds, m_controllerArrayRefIndex);
                break;

            default:
                break;
        }
        List<String> paramPassed = new List<String>() { string.Format("{0}", seconds) };
        WriteLogFileSync("GetTotalJobEstimatedTime", paramPassed, string.Format("{0}", retVal));
        return Convert.ToBoolean(retVal);
    }

    /// <summary>
    /// status receives a code that GetPreprocessStatusString decodes as 0 Idle, 1 Busy and 2 Error;
    /// this wrapper returns it undecoded.
    /// </summary>
    public bool GetJobPreprocessStatus(ref uint status)
    {
        byte retVal = 0;
        switch (m_controllerType)
        {
            case MachineTypeEnum.DWX52D:
                retVal = IDWX52DController.GetJobPreprocessStatus(out status, m_controllerArrayRefIndex);
                break;

            case MachineTypeEnum.DWX52DC:
                retVal = IDWX52DCController.GetJobPreprocessStatus(out status, m_controllerArrayRefIndex);
                break;

            case MachineTypeEnum.DWX52DCi:
                retVal = IDWX52DCiController.GetJobPreprocessStatus(out status, m_controllerArrayRefIndex);
                break;

            default:
                break;
        }
        List<String> paramPassed = new List<String>() { string.Format("{0}", status) };
        WriteLogFileSync("GetJobPreprocessStatus", paramPassed, string.Format("{0}", retVal));

        return Convert.ToBoolean(retVal);
    }

    /// <summary>
    /// Copies the caller's filePath into a buffer of maxLength characters, passes that buffer and
    /// its size to the library, then logs the whole buffer including any trailing nulls. The copy
    /// is cut at the shorter length: a 300-character path with maxLength 256 puts its first 256
    /// characters in the buffer, and maxLength 0 copies nothing. Strings are immutable, so the
    /// caller's filePath is the same after the call; only id, param and the bool come back.
    /// </summary>
    public bool GetJobPreprocessError(ref uint id, ref uint param, string filePath, uint maxLength)
    {
        byte retVal = 0;
        char[] strOut = new char[maxLength];
        GCHandle gchPath = GCHandle.Alloc(strOut, GCHandleType.Pinned);
        // Math.Min keeps CopyTo within the buffer, which would otherwise throw
        // ArgumentOutOfRangeException when the path is longer than maxLength.
        filePath.CopyTo(0, strOut, 0, Math.Min(filePath.Length, strOut.Length));
        switch (m_controllerType)
        {
            case MachineTypeEnum.DWX52D:
                retVal = IDWX52DController.GetJobPreprocessError(out id, out param, strOut, maxLength, m_controllerArrayRefIndex);
                break;

            case MachineTypeEnum.DWX52DC:
                retVal = IDWX52DCController.GetJobPreprocessError(out id, out param, strOut, maxLength, m_controllerArrayRefIndex);
                break;

            case MachineTypeEnum.DWX52DCi:
                retVal = IDWX52DCiController.GetJobPreprocessError(out id, out param, strOut, maxLength, m_controllerArrayRefIndex);
                break;

            default:
                break;
        }
        // new string(strOut) uses the full buffer, so the logged text includes the nulls after the
        // copied characters.
        List<String> paramPassed = new List<String>() { string.Format("{0}", id), string.Format("{0}", param), string.Format("{0}", new string(strOut)), string.Format("{0}", maxLength)};
        WriteLogFileSync("GetJobPreprocessError", paramPassed, string.Format("{0}", retVal));
        gchPath.Free();
        return Convert.ToBoolean(retVal);
    }

    /// <summary>
    /// id and state decode through GetSequenceStringByID and GetSequenceStateString; for example id
    /// 2 with state 1 reads SpindleRunIn, Running.
    /// </summary>
    public bool GetCurrentSequence(ref uint id, ref uint state)
    {
        byte retVal = 0;
        switch (m_controllerType)
        {
            case MachineTypeEnum.DWX52D:
                retVal = IDWX52DController.GetCurrentSequence(out id, out state, m_controllerArrayRefIndex);
                break;

            case MachineTypeEnum.DWX52DC:
                retVal = IDWX52DCController.GetCurrentSequence(out id, out state, m_controllerArrayRefIndex);
                break;

            case MachineTypeEnum.DWX52DCi:
                retVal = IDWX52DCiController.GetCurrentSequence(out id, out state, m_controllerArrayRefIndex);
                break;

            default:
                break;
        }
        List<String> paramPassed = new List<String>() { string.Format("{0}", id), string.Format("{0}", state) };
        WriteLogFileSync("GetCurrentSequence", paramPassed, string.Format("{0}", retVal));
        return Convert.ToBoolean(retVal);
    }
    /// <summary>
    /// Requests cancellation of the current sequence for the stored controller.
    /// GetSequenceStateString lists Canceling (2) and Aborting (3) as separate states, matching
    /// this method and AbortCurrentSequence.
    /// </summary>
    public bool CancelCurrentSequence()
    {
        byte retVal = 0;
        switch (m_controllerType)
        {
            case MachineTypeEnum.DWX52D:
                retVal = IDWX52DController.CancelCurrentSequence(m_controllerArrayRefIndex);
                break;

            case MachineTypeEnum.DWX52DC:
                retVal = IDWX52DCController.CancelCurrentSequence(m_controllerArrayRefIndex);
                break;

            case MachineTypeEnum.DWX52DCi:
                retVal = IDWX52DCiController.CancelCurrentSequence(m_controllerArrayRefIndex);
                break;

            default:
                break;
        }
        WriteLogFileSync("CancelCurrentSequence", null, string.Format("{0}", retVal));
        return Convert.ToBoolean(retVal);
    }
    /// <summary>
    /// Same shape as CancelCurrentSequence but calls the library's abort entry; the bool reflects
    /// only the byte result.
    /// </summary>
    public bool AbortCurrentSequence()
    {
        byte retVal = 0;
        switch (m_controllerType)
        {
            case MachineTypeEnum.DWX52D:
                retVal = IDWX52DController.AbortCurrentSequence(m_controllerArrayRefIndex);
                break;

            case MachineTypeEnum.DWX52DC:
                retVal = IDWX52DCController.AbortCurrentSequence(m_controllerArrayRefIndex);
                break;

            case MachineTypeEnum.DWX52DCi:
                retVal = IDWX52DCiController.AbortCurrentSequence(m_controllerArrayRefIndex);
                break;

            default:
                break;
        }
        WriteLogFileSync("AbortCurrentSequence", null, string.Format("{0}", retVal));
        return Convert.ToBoolean(retVal);
    }

    /// <summary>
    /// optionList is forwarded unchanged, so it may combine MachineAutomaticCorrectionOption flags:
    /// 0x02 | 0x04 = 6 sets both the CLEAR_FIRST and DETAIL_PROCESS_LOG bits. Progress and outcome
    /// are read back through GetAutomaticCorrectionRemainingTime and
    /// GetLastAutomaticCorrectionResult.
    /// </summary>
    public bool BeginAutomaticCorrection(uint optionList)
    {
        byte retVal = 0;
        switch (m_controllerType)
        {
            case MachineTypeEnum.DWX52D:
                retVal = IDWX52DController.BeginAutomaticCorrection(optionList, m_controllerArrayRefIndex);
                break;

            case MachineTypeEnum.DWX52DC:
                retVal = IDWX52DCController.BeginAutomaticCorrection(optionList, m_controllerArrayRefIndex);
                break;

            case MachineTypeEnum.DWX52DCi:
                retVal = IDWX52DCiController.BeginAutomaticCorrection(optionList, m_controllerArrayRefIndex);
                break;

            default:
                break;
        }
        List<String> paramPassed = new List<String>() { string.Format("{0}", optionList) };
        WriteLogFileSync("BeginAutomaticCorrection", paramPassed, string.Format("{0}", retVal));
        return Convert.ToBoolean(retVal);
    }
    /// <summary>
    /// sec receives the remaining time reported by the library; for UNKNOWN it keeps the caller's
    /// value and false is returned.
    /// </summary>
    public bool GetAutomaticCorrectionRemainingTime(ref uint sec)
    {
        byte retVal = 0;
        switch (m_controllerType)
        {
            case MachineTypeEnum.DWX52D:
                retVal = IDWX52DController.GetAutomaticCorrectionRemainingTime(out sec, m_controllerArrayRefIndex);
                break;

            case MachineTypeEnum.DWX52DC:
                retVal = IDWX52DCController.GetAutomaticCorrectionRemainingTime(out sec, m_controllerArrayRefIndex);
                break;

            case MachineTypeEnum.DWX52DCi:
                retVal = IDWX52DCiController.GetAutomaticCorrectionRemainingTime(out sec, m_controllerArrayRefIndex);
                break;

            default:
                break;
        }
        List<String> paramPassed = new List<String>() { string.Format("{0}", sec) };
        WriteLogFileSync("GetAutomaticCorrectionRemainingTime", paramPassed, string.Format("{0}", retVal));
        return Convert.ToBoolean(retVal);
    }
    /// <summary>
    /// result receives a sequence result code that GetSequenceResultString decodes, for example 1
    /// as "Success" and 3 as "Canceled".
    /// </summary>
    public bool GetLastAutomaticCorrectionResult(ref uint result)
    {
        byte retVal = 0;
        switch (m_controllerType)
        {
            case MachineTypeEnum.DWX52D:
                retVal = IDWX52DController.GetLastAutomaticCorrectionResult(out result, m_controllerArrayRefIndex);
                break;

            case MachineTypeEnum.DWX52DC:
                retVal = IDWX52DCController.GetLastAutomaticCorrectionResult(out result, m_controllerArrayRefIndex);
                break;

            case MachineTypeEnum.DWX52DCi:
                retVal = IDWX52DCiController.GetLastAutomaticCorrectionResult(out result, m_controllerArrayRefIndex);
                break;

            default:
                break;
        }
        List<String> paramPassed = new List<String>() { string.Format("{0}", result) };
        WriteLogFileSync("GetLastAutomaticCorrectionResult", paramPassed, string.Format("{0}", retVal));
        return Convert.ToBoolean(retVal);
    }
    /// <summary>
    /// Starts the spindle run-in on the stored controller; GetSpindleRunInStep,
    /// GetSpindleRunInRemainingTime and GetLastSpindleRunInResult read its progress and outcome.
    /// </summary>
    public bool BeginSpindleRunIn()
    {
        byte retVal = 0;
        switch (m_controllerType)
        {
            case MachineTypeEnum.DWX52D:
                retVal = IDWX52DController.BeginSpindleRunIn(m_controllerArrayRefIndex);
                break;

            case MachineTypeEnum.DWX52DC:
                retVal = IDWX52DCController.BeginSpindleRunIn(m_controllerArrayRefIndex);
                break;

            case MachineTypeEnum.DWX52DCi:
                retVal = IDWX52DCiController.BeginSpindleRunIn(m_controllerArrayRefIndex);
                break;

            default:
                break;
        }
        WriteLogFileSync("BeginSpindleRunIn", null, string.Format("{0}", retVal));
        return Convert.ToBoolean(retVal);
    }
    /// <summary>
    /// Returns step and maxstep together in one call, both logged after it; for UNKNOWN both keep
    /// the caller's values.
    /// </summary>
    public bool GetSpindleRunInStep(ref uint step, ref uint maxstep)
    {
        byte retVal = 0;
        switch (m_controllerType)
        {
            case MachineTypeEnum.DWX52D:
                retVal = IDWX52DController.GetSpindleRunInStep(out step, out maxstep, m_controllerArrayRefIndex);
                break;

            case MachineTypeEnum.DWX52DC:
                retVal = IDWX52DCController.GetSpindleRunInStep(out step, out maxstep, m_controllerArrayRefIndex);
                break;

            case MachineTypeEnum.DWX52DCi:
                retVal = IDWX52DCiController.GetSpindleRunInStep(out step, out maxstep, m_controllerArrayRefIndex);
                break;

            default:
                break;
        }
        List<String> paramPassed = new List<String>() { string.Format("{0}", step), string.Format("{0}", maxstep) };
        WriteLogFileSync("GetSpindleRunInStep", paramPassed, string.Format("{0}", retVal));
        return Convert.ToBoolean(retVal);
    }
    /// <summary>
    /// sec receives the remaining run-in time reported by the library; the bool reports only
    /// whether the call's byte was nonzero.
    /// </summary>
    public bool GetSpindleRunInRemainingTime(ref uint sec)
    {
        byte retVal = 0;
        switch (m_controllerType)
        {
            case MachineTypeEnum.DWX52D:
                retVal = IDWX52DController.GetSpindleRunInRemainingTime(out sec, m_controllerArrayRefIndex);
                break;

            case MachineTypeEnum.DWX52DC:
                retVal = IDWX52DCController.GetSpindleRunInRemainingTime(out sec, m_controllerArrayRefIndex);
                break;

            case MachineTypeEnum.DWX52DCi:
                retVal = IDWX52DCiController.GetSpindleRunInRemainingTime(out sec, m_controllerArrayRefIndex);
                break;

            default:
                break;
        }
        List<String> paramPassed = new List<String>() { string.Format("{0}", sec) };
        WriteLogFileSync("GetSpindleRunInRemainingTime", paramPassed, string.Format("{0}", retVal));
        return Convert.ToBoolean(retVal);
    }
    /// <summary>
    /// result receives a code decodable with GetSequenceResultString; the numbers from 100 on mean
    /// different things per model there.
    /// </summary>
    public bool GetLastSpindleRunInResult(ref uint result)
    {
        byte retVal = 0;
        switch (m_controllerType)
        {
            case MachineTypeEnum.DWX52D:
                retVal = IDWX52DController.GetLastSpindleRunInResult(out result, m_controllerArrayRefIndex);
                break;

            case MachineTypeEnum.DWX52DC:
                retVal = IDWX52DCController.GetLastSpindleRunInResult(out result, m_controllerArrayRefIndex);
                break;

            case MachineTypeEnum.DWX52DCi:
                retVal = IDWX52DCiController.GetLastSpindleRunInResult(out result, m_controllerArrayRefIndex);
                break;

            default:
                break;
        }
        List<String> paramPassed = new List<String>() { string.Format("{0}", result) };
        WriteLogFileSync("GetLastSpindleRunInResult", paramPassed, string.Format("{0}", retVal));
        return Convert.ToBoolean(retVal);
    }
    /// <summary>
    /// Starts the move to the spindle replacement position; the outcome is read with
    /// GetLastMoveToSpindleReplacementPositionResult.
    /// </summary>
    public bool BeginMoveToSpindleReplacementPosition()
    {
        byte retVal = 0;
        switch (m_controllerType)
        {
            case MachineTypeEnum.DWX52D:
                retVal = IDWX52DController.BeginMoveToSpindleReplacementPosition(m_controllerArrayRefIndex);
                break;

            case MachineTypeEnum.DWX52DC:
                retVal = IDWX52DCController.BeginMoveToSpindleReplacementPosition(m_controllerArrayRefIndex);
                break;

            case MachineTypeEnum.DWX52DCi:
                retVal = IDWX52DCiController.BeginMoveToSpindleReplacementPosition(m_controllerArrayRefIndex);
                break;

            default:
                break;
        }
        WriteLogFileSync("BeginMoveToSpindleReplacementPosition", null, string.Format("{0}", retVal));
        return Convert.ToBoolean(retVal);
    }
    /// <summary>
    /// result receives the last outcome code of the move started by
    /// BeginMoveToSpindleReplacementPosition; for UNKNOWN it keeps the caller's value.
    /// </summary>
    public bool GetLastMoveToSpindleReplacementPositionResult(ref uint result)
    {
        byte retVal = 0;
        switch (m_controllerType)
        {
            case MachineTypeEnum.DWX52D:
                retVal = IDWX52DController.GetLastMoveToSpindleReplacementPositionResult(out result, m_controllerArrayRefIndex);
                break;

            case MachineTypeEnum.DWX52DC:
                retVal = IDWX52DCController.GetLastMoveToSpindleReplacementPositionResult(out result, m_controllerArrayRefIndex);
                break;

            case MachineTypeEnum.DWX52DCi:
                retVal = IDWX52DCiController.GetLastMoveToSpindleReplacementPositionResult(out result, m_controllerArrayRefIndex);
                break;

            default:
                break;
        }
        List<String> paramPassed = new List<String>() { string.Format("{0}", result) };
        WriteLogFileSync("GetLastMoveToSpindleReplacementPositionResult", paramPassed, string.Format("{0}", retVal));
        return Convert.ToBoolean(retVal);
    }
    /// <summary>
    /// stockerList is forwarded and logged unchanged; how its bits select stockers is left to the
    /// library.
    /// </summary>
    public bool BeginToolChangeTest(uint stockerList)
    {
        byte retVal = 0;
        switch (m_controllerType)
        {
            case MachineTypeEnum.DWX52D:
                retVal = IDWX52DController.BeginToolChangeTest(stockerList, m_controllerArrayRefIndex);
                break;

            case MachineTypeEnum.DWX52DC:
                retVal = IDWX52DCController.BeginToolChangeTest(stockerList, m_controllerArrayRefIndex);
                break;

            case MachineTypeEnum.DWX52DCi:
                retVal = IDWX52DCiController.BeginToolChangeTest(stockerList, m_controllerArrayRefIndex);
                break;

            default:
                break;
        }
        List<String> paramPassed = new List<String>() { string.Format("{0}", stockerList) };
        WriteLogFileSync("BeginToolChangeTest", paramPassed, string.Format("{0}", retVal));
        return Convert.ToBoolean(retVal);
    }
    /// <summary>
    /// result receives the outcome code of the last tool change test, decodable with
    /// GetSequenceResultString.
    /// </summary>
    public bool GetLastToolChangeTestResult(ref uint result)
    {
        byte retVal = 0;
        switch (m_controllerType)
        {
            case MachineTypeEnum.DWX52D:
                retVal = IDWX52DController.GetLastToolChangeTestResult(out result, m_controllerArrayRefIndex);
                break;

            case MachineTypeEnum.DWX52DC:
                retVal = IDWX52DCController.GetLastToolChangeTestResult(out result, m_controllerArrayRefIndex);
                break;

            case MachineTypeEnum.DWX52DCi:
                retVal = IDWX52DCiController.GetLastToolChangeTestResult(out result, m_controllerArrayRefIndex);
                break;

            default:
                break;
        }
        List<String> paramPassed = new List<String>() { string.Format("{0}", result) };
        WriteLogFileSync("GetLastToolChangeTestResult", paramPassed, string.Format("{0}", retVal));
        return Convert.ToBoolean(retVal);
    }
    /// <summary>
    /// Starts opening the collet on the stored controller; GetLastOpenColletResult reads the
    /// outcome.
    /// </summary>
    public bool BeginOpenCollet()
    {
        byte retVal = 0;
        switch (m_controllerType)
        {
            case MachineTypeEnum.DWX52D:
                retVal = IDWX52DController.BeginOpenCollet(m_controllerArrayRefIndex);
                break;

            case MachineTypeEnum.DWX52DC:
                retVal = IDWX52DCController.BeginOpenCollet(m_controllerArrayRefIndex);
                break;

            case MachineTypeEnum.DWX52DCi:
                retVal = IDWX52DCiController.BeginOpenCollet(m_controllerArrayRefIndex);
                break;

            default:
                break;
        }
        WriteLogFileSync("BeginOpenCollet", null, string.Format("{0}", retVal));
        return Convert.ToBoolean(retVal);
    }
    /// <summary>
    /// result receives the outcome code of the last open-collet sequence; for UNKNOWN it keeps the
    /// caller's value and false is returned.
    /// </summary>
    public bool GetLastOpenColletResult(ref uint result)
    {
        byte retVal = 0;
        switch (m_controllerType)
        {
            case MachineTypeEnum.DWX52D:
                retVal = IDWX52DController.GetLastOpenColletResult(out result, m_controllerArrayRefIndex);
                break;

            case MachineTypeEnum.DWX52DC:
                retVal = IDWX52DCController.GetLastOpenColletResult(out result, m_controllerArrayRefIndex);
                break;

            case MachineTypeEnum.DWX52DCi:
                retVal = IDWX52DCiController.GetLastOpenColletResult(out result, m_controllerArrayRefIndex);
                break;

            default:
                break;
        }
        List<String> paramPassed = new List<String>() { string.Format("{0}", result) };
        WriteLogFileSync("GetLastOpenColletResult", paramPassed, string.Format("{0}", retVal));
        return Convert.ToBoolean(retVal);
    }
    /// <summary>
    /// Starts closing the collet; paired with GetLastCloseColletResult in the same way as the
    /// open-collet methods.
    /// </summary>
    public bool BeginCloseCollet()
    {
        byte retVal = 0;
        switch (m_controllerType)
        {
            case MachineTypeEnum.DWX52D:
                retVal = IDWX52DController.BeginCloseCollet(m_controllerArrayRefIndex);
                break;

            case MachineTypeEnum.DWX52DC:
                retVal = IDWX52DCController.BeginCloseCollet(m_controllerArrayRefIndex);
                break;

            case MachineTypeEnum.DWX52DCi:
                retVal = IDWX52DCiController.BeginCloseCollet(m_controllerArrayRefIndex);
                break;

            default:
                break;
        }
        WriteLogFileSync("BeginCloseCollet", null, string.Format("{0}", retVal));
        return Convert.ToBoolean(retVal);
    }
    /// <summary>
    /// result receives the outcome code of the last close-collet sequence, decodable with
    /// GetSequenceResultString.
    /// </summary>
    public bool GetLastCloseColletResult(ref uint result)
    {
        byte retVal = 0;
        switch (m_controllerType)
        {
            case MachineTypeEnum.DWX52D:
                retVal = IDWX52DController.GetLastCloseColletResult(out result, m_controllerArrayRefIndex);
                break;

            case MachineTypeEnum.DWX52DC:
                retVal = IDWX52DCController.GetLastCloseColletResult(out result, m_controllerArrayRefIndex);
                break;

            case MachineTypeEnum.DWX52DCi:
                retVal = IDWX52DCiController.GetLastCloseColletResult(out result, m_controllerArrayRefIndex);
                break;

            default:
                break;
        }
        List<String> paramPassed = new List<String>() { string.Format("{0}", result) };
        WriteLogFileSync("GetLastCloseColletResult", paramPassed, string.Format("{0}", retVal));
        return Convert.ToBoolean(retVal);
    }
    /// <summary>
    /// posID is forwarded and logged unchanged; its valid values are decided by the library.
    /// </summary>
    public bool BeginMoveToCleaningPosition(uint posID)
    {
        byte retVal = 0;
        switch (m_controllerType)
        {
            case MachineTypeEnum.DWX52D:
                retVal = IDWX52DController.BeginMoveToCleaningPosition(posID, m_controllerArrayRefIndex);
                break;

            case MachineTypeEnum.DWX52DC:
                retVal = IDWX52DCController.BeginMoveToCleaningPosition(posID, m_controllerArrayRefIndex);
                break;

            case MachineTypeEnum.DWX52DCi:
                retVal = IDWX52DCiController.BeginMoveToCleaningPosition(posID, m_controllerArrayRefIndex);
                break;

            default:
                break;
        }
        List<String> paramPassed = new List<String>() { string.Format("{0}", posID) };
        WriteLogFileSync("BeginMoveToCleaningPosition", paramPassed, string.Format("{0}", retVal));
        return Convert.ToBoolean(retVal);
    }
    /// <summary>
    /// result receives the outcome code of the last move to a cleaning position.
    /// </summary>
    public bool GetLastMoveToCleaningPositionResult(ref uint result)
    {
        byte retVal = 0;
        switch (m_controllerType)
        {
            case MachineTypeEnum.DWX52D:
                retVal = IDWX52DController.GetLastMoveToCleaningPositionResult(out result, m_controllerArrayRefIndex);
                break;

            case MachineTypeEnum.DWX52DC:
                retVal = IDWX52DCController.GetLastMoveToCleaningPositionResult(out result, m_controllerArrayRefIndex);
                break;

            case MachineTypeEnum.DWX52DCi:
                retVal = IDWX52DCiController.GetLastMoveToCleaningPositionResult(out result, m_controllerArrayRefIndex);
                break;

            default:
                break;
        }
        List<String> paramPassed = new List<String>() { string.Format("{0}", result) };
        WriteLogFileSync("GetLastMoveToCleaningPositionResult", paramPassed, string.Format("{0}", retVal));
        return Convert.ToBoolean(retVal);
    }
    /// <summary>
    /// Starts the emergency tool release; GetEmergencyToolReleaseStep reports its progress and
    /// GetLastEmergencyToolReleaseResult its outcome.
    /// </summary>
    public bool BeginEmergencyToolRelease()
    {
        byte retVal = 0;
        switch (m_controllerType)
        {
            case MachineTypeEnum.DWX52D:
                retVal = IDWX52DController.BeginEmergencyToolRelease(m_controllerArrayRefIndex);
                break;

            case MachineTypeEnum.DWX52DC:
                retVal = IDWX52DCController.BeginEmergencyToolRelease(m_controllerArrayRefIndex);
                break;

            case MachineTypeEnum.DWX52DCi:
                retVal = IDWX52DCiController.BeginEmergencyToolRelease(m_controllerArrayRefIndex);
                break;

            default:
                break;
        }
        WriteLogFileSync("BeginEmergencyToolRelease", null, string.Format("{0}", retVal));
        return Convert.ToBoolean(retVal);
    }
    /// <summary>
    /// step receives the current step of the emergency tool release; for UNKNOWN it keeps the
    /// caller's value.
    /// </summary>
    public bool GetEmergencyToolReleaseStep(ref uint step)
    {
        byte retVal = 0;
        switch (m_controllerType)
        {
            case MachineTypeEnum.DWX52D:
                retVal = IDWX52DController.GetEmergencyToolReleaseStep(out step, m_controllerArrayRefIndex);
                break;

            case MachineTypeEnum.DWX52DC:
                retVal = IDWX52DCController.GetEmergencyToolReleaseStep(out step, m_controllerArrayRefIndex);
                break;

            case MachineTypeEnum.DWX52DCi:
                retVal = IDWX52DCiController.GetEmergencyToolReleaseStep(out step, m_controllerArrayRefIndex);
                break;

            default:
                break;
        }
        List<String> paramPassed = new List<String>() { string.Format("{0}", step) };
        WriteLogFileSync("GetEmergencyToolReleaseStep", paramPassed, string.Format("{0}", retVal));
        return Convert.ToBoolean(retVal);
    }
    /// <summary>
    /// result receives the outcome code of the last emergency tool release, decodable with
    /// GetSequenceResultString.
    /// </summary>
    public bool GetLastEmergencyToolReleaseResult(ref uint result)
    {
        byte retVal = 0;
        switch (m_controllerType)
        {
            case MachineTypeEnum.DWX52D:
                retVal = IDWX52DController.GetLastEmergencyToolReleaseResult(out result, m_controllerArrayRefIndex);
                break;

            case MachineTypeEnum.DWX52DC:
                retVal = IDWX52DCController.GetLastEmergencyToolReleaseResult(out result, m_controllerArrayRefIndex);
                break;

            case MachineTypeEnum.DWX52DCi:
                retVal = IDWX52DCiController.GetLastEmergencyToolReleaseResult(out result, m_controllerArrayRefIndex);
                break;

            default:
                break;
        }
        List<String> paramPassed = new List<String>() { string.Format("{0}", result) };
        WriteLogFileSync("GetLastEmergencyToolReleaseResult", paramPassed, string.Format("{0}", retVal));
        return Convert.ToBoolean(retVal);
    }
    /// <summary>
    /// Starts the move-to-view sequence; GetLastMoveToViewResult reads the outcome.
    /// </summary>
    public bool BeginMoveToView()
    {
        byte retVal = 0;
        switch (m_controllerType)
        {
            case MachineTypeEnum.DWX52D:
                retVal = IDWX52DController.BeginMoveToView(m_controllerArrayRefIndex);
                break;

            case MachineTypeEnum.DWX52DC:
                retVal = IDWX52DCController.BeginMoveToView(m_controllerArrayRefIndex);
                break;

            case MachineTypeEnum.DWX52DCi:
                retVal = IDWX52DCiController.BeginMoveToView(m_controllerArrayRefIndex);
                break;

            default:
                break;
        }
        WriteLogFileSync("BeginMoveToView", null, string.Format("{0}", retVal));
        return Convert.ToBoolean(retVal);
    }
    /// <summary>
    /// result receives the outcome code of the last move-to-view sequence; for UNKNOWN it keeps the
    /// caller's value and false is returned.
    /// </summary>
    public bool GetLastMoveToViewResult(ref uint result)
    {
        byte retVal = 0;
        switch (m_controllerType)
        {
            case MachineTypeEnum.DWX52D:
                retVal = IDWX52DController.GetLastMoveToViewResult(out result, m_controllerArrayRefIndex);
                break;

            case MachineTypeEnum.DWX52DC:
                retVal = IDWX52DCController.GetLastMoveToViewResult(out result, m_controllerArrayRefIndex);
                break;

            case MachineTypeEnum.DWX52DCi:
                retVal = IDWX52DCiController.GetLastMoveToViewResult(out result, m_controllerArrayRefIndex);
                break;

            default:
                break;
        }
        List<String> paramPassed = new List<String>() { string.Format("{0}", result) };
        WriteLogFileSync("GetLastMoveToViewResult", paramPassed, string.Format("{0}", retVal));
        return Convert.ToBoolean(retVal);
    }
    /// <summary>
    /// bRequired receives the library's answer; the returned bool only says whether the call's byte
    /// was nonzero, so a caller must check both.
    /// </summary>
    public bool GetSpindleRunInRequirement(ref bool bRequired)
    {
        byte retVal = 0;
        switch (m_controllerType)
        {
            case MachineTypeEnum.DWX52D:
                retVal = IDWX52DController.GetSpindleRunInRequirement(out bRequired, m_controllerArrayRefIndex);
                break;

            case MachineTypeEnum.DWX52DC:
                retVal = IDWX52DCController.GetSpindleRunInRequirement(out bRequired, m_controllerArrayRefIndex);
                break;

            case MachineTypeEnum.DWX52DCi:
                retVal = IDWX52DCiController.GetSpindleRunInRequirement(out bRequired, m_controllerArrayRefIndex);
                break;

            default:
                break;
        }
        List<String> paramPassed = new List<String>() { string.Format("{0}", bRequired) };
        WriteLogFileSync("GetSpindleRunInRequirement", paramPassed, string.Format("{0}", retVal));
        return Convert.ToBoolean(retVal);
    }
    /// <summary>
    /// bOn is forwarded and logged as True or False; the bool return reflects the library's byte,
    /// not the collector's resulting state, which GetDustCollectorState reads.
    /// </summary>
    public bool TurnOnDustCollector(bool bOn)
    {
        byte retVal = 0;
        switch (m_controllerType)
        {
            case MachineTypeEnum.DWX52D:
                retVal = IDWX52DController.TurnOnDustCollector(bOn, m_controllerArrayRefIndex);
                break;

            case MachineTypeEnum.DWX52DC:
                retVal = IDWX52DCController.TurnOnDustCollector(bOn, m_controllerArrayRefIndex);
                break;

            case MachineTypeEnum.DWX52DCi:
                retVal = IDWX52DCiController.TurnOnDustCollector(bOn, m_controllerArrayRefIndex);
                break;

            default:
                break;
        }
        List<String> paramPassed = new List<String>() { string.Format("{0}", bOn) };
        WriteLogFileSync("TurnOnDustCollector", paramPassed, string.Format("{0}", retVal));
        return Convert.ToBoolean(retVal);
    }
    /// <summary>
    /// bOn receives the collector state from the library; for UNKNOWN it keeps the caller's value.
    /// </summary>
    public bool GetDustCollectorState(ref bool bOn)
    {
        byte retVal = 0;
        switch (m_controllerType)
        {
            case MachineTypeEnum.DWX52D:
                retVal = IDWX52DController.GetDustCollectorState(out bOn, m_controllerArrayRefIndex);
                break;

            case MachineTypeEnum.DWX52DC:
                retVal = IDWX52DCController.GetDustCollectorState(out bOn, m_controllerArrayRefIndex);
                break;

            case MachineTypeEnum.DWX52DCi:
                retVal = IDWX52DCiController.GetDustCollectorState(out bOn, m_controllerArrayRefIndex);
                break;

            default:
                break;
        }
        List<String> paramPassed = new List<String>() { string.Format("{0}", bOn) };
        WriteLogFileSync("GetDustCollectorState", paramPassed, string.Format("{0}", retVal));
        return Convert.ToBoolean(retVal);
    }
    /// <summary>
    /// Sends a tool name for a tool type as a character array built from name, then logs the type
    /// number and the name. No length check is made here; GetGenericEnum reports
    /// TOOL_NAME_MAX_LENGTH as 21 for all three models. A null name throws NullReferenceException
    /// at ToCharArray.
    /// </summary>
    public bool SetToolName(uint typeNumber, string name)
    {
        byte retVal = 0;
        int maxLength = 256;
        char[] nameData = new char[maxLength];
        GCHandle gchName = GCHandle.Alloc(nameData, GCHandleType.Pinned);
        nameData = name.ToCharArray();
        switch (m_controllerType)
        {
            case MachineTypeEnum.DWX52D:
                retVal = IDWX52DController.SetToolName(typeNumber, nameData, m_controllerArrayRefIndex);
                break;

            case MachineTypeEnum.DWX52DC:
                retVal = IDWX52DCController.SetToolName(typeNumber, nameData, m_controllerArrayRefIndex);
                break;

            case MachineTypeEnum.DWX52DCi:
                retVal = IDWX52DCiController.SetToolName(typeNumber, nameData, m_controllerArrayRefIndex);
                break;

            default:
                break;
        }
        gchName.Free();
        List<String> paramPassed = new List<String>() { string.Format("{0}", typeNumber), string.Format("{0}", new string(nameData)) };
        WriteLogFileSync("SetToolName", paramPassed, string.Format("{0}", retVal));        
        return Convert.ToBoolean(retVal);
    }

    /// <summary>
    /// Reads the name of a tool type into a 256-character buffer and keeps the first retVal
    /// characters, as GetMachineName does; UNKNOWN type returns "NOT_SET". The log shows the full
    /// buffer as a parameter and the trimmed name as the result.
    /// </summary>
    public string GetToolName(uint typeNumber)
    {
        uint maxLength = 256;
        uint retVal = 0;
        string result = "NOT_SET";
        char[] nameData = new char[maxLength];
        GCHandle gchName = GCHandle.Alloc(nameData, GCHandleType.Pinned);
        switch (m_controllerType)
        {
            case MachineTypeEnum.DWX52D:
                retVal = IDWX52DController.GetToolName(typeNumber, nameData, maxLength, m_controllerArrayRefIndex);
                result = new string(nameData, 0, System.Convert.ToInt32(retVal));
                break;

            case MachineTypeEnum.DWX52DC:
                retVal = IDWX52DCController.GetToolName(typeNumber, nameData, maxLength, m_controllerArrayRefIndex);
                result = new string(nameData, 0, System.Convert.ToInt32(retVal));
                break;

            case MachineTypeEnum.DWX52DCi:
                retVal = IDWX52DCiController.GetToolName(typeNumber, nameData, maxLength, m_controllerArrayRefIndex);
                result = new string(nameData, 0, System.Convert.ToInt32(retVal));
                break;

            default:
                break;
        }
        gchName.Free();
        List<String> paramPassed = new List<String>() { string.Format("{0}", typeNumber), string.Format("{0}", new string(nameData)), string.Format("{0}", maxLength) };
        WriteLogFileSync("GetToolName", paramPassed, string.Format("{0}", result));
        return result;
    }

    /// <summary>
    /// Sends a tool type's life time and its workTime array. The count passed with the array is the
    /// SAME_TOOL_TYPE_SIZE constant of the class being called, converted with Convert.ToUInt32;
    /// GetGenericEnum gives 3 for SAME_TOOL_TYPE_SIZE on all three models.
    /// </summary>
    public bool SetToolWorkTime(uint typeNumber, int lifeTime, int[] workTime)
    {
        byte retVal = 0;
        switch (m_controllerType)
        {
            case MachineTypeEnum.DWX52D:
                retVal = IDWX52DController.SetToolWorkTime(typeNumber, lifeTime, workTime, Convert.ToUInt32(IDWX52DController.GENERIC.SAME_TOOL_TYPE_SIZE), m_controllerArrayRefIndex);
                break;

            case MachineTypeEnum.DWX52DC:
                retVal = IDWX52DCController.SetToolWorkTime(typeNumber, lifeTime, workTime, Convert.ToUInt32(IDWX52DCController.GENERIC.SAME_TOOL_TYPE_SIZE), m_controllerArrayRefIndex);
                break;

            case MachineTypeEnum.DWX52DCi:
                retVal = IDWX52DCiController.SetToolWorkTime(typeNumber, lifeTime, workTime, Convert.ToUInt32(IDWX52DCiController.GENERIC.SAME_TOOL_TYPE_SIZE), m_controllerArrayRefIndex);
                break;

            default:
                break;
        }
        // The logged size always comes from IDWX52DController.GENERIC, whichever model was called.
        List<String> paramPassed = new List<String>() { string.Format("{0}", typeNumber), string.Format("{0}", lifeTime), string.Format("{0}", workTime), string.Format("{0}", IDWX52DController.GENERIC.SAME_TOOL_TYPE_SIZE)};
        WriteLogFileSync("SetToolWorkTime", paramPassed, string.Format("{0}", retVal));
        return Convert.ToBoolean(retVal);
    }

    /// <summary>
    /// lifeTime is passed as out and receives the library's value; workTime is handed over as
    /// given, with the called class's GENERIC.SAME_TOOL_TYPE_SIZE as its count. For UNKNOWN
    /// lifeTime keeps the caller's value and false is returned.
    /// </summary>
    public bool GetToolWorkTime(uint typeNumber, ref int lifeTime, int[] workTime, uint sameTypeSize)
    {
        byte retVal = 0;
        switch (m_controllerType)
        {
            case MachineTypeEnum.DWX52D:
                retVal = IDWX52DController.GetToolWorkTime(typeNumber, out lifeTime, workTime, Convert.ToUInt32(IDWX52DController.GENERIC.SAME_TOOL_TYPE_SIZE), m_controllerArrayRefIndex);
                break;

            case MachineTypeEnum.DWX52DC:
                retVal = IDWX52DCController.GetToolWorkTime(typeNumber, out lifeTime, workTime, Convert.ToUInt32(IDWX52DCController.GENERIC.SAME_TOOL_TYPE_SIZE), m_controllerArrayRefIndex);
                break;

            case MachineTypeEnum.DWX52DCi:
                retVal = IDWX52DCiController.GetToolWorkTime(typeNumber, out lifeTime, workTime, Convert.ToUInt32(IDWX52DCiController.GENERIC.SAME_TOOL_TYPE_SIZE), m_controllerArrayRefIndex);
                break;

            default:
                break;
        }
        List<String> paramPassed = new List<String>() { string.Format("{0}", typeNumber), string.Format("{0}", lifeTime), string.Format("{0}", workTime), string.Format("{0}", IDWX52DController.GENERIC.SAME_TOOL_TYPE_SIZE)};
        WriteLogFileSync("GetToolWorkTime", paramPassed, string.Format("{0}", retVal));
        return Convert.ToBoolean(retVal);
    }

    /// <summary>
    /// ppbOver goes to the library by ref, so the library can replace the pointer; typeSize and
    /// sameTypeSize are forwarded unchanged, and the pointer is logged as its numeric value after
    /// the call.
    /// </summary>
    public bool GetOverToolLifeTime(ref IntPtr ppbOver, uint typeSize, uint sameTypeSize)
    {
        byte retVal = 0;
        switch (m_controllerType)
        {
            case MachineTypeEnum.DWX52D:
                retVal = IDWX52DController.GetOverToolLifeTime(ref ppbOver, typeSize, sameTypeSize, m_controllerArrayRefIndex);
                break;

            case MachineTypeEnum.DWX52DC:
                retVal = IDWX52DCController.GetOverToolLifeTime(ref ppbOver, typeSize, sameTypeSize, m_controllerArrayRefIndex);
                break;

            case MachineTypeEnum.DWX52DCi:
                retVal = IDWX52DCiController.GetOverToolLifeTime(ref ppbOver, typeSize, sameTypeSize, m_controllerArrayRefIndex);
                break;

            default:
                break;
        }
        List<String> paramPassed = new List<String>() { string.Format("{0}", ppbOver), string.Format("{0}", typeSize), string.Format("{0}", sameTypeSize)};
        WriteLogFileSync("GetOverToolLifeTime", paramPassed, string.Format("{0}", retVal));
        return Convert.ToBoolean(retVal);
    }

    /// <summary>
    /// Same shape as GetOverToolLifeTime: ppbNear may be replaced by the library, and the sizes are
    /// forwarded unchanged.
    /// </summary>
    public bool GetNearToolLifeTime(ref IntPtr ppbNear, uint typeSize, uint sameTypeSize)
    {
        byte retVal = 0;
        switch (m_controllerType)
        {
            case MachineTypeEnum.DWX52D:
                retVal = IDWX52DController.GetNearToolLifeTime(ref ppbNear, typeSize, sameTypeSize, m_controllerArrayRefIndex);
                break;

            case MachineTypeEnum.DWX52DC:
                retVal = IDWX52DCController.GetNearToolLifeTime(ref ppbNear, typeSize, sameTypeSize, m_controllerArrayRefIndex);
                break;

            case MachineTypeEnum.DWX52DCi:
                retVal = IDWX52DCiController.GetNearToolLifeTime(ref ppbNear, typeSize, sameTypeSize, m_controllerArrayRefIndex);
                break;

            default:
                break;
        }
        List<String> paramPassed = new List<String>() { string.Format("{0}", ppbNear), string.Format("{0}", typeSize), string.Format("{0}", sameTypeSize) };
        WriteLogFileSync("GetNearToolLifeTime", paramPassed, string.Format("{0}", retVal));
        return Convert.ToBoolean(retVal);
    }
    
    /// <summary>
    /// Records which tool type and sub-index sit in a stocker; all three numbers are forwarded and
    /// logged unchanged.
    /// </summary>
    public bool SetInsertedTool(uint stockerNumber, uint typeNumber, uint subIndex)
    {
        byte retVal = 0;
        switch (m_controllerType)
        {
            case MachineTypeEnum.DWX52D:
                retVal = IDWX52DController.SetInsertedTool(stockerNumber, typeNumber, subIndex, m_controllerArrayRefIndex);
                break;

            case MachineTypeEnum.DWX52DC:
                 retVal = IDWX52DCController.SetInsertedTool(stockerNumber, typeNumber, subIndex, m_controllerArrayRefIndex);
                break;

            case MachineTypeEnum.DWX52DCi:
                retVal = IDWX52DCiController.SetInsertedTool(stockerNumber, typeNumber, subIndex, m_controllerArrayRefIndex);
                break;

            default:
                break;
        }
        List<String> paramPassed = new List<String>() { string.Format("{0}", stockerNumber), string.Format("{0}", typeNumber), string.Format("{0}", subIndex) };
        WriteLogFileSync("SetInsertedTool", paramPassed, string.Format("{0}", retVal));
        return Convert.ToBoolean(retVal);
    }

    /// <summary>
    /// typeNumber and subIndex receive the tool recorded for stockerNumber; for UNKNOWN both keep
    /// the caller's values.
    /// </summary>
    public bool GetInsertedTool(uint stockerNumber, ref uint typeNumber, ref uint subIndex)
    {
        byte retVal = 0;
        switch (m_controllerType)
        {
            case MachineTypeEnum.DWX52D:
                retVal = IDWX52DController.GetInsertedTool(stockerNumber, out typeNumber, out subIndex, m_controllerArrayRefIndex);
                break;

            case MachineTypeEnum.DWX52DC:
                retVal = IDWX52DCController.GetInsertedTool(stockerNumber, out typeNumber, out subIndex, m_controllerArrayRefIndex);
                break;

            case MachineTypeEnum.DWX52DCi:
                retVal = IDWX52DCiController.GetInsertedTool(stockerNumber, out typeNumber, out subIndex, m_controllerArrayRefIndex);
                break;

            default:
                break;
        }
        List<String> paramPassed = new List<String>() { string.Format("{0}", stockerNumber), string.Format("{0}", typeNumber), string.Format("{0}", subIndex) };
        WriteLogFileSync("GetInsertedTool", paramPassed, string.Format("{0}", retVal));
        return Convert.ToBoolean(retVal);
    }
    
    /// <summary>
    /// Assigns a tool number to a stocker; both numbers are forwarded and logged as given.
    /// </summary>
    public bool SetStockerToolNumber(uint stockerNumber, uint toolNumber)
    {
        byte retVal = 0;
        switch (m_controllerType)
        {
            case MachineTypeEnum.DWX52D:
                retVal = IDWX52DController.SetStockerToolNumber(stockerNumber, toolNumber, m_controllerArrayRefIndex);
                break;

            case MachineTypeEnum.DWX52DC:
                retVal = IDWX52DCController.SetStockerToolNumber(stockerNumber, toolNumber, m_controllerArrayRefIndex);
                break;

            case MachineTypeEnum.DWX52DCi:
                retVal = IDWX52DCiController.SetStockerToolNumber(stockerNumber, toolNumber, m_controllerArrayRefIndex);
                break;

            default:
                break;
        }
        List<String> paramPassed = new List<String>() { string.Format("{0}", stockerNumber), string.Format("{0}", toolNumber)};
        WriteLogFileSync("SetStockerToolNumber", paramPassed, string.Format("{0}", retVal));
        return Convert.ToBoolean(retVal);
    }
    
    /// <summary>
    /// toolNumber receives the tool number recorded for stockerNumber; for UNKNOWN it keeps the
    /// caller's value and false is returned.
    /// </summary>
    public bool GetStockerToolNumber(uint stockerNumber, ref uint toolNumber)
    {
        byte retVal = 0;
        switch (m_controllerType)
        {
            case MachineTypeEnum.DWX52D:
                retVal = IDWX52DController.GetStockerToolNumber(stockerNumber, out toolNumber, m_controllerArrayRefIndex);
                break;

            case MachineTypeEnum.DWX52DC:
                retVal = IDWX52DCController.GetStockerToolNumber(stockerNumber, out toolNumber, m_controllerArrayRefIndex);
                break;

            case MachineTypeEnum.DWX52DCi:
                retVal = IDWX52DCiController.GetStockerToolNumber(stockerNumber, out toolNumber, m_controllerArrayRefIndex);
                break;

            default:
                break;
        }
        List<String> paramPassed = new List<String>() { string.Format("{0}", stockerNumber), string.Format("{0}", toolNumber) };
        WriteLogFileSync("GetStockerToolNumber", paramPassed, string.Format("{0}", retVal));
        return Convert.ToBoolean(retVal);
    }

    /// <summary>
    /// priority goes to the library by ref together with maxCount; both are logged after the call.
    /// </summary>
    public bool GetStockerToolPriority(ref uint priority, uint maxCount)
    {
        byte retVal = 0;
        switch (m_controllerType)
        {
            case MachineTypeEnum.DWX52D:
                retVal = IDWX52DController.GetStockerToolPriority(ref priority, maxCount, m_controllerArrayRefIndex);
                break;

            case MachineTypeEnum.DWX52DC:
                retVal = IDWX52DCController.GetStockerToolPriority(ref priority, maxCount, m_controllerArrayRefIndex);
                break;

            case MachineTypeEnum.DWX52DCi:
                retVal = IDWX52DCiController.GetStockerToolPriority(ref priority, maxCount, m_controllerArrayRefIndex);
                break;

            default:
                break;
        }
        List<String> paramPassed = new List<String>() { string.Format("{0}", priority), string.Format("{0}", maxCount) };
        WriteLogFileSync("GetStockerToolPriority", paramPassed, string.Format("{0}", retVal));
        return Convert.ToBoolean(retVal);
    }

    /// <summary>
    /// type is forwarded and logged unchanged; GetNCCodeDecimalPointSetting reads the stored value
    /// back.
    /// </summary>
    public bool SetNCCodeDecimalPointSetting(uint type)
    {
        byte retVal = 0;
        switch (m_controllerType)
        {
            case MachineTypeEnum.DWX52D:
                retVal = IDWX52DController.SetNCCodeDecimalPointSetting(type, m_controllerArrayRefIndex);
                break;

            case MachineTypeEnum.DWX52DC:
                retVal = IDWX52DCController.SetNCCodeDecimalPointSetting(type, m_controllerArrayRefIndex);
                break;

            case MachineTypeEnum.DWX52DCi:
                retVal = IDWX52DCiController.SetNCCodeDecimalPointSetting(type, m_controllerArrayRefIndex);
                break;

            default:
                break;
        }
        List<String> paramPassed = new List<String>() { string.Format("{0}", type) };
        WriteLogFileSync("SetNCCodeDecimalPointSetting", paramPassed, string.Format("{0}", retVal));
        return Convert.ToBoolean(retVal);
    }

    /// <summary>
    /// type receives the current decimal point setting; for UNKNOWN it keeps the caller's value.
    /// </summary>
    public bool GetNCCodeDecimalPointSetting(ref uint type)
    {
        byte retVal = 0;
        switch (m_controllerType)
        {
            case MachineTypeEnum.DWX52D:
                retVal = IDWX52DController.GetNCCodeDecimalPointSetting(out type, m_controllerArrayRefIndex);
                break;

            case MachineTypeEnum.DWX52DC:
                retVal = IDWX52DCController.GetNCCodeDecimalPointSetting(out type, m_controllerArrayRefIndex);
                break;

            case MachineTypeEnum.DWX52DCi:
                retVal = IDWX52DCiController.GetNCCodeDecimalPointSetting(out type, m_controllerArrayRefIndex);
                break;

            default:
                break;
        }
        List<String> paramPassed = new List<String>() { string.Format("{0}", type) };
        WriteLogFileSync("GetNCCodeDecimalPointSetting", paramPassed, string.Format("{0}", retVal));
        return Convert.ToBoolean(retVal);
    }

    /// <summary>
    /// percent is forwarded without range checks; whether a value is accepted shows only in the
    /// returned bool.
    /// </summary>
    public bool SetMoveOverrideSpeed(uint percent)
    {
        byte retVal = 0;
        switch (m_controllerType)
        {
            case MachineTypeEnum.DWX52D:
                retVal = IDWX52DController.SetMoveOverrideSpeed(percent, m_controllerArrayRefIndex);
                break;

            case MachineTypeEnum.DWX52DC:
                retVal = IDWX52DCController.SetMoveOverrideSpeed(percent, m_controllerArrayRefIndex);
                break;

            case MachineTypeEnum.DWX52DCi:
                retVal = IDWX52DCiController.SetMoveOverrideSpeed(percent, m_controllerArrayRefIndex);
                break;

            default:
                break;
        }
        List<String> paramPassed = new List<String>() { string.Format("{0}", percent) };
        WriteLogFileSync("SetMoveOverrideSpeed", paramPassed, string.Format("{0}", retVal));
        return Convert.ToBoolean(retVal);
    }

    /// <summary>
    /// percent receives the current move override; for UNKNOWN it keeps the caller's value and
    /// false is returned.
    /// </summary>
    public bool GetMoveOverrideSpeed(ref uint percent)
    {
        byte retVal = 0;
        switch (m_controllerType)
        {
            case MachineTypeEnum.DWX52D:
                retVal = IDWX52DController.GetMoveOverrideSpeed(out percent, m_controllerArrayRefIndex);
                break;

            case MachineTypeEnum.DWX52DC:
                retVal = IDWX52DCController.GetMoveOverrideSpeed(out percent, m_controllerArrayRefIndex);
                break;

            case MachineTypeEnum.DWX52DCi:
                retVal = IDWX52DCiController.GetMoveOverrideSpeed(out percent, m_controllerArrayRefIndex);
                break;

            default:
                break;
        }
        List<String> paramPassed = new List<String>() { string.Format("{0}", percent) };
        WriteLogFileSync("GetMoveOverrideSpeed", paramPassed, string.Format("{0}", retVal));
        return Convert.ToBoolean(retVal);
    }

    /// <summary>
    /// Same as SetMoveOverrideSpeed but for the spindle override; percent is forwarded unchecked.
    /// </summary>
    public bool SetSpindleOverrideSpeed(uint percent)
    {
        byte retVal = 0;
        switch (m_controllerType)
        {
            case MachineTypeEnum.DWX52D:
                retVal = IDWX52DController.SetSpindleOverrideSpeed(percent, m_controllerArrayRefIndex);
                break;

            case MachineTypeEnum.DWX52DC:
                retVal = IDWX52DCController.SetSpindleOverrideSpeed(percent, m_controllerArrayRefIndex);
                break;

            case MachineTypeEnum.DWX52DCi:
                retVal = IDWX52DCiController.SetSpindleOverrideSpeed(percent, m_controllerArrayRefIndex);
                break;

            default:
                break;
        }
        List<String> paramPassed = new List<String>() { string.Format("{0}", percent) };
        WriteLogFileSync("SetSpindleOverrideSpeed", paramPassed, string.Format("{0}", retVal));
        return Convert.ToBoolean(retVal);
    }

    /// <summary>
    /// percent receives the current spindle override; the bool reflects only the library's byte.
    /// </summary>
    public bool GetSpindleOverrideSpeed(ref uint percent)
    {
        byte retVal = 0;
        switch (m_controllerType)
        {
            case MachineTypeEnum.DWX52D:
                retVal = IDWX52DController.GetSpindleOverrideSpeed(out percent, m_controllerArrayRefIndex);
                break;

            case MachineTypeEnum.DWX52DC:
                retVal = IDWX52DCController.GetSpindleOverrideSpeed(out percent, m_controllerArrayRefIndex);
                break;

            case MachineTypeEnum.DWX52DCi:
                retVal = IDWX52DCiController.GetSpindleOverrideSpeed(out percent, m_controllerArrayRefIndex);
                break;

            default:
                break;
        }
        List<String> paramPassed = new List<String>() { string.Format("{0}", percent) };
        WriteLogFileSync("GetSpindleOverrideSpeed", paramPassed, string.Format("{0}", retVal));
        return Convert.ToBoolean(retVal);
    }

    /// <summary>
    /// Sends id to the library as a character array built from the string, then logs it. A null id
    /// throws NullReferenceException at ToCharArray.
    /// </summary>
    public bool SetPortIDString(string id)
    {
        byte retVal = 0;
        uint maxLength = 256;
        char[] name = new char[maxLength];
        GCHandle gchName = GCHandle.Alloc(name, GCHandleType.Pinned);
        name = id.ToCharArray();
        switch (m_controllerType)
        {
            case MachineTypeEnum.DWX52D:
                retVal = IDWX52DController.SetPortIDString(name, m_controllerArrayRefIndex);
                break;

            case MachineTypeEnum.DWX52DC:
                retVal = IDWX52DCController.SetPortIDString(name, m_controllerArrayRefIndex);
                break;

            case MachineTypeEnum.DWX52DCi:
                retVal = IDWX52DCiController.SetPortIDString(name, m_controllerArrayRefIndex);
                break;

            default:
                break;
        }
        gchName.Free();
        List<String> paramPassed = new List<String>() { string.Format("{0}", new string(name)) };
        WriteLogFileSync("SetPortIDString", paramPassed, string.Format("{0}", retVal));
        return Convert.ToBoolean(retVal);
    }

    /// <summary>
    /// Reads the port id text into a buffer of maxLength characters chosen by the caller and keeps
    /// the first retVal characters; maxLength 0 gives an empty buffer, so only a return of 0 then
    /// yields a string, an empty one. UNKNOWN type returns "NOT_SET".
    /// </summary>
    public string GetPortIDString(uint maxLength)
    {
        string result = "NOT_SET";
        uint retVal = 0;
        char[] name = new char[maxLength];
        GCHandle gchName = GCHandle.Alloc(name, GCHandleType.Pinned);
        switch (m_controllerType)
        {
            case MachineTypeEnum.DWX52D:
                retVal = IDWX52DController.GetPortIDString(name, maxLength, m_controllerArrayRefIndex);
                result = new string(name, 0, System.Convert.ToInt32(retVal));
                break;

            case MachineTypeEnum.DWX52DC:
                retVal = IDWX52DCController.GetPortIDString(name, maxLength, m_controllerArrayRefIndex);
                result = new string(name, 0, System.Convert.ToInt32(retVal));
                break;

            case MachineTypeEnum.DWX52DCi:
                retVal = IDWX52DCiController.GetPortIDString(name, maxLength, m_controllerArrayRefIndex);
                result = new string(name, 0, System.Convert.ToInt32(retVal));
                break;

            default:
                break;
        }
        gchName.Free();
        List<String> paramPassed = new List<String>() { string.Format("{0}", new string(name), string.Format("{0}", maxLength)) };
        WriteLogFileSync("GetPortIDString", paramPassed, string.Format("{0}", result));
        return result;
    }

    /// <summary>
    /// Only the DWX52DC branch calls the library; the other models return false and still write a
    /// log entry with bEnable.
    /// </summary>
    public bool SetEnableDataBuffering(bool bEnable)
    {
        byte retVal = 0;
        switch (m_controllerType)
        {
            case MachineTypeEnum.DWX52D:
                break;

            case MachineTypeEnum.DWX52DC:
                retVal = IDWX52DCController.SetEnableDataBuffering(bEnable, m_controllerArrayRefIndex);
                break;

            case MachineTypeEnum.DWX52DCi:
                break;

            default:
                break;
        }
        List<String> paramPassed = new List<String>() { string.Format("{0}", bEnable) };
        WriteLogFileSync("SetEnableDataBuffering", paramPassed, string.Format("{0}", retVal));
        return Convert.ToBoolean(retVal);
    }

    /// <summary>
    /// Only DWX52DC reads the setting; for the other models state keeps the caller's value and
    /// false is returned.
    /// </summary>
    public bool GetEnableDataBuffering(ref uint state)
    {
        byte retVal = 0;
        switch (m_controllerType)
        {
            case MachineTypeEnum.DWX52D:
                break;

            case MachineTypeEnum.DWX52DC:
                retVal = IDWX52DCController.GetEnableDataBuffering(out state, m_controllerArrayRefIndex);
                break;

            case MachineTypeEnum.DWX52DCi:
                break;

            default:
                break;
        }
        List<String> paramPassed = new List<String>() { string.Format("{0}", state) };
        WriteLogFileSync("GetEnableDataBuffering", paramPassed, string.Format("{0}", retVal));
        return Convert.ToBoolean(retVal);
    }

    /// <summary>
    /// x, y and z are forwarded and logged unchanged as signed values; GetUserLengthCorrection
    /// reads them back.
    /// </summary>
    public bool SetUserLengthCorrection(int x, int y, int z)
    {
        byte retVal = 0;
        switch (m_controllerType)
        {
            case MachineTypeEnum.DWX52D:
                retVal = IDWX52DController.SetUserLengthCorrection(x, y, z, m_controllerArrayRefIndex);
                break;

            case MachineTypeEnum.DWX52DC:
                retVal = IDWX52DCController.SetUserLengthCorrection(x, y, z, m_controllerArrayRefIndex);
                break;

            case MachineTypeEnum.DWX52DCi:
                retVal = IDWX52DCiController.SetUserLengthCorrection(x, y, z, m_controllerArrayRefIndex);
                break;

            default:
                break;
        }
        List<String> paramPassed = new List<String>() { string.Format("{0}", x), string.Format("{0}", y), string.Format("{0}", z) };
        WriteLogFileSync("SetUserLengthCorrection", paramPassed, string.Format("{0}", retVal));
        return Convert.ToBoolean(retVal);
    }

    /// <summary>
    /// x, y and z receive the stored length correction; for UNKNOWN all three keep the caller's
    /// values.
    /// </summary>
    public bool GetUserLengthCorrection(ref int x, ref int y, ref int z)
    {
        byte retVal = 0;
        switch (m_controllerType)
        {
            case MachineTypeEnum.DWX52D:
                retVal = IDWX52DController.GetUserLengthCorrection(out x, out y, out z, m_controllerArrayRefIndex);
                break;

            case MachineTypeEnum.DWX52DC:
                retVal = IDWX52DCController.GetUserLengthCorrection(out x, out y, out z, m_controllerArrayRefIndex);
                break;

            case MachineTypeEnum.DWX52DCi:
                retVal = IDWX52DCiController.GetUserLengthCorrection(out x, out y, out z, m_controllerArrayRefIndex);
                break;

            default:
                break;
        }
        List<String> paramPassed = new List<String>() { string.Format("{0}", x), string.Format("{0}", y), string.Format("{0}", z) };
        WriteLogFileSync("GetUserLengthCorrection", paramPassed, string.Format("{0}", retVal));
        return Convert.ToBoolean(retVal);
    }
    
    /// <summary>
    /// Same shape as SetUserLengthCorrection, for the origin correction; the three values go to the
    /// library unchanged.
    /// </summary>
    public bool SetUserOriginCorrection(int x, int y, int z)
    {
        byte retVal = 0;
        switch (m_controllerType)
        {
            case MachineTypeEnum.DWX52D:
                retVal = IDWX52DController.SetUserOriginCorrection(x, y, z, m_controllerArrayRefIndex);
                break;

            case MachineTypeEnum.DWX52DC:
                retVal = IDWX52DCController.SetUserOriginCorrection(x, y, z, m_controllerArrayRefIndex);
                break;

            case MachineTypeEnum.DWX52DCi:
                retVal = IDWX52DCiController.SetUserOriginCorrection(x, y, z, m_controllerArrayRefIndex);
                break;

            default:
                break;
        }
        List<String> paramPassed = new List<String>() { string.Format("{0}", x), string.Format("{0}", y), string.Format("{0}", z) };
        WriteLogFileSync("SetUserOriginCorrection", paramPassed, string.Format("{0}", retVal));
        return Convert.ToBoolean(retVal);
    }

    /// <summary>
    /// x, y and z receive the stored origin correction; the bool reflects only the byte result.
    /// </summary>
    public bool GetUserOriginCorrection(ref int x, ref int y, ref int z)
    {
        byte retVal = 0;
        switch (m_controllerType)
        {
            case MachineTypeEnum.DWX52D:
                retVal = IDWX52DController.GetUserOriginCorrection(out x, out y, out z, m_controllerArrayRefIndex);
                break;

            case MachineTypeEnum.DWX52DC:
                retVal = IDWX52DCController.GetUserOriginCorrection(out x, out y, out z, m_controllerArrayRefIndex);
                break;

            case MachineTypeEnum.DWX52DCi:
                retVal = IDWX52DCiController.GetUserOriginCorrection(out x, out y, out z, m_controllerArrayRefIndex);
                break;

            default:
                break;
        }
        List<String> paramPassed = new List<String>() { string.Format("{0}", x), string.Format("{0}", y), string.Format("{0}", z) };
        WriteLogFileSync("GetUserOriginCorrection", paramPassed, string.Format("{0}", retVal));
        return Convert.ToBoolean(retVal);
    }

    /// <summary>
    /// a is forwarded and logged unchanged as a signed value; GetUserRotaryBacksideCorrection reads
    /// it back.
    /// </summary>
    public bool SetUserRotaryBacksideCorrection(int a)
    {
        byte retVal = 0;
        switch (m_controllerType)
        {
            case MachineTypeEnum.DWX52D:
                retVal = IDWX52DController.SetUserRotaryBacksideCorrection(a, m_controllerArrayRefIndex);
                break;

            case MachineTypeEnum.DWX52DC:
                retVal = IDWX52DCController.SetUserRotaryBacksideCorrection(a, m_controllerArrayRefIndex);
                break;

            case MachineTypeEnum.DWX52DCi:
                retVal = IDWX52DCiController.SetUserRotaryBacksideCorrection(a, m_controllerArrayRefIndex);
                break;

            default:
                break;
        }
        List<String> paramPassed = new List<String>() { string.Format("{0}", a)};
        WriteLogFileSync("SetUserRotaryBacksideCorrection", paramPassed, string.Format("{0}", retVal));
        return Convert.ToBoolean(retVal);
    }

    /// <summary>
    /// a receives the stored rotary backside correction; for UNKNOWN it keeps the caller's value.
    /// </summary>
    public bool GetUserRotaryBacksideCorrection(ref int a)
    {
        byte retVal = 0;
        switch (m_controllerType)
        {
            case MachineTypeEnum.DWX52D:
                retVal = IDWX52DController.GetUserRotaryBacksideCorrection(out a, m_controllerArrayRefIndex);
                break;

            case MachineTypeEnum.DWX52DC:
                retVal = IDWX52DCController.GetUserRotaryBacksideCorrection(out a, m_controllerArrayRefIndex);
                break;

            case MachineTypeEnum.DWX52DCi:
                retVal = IDWX52DCiController.GetUserRotaryBacksideCorrection(out a, m_controllerArrayRefIndex);
                break;

            default:
                break;
        }
        List<String> paramPassed = new List<String>() { string.Format("{0}", a) };
        WriteLogFileSync("GetUserRotaryBacksideCorrection", paramPassed, string.Format("{0}", retVal));
        return Convert.ToBoolean(retVal);
    }

    /// <summary>
    /// a receives the spindle unit work time reported by the library; ClearSpindleUnitWorkTime
    /// resets it.
    /// </summary>
    public bool GetSpindleUnitWorkTime(ref uint a)
    {
        byte retVal = 0;
        switch (m_controllerType)
        {
            case MachineTypeEnum.DWX52D:
                retVal = IDWX52DController.GetSpindleUnitWorkTime(out a, m_controllerArrayRefIndex);
                break;

            case MachineTypeEnum.DWX52DC:
                retVal = IDWX52DCController.GetSpindleUnitWorkTime(out a, m_controllerArrayRefIndex);
                break;

            case MachineTypeEnum.DWX52DCi:
                retVal = IDWX52DCiController.GetSpindleUnitWorkTime(out a, m_controllerArrayRefIndex);
                break;

            default:
                break;
        }
        List<String> paramPassed = new List<String>() { string.Format("{0}", a) };
        WriteLogFileSync("GetSpindleUnitWorkTime", paramPassed, string.Format("{0}", retVal));
        return Convert.ToBoolean(retVal);
    }
    /// <summary>
    /// Asks the library to reset the spindle unit work time for the stored controller; logs null
    /// parameters.
    /// </summary>
    public bool ClearSpindleUnitWorkTime()
    {
        byte retVal = 0;
        switch (m_controllerType)
        {
            case MachineTypeEnum.DWX52D:
                retVal = IDWX52DController.ClearSpindleUnitWorkTime(m_controllerArrayRefIndex);
                break;

            case MachineTypeEnum.DWX52DC:
                retVal = IDWX52DCController.ClearSpindleUnitWorkTime(m_controllerArrayRefIndex);
                break;

            case MachineTypeEnum.DWX52DCi:
                retVal = IDWX52DCiController.ClearSpindleUnitWorkTime(m_controllerArrayRefIndex);
                break;

            default:
                break;
        }
        WriteLogFileSync("ClearSpindleUnitWorkTime", null, string.Format("{0}", retVal));
        return Convert.ToBoolean(retVal);
    }

    /// <summary>
    /// Reads the serial number into a buffer of maxLength characters and keeps the first retVal
    /// characters; a return larger than maxLength makes the string constructor throw. UNKNOWN type
    /// returns "NOT_SET".
    /// </summary>
    public string GetProductSerialNumber(uint maxLength)
    {
        uint retVal = 0;
        string result = "NOT_SET";
        char[] strOut = new char[maxLength];
        GCHandle gchPath = GCHandle.Alloc(strOut, GCHandleType.Pinned);
        switch (m_controllerType)
        {
            case MachineTypeEnum.DWX52D:
                retVal = IDWX52DController.GetProductSerialNumber(strOut, maxLength, m_controllerArrayRefIndex);
                result = new string(strOut, 0, System.Convert.ToInt32(retVal));
                break;

            case MachineTypeEnum.DWX52DC:
                retVal = IDWX52DCController.GetProductSerialNumber(strOut, maxLength, m_controllerArrayRefIndex);
                result = new string(strOut, 0, System.Convert.ToInt32(retVal));
                break;

            case MachineTypeEnum.DWX52DCi:
                retVal = IDWX52DCiController.GetProductSerialNumber(strOut, maxLength, m_controllerArrayRefIndex);
                result = new string(strOut, 0, System.Convert.ToInt32(retVal));
                break;

            default:
                break;
        }
        gchPath.Free();
        List<String> paramPassed = new List<String>() { string.Format("{0}", new string(strOut)), string.Format("{0}", maxLength) };
        WriteLogFileSync("GetProductSerialNumber", paramPassed, string.Format("{0}", result));
        return result;
    }
    /// <summary>
    /// Reads a firmware version string into a buffer of maxLength characters and keeps the first
    /// retVal characters. target is forwarded only by the DWX52DC and DWX52DCi branches, but it is
    /// logged for every model.
    /// </summary>
    public string GetFirmwareVersion(uint target, uint maxLength)
    {
        uint retVal = 0;
        string result = "NOT_SET";
        char[] strOut = new char[maxLength];
        GCHandle gchPath = GCHandle.Alloc(strOut, GCHandleType.Pinned);
        switch (m_controllerType)
        {
            case MachineTypeEnum.DWX52D:
                // The DWX52D library call takes no target argument, so this branch returns the
                // same text whatever target is.
                retVal = IDWX52DController.GetFirmwareVersion(strOut, maxLength, m_controllerArrayRefIndex);
                result = new string(strOut, 0, System.Convert.ToInt32(retVal));
                break;

            case MachineTypeEnum.DWX52DC:
                retVal = IDWX52DCController.GetFirmwareVersion(target, strOut, maxLength, m_controllerArrayRefIndex);
                result = new string(strOut, 0, System.Convert.ToInt32(retVal));
                break;

            case MachineTypeEnum.DWX52DCi:
                retVal = IDWX52DCiController.GetFirmwareVersion(target, strOut, maxLength, m_controllerArrayRefIndex);
                result = new string(strOut, 0, System.Convert.ToInt32(retVal));
                break;

            default:
                break;
        }
        gchPath.Free();
        List<String> paramPassed = new List<String>() { string.Format("{0}", target), string.Format("{0}", new string(strOut)), string.Format("{0}", maxLength) };
        WriteLogFileSync("GetFirmwareVersion", paramPassed, string.Format("{0}", result));
        return result;
    }

    /// <summary>
    /// Reads the system report into a caller-sized buffer and keeps the first retVal characters.
    /// GetGenericEnum gives SYSTEM_REPORT_MAX_LENGTH as 4096 for DWX52D and 16384 for the other two
    /// models.
    /// </summary>
    public string GetSystemReport(uint maxLength)
    {
        uint retVal = 0;
        string result = "NOT_SET";
        char[] strOut = new char[maxLength];
        GCHandle gchPath = GCHandle.Alloc(strOut, GCHandleType.Pinned);
        switch (m_controllerType)
        {
            case MachineTypeEnum.DWX52D:
                retVal = IDWX52DController.GetSystemReport(strOut, maxLength, m_controllerArrayRefIndex);
                result = new string(strOut, 0, System.Convert.ToInt32(retVal));
                break;

            case MachineTypeEnum.DWX52DC:
                retVal = IDWX52DCController.GetSystemReport(strOut, maxLength, m_controllerArrayRefIndex);
                result = new string(strOut, 0, System.Convert.ToInt32(retVal));
                break;

            case MachineTypeEnum.DWX52DCi:
                retVal = IDWX52DCiController.GetSystemReport(strOut, maxLength, m_controllerArrayRefIndex);
                result = new string(strOut, 0, System.Convert.ToInt32(retVal));
                break;

            default:
                break;
        }
        gchPath.Free();
        List<String> paramPassed = new List<String>() { string.Format("{0}", new string(strOut)), string.Format("{0}", maxLength) };
        WriteLogFileSync("GetSystemReport", paramPassed, string.Format("{0}", result));
        return result;
    }
    /// <summary>
    /// Reads one error log entry at index: time as a double, plus id and param. For UNKNOWN all
    /// three outputs keep the caller's values and false is returned.
    /// </summary>
    public bool GetErrorLog(uint index, ref double time, ref ushort id, ref ushort param)
    {
        byte retVal = 0;
        switch (m_controllerType)
        {
            case MachineTypeEnum.DWX52D:
                retVal = IDWX52DController.GetErrorLog(index, out time, out id, out param, m_controllerArrayRefIndex);
                break;

            case MachineTypeEnum.DWX52DC:
                retVal = IDWX52DCController.GetErrorLog(index, out time, out id, out param, m_controllerArrayRefIndex);
                break;

            case MachineTypeEnum.DWX52DCi:
                retVal = IDWX52DCiController.GetErrorLog(index, out time, out id, out param, m_controllerArrayRefIndex);
                break;

            default:
                break;
        }
        List<String> paramPassed = new List<String>() { string.Format("{0}", index), string.Format("{0}", time), string.Format("{0}",id), string.Format("{0}",param) };
        WriteLogFileSync("GetErrorLog", paramPassed, string.Format("{0}", retVal));
        return Convert.ToBoolean(retVal);
    }

    /// <summary>
    /// count receives the number of error log entries the library reports; for UNKNOWN it keeps the
    /// caller's value.
    /// </summary>
    public bool GetErrorLogCount(ref uint count)
    {
        byte retVal = 0;
        switch (m_controllerType)
        {
            case MachineTypeEnum.DWX52D:
                retVal = IDWX52DController.GetErrorLogCount(out count, m_controllerArrayRefIndex);
                break;

            case MachineTypeEnum.DWX52DC:
                retVal = IDWX52DCController.GetErrorLogCount(out count, m_controllerArrayRefIndex);
                break;

            case MachineTypeEnum.DWX52DCi:
                retVal = IDWX52DCiController.GetErrorLogCount(out count, m_controllerArrayRefIndex);
                break;

            default:
                break;
        }
        List<String> paramPassed = new List<String>() { string.Format("{0}", count) };
        WriteLogFileSync("GetErrorLogCount", paramPassed, string.Format("{0}", retVal));
        return Convert.ToBoolean(retVal);
    }
    
    /// <summary>
    /// Sends the beacon request for the stored controller; logs null parameters and returns the
    /// byte as a bool.
    /// </summary>
    public bool StartBeacon()
    {
        byte retVal = 0;
        switch (m_controllerType)
        {
            case MachineTypeEnum.DWX52D:
                retVal = IDWX52DController.StartBeacon(m_controllerArrayRefIndex);
                break;

            case MachineTypeEnum.DWX52DC:
                retVal = IDWX52DCController.StartBeacon(m_controllerArrayRefIndex);
                break;

            case MachineTypeEnum.DWX52DCi:
                retVal = IDWX52DCiController.StartBeacon(m_controllerArrayRefIndex);
                break;

            default:
                break;
        }
        WriteLogFileSync("StartBeacon", null, string.Format("{0}", retVal));
        return Convert.ToBoolean(retVal);
    }

    /// <summary>
    /// Only DWX52D and DWX52DCi call the library; for DWX52DC no call is made and false is
    /// returned, though the entry is still logged.
    /// </summary>
    public bool SetEnableCleaningDiscAdapter(bool bEnable)
    {
        byte retVal = 0;
        switch (m_controllerType)
        {
            case MachineTypeEnum.DWX52D:
                retVal = IDWX52DController.SetEnableCleaningDiscAdapter(bEnable, m_controllerArrayRefIndex);
                break;

            case MachineTypeEnum.DWX52DC:
                // Not supported
                break;

            case MachineTypeEnum.DWX52DCi:
                retVal = IDWX52DCiController.SetEnableCleaningDiscAdapter(bEnable, m_controllerArrayRefIndex);
                break;

            default:
                break;
        }
        List<String> paramPassed = new List<String>() { string.Format("{0}", bEnable) };
        WriteLogFileSync("SetEnableCleaningDiscAdapter", paramPassed, string.Format("{0}", retVal));        
        return Convert.ToBoolean(retVal);
    }

    /// <summary>
    /// bEnable receives the setting on DWX52D and DWX52DCi; on DWX52DC and UNKNOWN it keeps the
    /// caller's value and false is returned.
    /// </summary>
    public bool GetEnableCleaningDiscAdapter(ref bool bEnable)
    {
        byte retVal = 0;
        switch (m_controllerType)
        {
            case MachineTypeEnum.DWX52D:
                retVal = IDWX52DController.GetEnableCleaningDiscAdapter(out bEnable, m_controllerArrayRefIndex);
                break;

            case MachineTypeEnum.DWX52DC:
                // Not supported
                break;

            case MachineTypeEnum.DWX52DCi:
                retVal = IDWX52DCiController.GetEnableCleaningDiscAdapter(out bEnable, m_controllerArrayRefIndex);
                break;

            default:
                break;
        }
        List<String> paramPassed = new List<String>() { string.Format("{0}", bEnable) };
        WriteLogFileSync("GetEnableCleaningDiscAdapter", paramPassed, string.Format("{0}", retVal));
        return Convert.ToBoolean(retVal);
    }

    /// <summary>
    /// Only DWX52DC and DWX52DCi call the library; on DWX52D number keeps the caller's value and
    /// false is returned.
    /// </summary>
    public bool GetCurrentDiscAdapterStockerNumber(ref uint number)
    {
        byte retVal = 0;
        switch (m_controllerType)
        {
            case MachineTypeEnum.DWX52D:
                // Not supported
                break;

            case MachineTypeEnum.DWX52DC:
                retVal = IDWX52DCController.GetCurrentDiscAdapterStockerNumber(out number, m_controllerArrayRefIndex);
                break;

            case MachineTypeEnum.DWX52DCi:
                retVal = IDWX52DCiController.GetCurrentDiscAdapterStockerNumber(out number, m_controllerArrayRefIndex);
                break;

            default:
                break;
        }
        List<String> paramPassed = new List<String>() { string.Format("{0}", number) };
        WriteLogFileSync("GetCurrentDiscAdapterStockerNumber", paramPassed, string.Format("{0}", retVal));
        return Convert.ToBoolean(retVal);
    }

    /// <summary>
    /// The caller supplies the id array and maxCount, both forwarded unchanged.
    /// GetMagazineStatusString calls the same library function with a 7-byte array and maxCount 7.
    /// </summary>
    public bool GetDiscAdapterMagazineStatus(byte[] id, uint maxCount)
    {
        byte retVal = 0;
        switch (m_controllerType)
        {
            case MachineTypeEnum.DWX52D:
                // Not supported
                break;

            case MachineTypeEnum.DWX52DC:
                retVal = IDWX52DCController.GetDiscAdapterMagazineStatus(id, maxCount, m_controllerArrayRefIndex);
                break;

            case MachineTypeEnum.DWX52DCi:
                retVal = IDWX52DCiController.GetDiscAdapterMagazineStatus(id, maxCount, m_controllerArrayRefIndex);
                break;

            default:
                break;
        }
        List<String> paramPassed = new List<String>() { string.Format("{0}", id), string.Format("{0}", maxCount) };
        WriteLogFileSync("GetDiscAdapterMagazineStatus", paramPassed, string.Format("{0}", retVal));
        return Convert.ToBoolean(retVal);
    }

    /// <summary>
    /// Sends an adapter name as a character array built from name; only DWX52DC and DWX52DCi call
    /// the library. GetGenericEnum gives DISC_ADAPTER_NAME_MAX_LENGTH as 21 for those two models,
    /// and no length check is made here.
    /// </summary>
    public bool SetDiscAdapterName(byte id, string name)
    {
        byte retVal = 0;
        uint maxLength = 256;
        char[] nameData = new char[maxLength];
        GCHandle gchName = GCHandle.Alloc(nameData, GCHandleType.Pinned);
        nameData = name.ToCharArray();
        switch (m_controllerType)
        {
            case MachineTypeEnum.DWX52D:
                // Not supported
                break;

            case MachineTypeEnum.DWX52DC:
                retVal = IDWX52DCController.SetDiscAdapterName(id, nameData, m_controllerArrayRefIndex);
                break;

            case MachineTypeEnum.DWX52DCi:
                retVal = IDWX52DCiController.SetDiscAdapterName(id, nameData, m_controllerArrayRefIndex);
                break;

            default:
                break;
        }
        gchName.Free();
        List<String> paramPassed = new List<String>() { string.Format("{0}", id), string.Format("{0}", new string(nameData)) };
        WriteLogFileSync("SetDiscAdapterName", paramPassed, string.Format("{0}", retVal));
        return Convert.ToBoolean(retVal);
    }

    /// <summary>
    /// Reads an adapter name into a caller-sized buffer and keeps the first retVal characters;
    /// DWX52D returns "NOT_SET" without a call.
    /// </summary>
    public string GetDiscAdapterName(byte id, uint maxLength)
    {
        uint retVal = 0;
        string result = "NOT_SET";
        char[] nameData = new char[maxLength];
        GCHandle gchName = GCHandle.Alloc(nameData, GCHandleType.Pinned);
        switch (m_controllerType)
        {
            case MachineTypeEnum.DWX52D:
                // Not supported
                break;

            case MachineTypeEnum.DWX52DC:
                retVal = IDWX52DCController.GetDiscAdapterName(id, nameData, maxLength, m_controllerArrayRefIndex);
                result = new string(nameData, 0, System.Convert.ToInt32(retVal));
                break;

            case MachineTypeEnum.DWX52DCi:
                retVal = IDWX52DCiController.GetDiscAdapterName(id, nameData, maxLength, m_controllerArrayRefIndex);
                result = new string(nameData, 0, System.Convert.ToInt32(retVal));
                break;

            default:
                break;
        }
        gchName.Free();
        List<String> paramPassed = new List<String>() { string.Format("{0}", id), string.Format("{0}", new string(nameData)), string.Format("{0}", maxLength)};
        WriteLogFileSync("GetDiscAdapterName", paramPassed, string.Format("{0}", result));
        return result;
    }

    /// <summary>
    /// id goes to the library by ref, so it can be both read and changed there; the logged value is
    /// the one after the call.
    /// </summary>
    public bool BeginCheckDiscAdapter(ref byte id)
    {
        byte retVal = 0;
        switch (m_controllerType)
        {
            case MachineTypeEnum.DWX52D:
                // Not supported
                break;

            case MachineTypeEnum.DWX52DC:
                retVal = IDWX52DCController.BeginCheckDiscAdapter(ref id, m_controllerArrayRefIndex);
                break;

            case MachineTypeEnum.DWX52DCi:
                retVal = IDWX52DCiController.BeginCheckDiscAdapter(ref id, m_controllerArrayRefIndex);
                break;

            default:
                break;
        }
        List<String> paramPassed = new List<String>() { string.Format("{0}", id) };
        WriteLogFileSync("BeginCheckDiscAdapter", paramPassed, string.Format("{0}", retVal));
        return Convert.ToBoolean(retVal);
    }

    /// <summary>
    /// result receives the outcome of the last adapter check on DWX52DC and DWX52DCi; on DWX52D it
    /// keeps the caller's value.
    /// </summary>
    public bool GetLastCheckDiscAdapterResult(ref uint result)
    {
        byte retVal = 0;
        switch (m_controllerType)
        {
            case MachineTypeEnum.DWX52D:
                break;

            case MachineTypeEnum.DWX52DC:
                retVal = IDWX52DCController.GetLastCheckDiscAdapterResult(out result, m_controllerArrayRefIndex);
                break;

            case MachineTypeEnum.DWX52DCi:
                retVal = IDWX52DCiController.GetLastCheckDiscAdapterResult(out result, m_controllerArrayRefIndex);
                break;

            default:
                break;
        }
        List<String> paramPassed = new List<String>() { string.Format("{0}", result) };
        WriteLogFileSync("GetLastCheckDiscAdapterResult", paramPassed, string.Format("{0}", retVal));
        return Convert.ToBoolean(retVal);
    }

    /// <summary>
    /// Only DWX52DC and DWX52DCi forward bEnable; DWX52D returns false and still logs.
    /// </summary>
    public bool SetEnableDiscChanger(bool bEnable)
    {
        byte retVal = 0;
        switch (m_controllerType)
        {
            case MachineTypeEnum.DWX52D:
                // Not supported
                break;

            case MachineTypeEnum.DWX52DC:
                retVal = IDWX52DCController.SetEnableDiscChanger(bEnable, m_controllerArrayRefIndex);
                break;

            case MachineTypeEnum.DWX52DCi:
                retVal = IDWX52DCiController.SetEnableDiscChanger(bEnable, m_controllerArrayRefIndex);
                break;

            default:
                break;
        }
        List<String> paramPassed = new List<String>() { string.Format("{0}", bEnable) };
        WriteLogFileSync("SetEnableDiscChanger", paramPassed, string.Format("{0}", retVal));
        return Convert.ToBoolean(retVal);
    }

    /// <summary>
    /// bEnable receives the changer setting on DWX52DC and DWX52DCi; on DWX52D it keeps the
    /// caller's value and false is returned.
    /// </summary>
    public bool GetEnableDiscChanger(ref bool bEnable)
    {
        byte retVal = 0;
        switch (m_controllerType)
        {
            case MachineTypeEnum.DWX52D:
                break;

            case MachineTypeEnum.DWX52DC:
                retVal = IDWX52DCController.GetEnableDiscChanger(out bEnable, m_controllerArrayRefIndex);
                break;

            case MachineTypeEnum.DWX52DCi:
                retVal = IDWX52DCiController.GetEnableDiscChanger(out bEnable, m_controllerArrayRefIndex);
                break;

            default:
                break;
        }
        List<String> paramPassed = new List<String>() { string.Format("{0}", bEnable) };
        WriteLogFileSync("GetEnableDiscChanger", paramPassed, string.Format("{0}", retVal));
        return Convert.ToBoolean(retVal);
    }

    /// <summary>
    /// status and maxCount are forwarded unchanged on DWX52DC and DWX52DCi.
    /// GetAdapterJobStatusString calls the same library function with a 6-element array, matching
    /// DISC_ADAPTER_STOCK_SIZE of 6.
    /// </summary>
    public bool GetDiscAdapterStockerJobStatus(uint[] status, uint maxCount)
    {
        byte retVal = 0;
        switch (m_controllerType)
        {
            case MachineTypeEnum.DWX52D:
                break;

            case MachineTypeEnum.DWX52DC:
                retVal = IDWX52DCController.GetDiscAdapterStockerJobStatus(status, maxCount, m_controllerArrayRefIndex);
                break;

            case MachineTypeEnum.DWX52DCi:
                retVal = IDWX52DCiController.GetDiscAdapterStockerJobStatus(status, maxCount, m_controllerArrayRefIndex);
                break;

            default:
                break;
        }
        List<String> paramPassed = new List<String>() { string.Format("{0}", status), string.Format("{0}", maxCount) };
        WriteLogFileSync("GetDiscAdapterStockerJobStatus", paramPassed, string.Format("{0}", retVal));
        return Convert.ToBoolean(retVal);
    }

    /// <summary>
    /// Starts the emergency adapter release on DWX52DC and DWX52DCi; AdvanceEmergencyAdapterRelease
    /// moves it on.
    /// </summary>
    public bool StartEmergencyAdapterRelease()
    {
        byte retVal = 0;
        switch (m_controllerType)
        {
            case MachineTypeEnum.DWX52D:
                break;

            case MachineTypeEnum.DWX52DC:
                retVal = IDWX52DCController.StartEmergencyAdapterRelease(m_controllerArrayRefIndex);
                break;

            case MachineTypeEnum.DWX52DCi:
                retVal = IDWX52DCiController.StartEmergencyAdapterRelease(m_controllerArrayRefIndex);
                break;

            default:
                break;
        }
        WriteLogFileSync("StartEmergencyAdapterRelease", null, string.Format("{0}", retVal));
        return Convert.ToBoolean(retVal);
    }

    /// <summary>
    /// Only DWX52DC and DWX52DCi call the library; DWX52D returns false without a call.
    /// </summary>
    public bool AdvanceEmergencyAdapterRelease()
    {
        byte retVal = 0;
        switch (m_controllerType)
        {
            case MachineTypeEnum.DWX52D:
                break;

            case MachineTypeEnum.DWX52DC:
                retVal = IDWX52DCController.AdvanceEmergencyAdapterRelease(m_controllerArrayRefIndex);
                break;

            case MachineTypeEnum.DWX52DCi:
                retVal = IDWX52DCiController.AdvanceEmergencyAdapterRelease(m_controllerArrayRefIndex);
                break;

            default:
                break;
        }
        WriteLogFileSync("AdvanceEmergencyAdapterRelease", null, string.Format("{0}", retVal));
        return Convert.ToBoolean(retVal);
    }

    /// <summary>
    /// Overload chosen when the caller passes a uint rather than a bool. Only the DWX52DC branch
    /// calls the library, and it calls GetEmergencyAdapterReleaseState; the entry is logged under
    /// the name GetEnableDiscChanger.
    /// </summary>
    public bool GetEnableDiscChanger(ref uint state)
    {
        byte retVal = 0;
        switch (m_controllerType)
        {
            case MachineTypeEnum.DWX52D:
                break;

            case MachineTypeEnum.DWX52DC:
                retVal = IDWX52DCController.GetEmergencyAdapterReleaseState(out state, m_controllerArrayRefIndex);
                break;

            case MachineTypeEnum.DWX52DCi:
                break;

            default:
                break;
        }
        List<String> paramPassed = new List<String>() { string.Format("{0}", state) };
        WriteLogFileSync("GetEnableDiscChanger", paramPassed, string.Format("{0}", retVal));
        return Convert.ToBoolean(retVal);
    }

    /// <summary>
    /// Reads the preprocess error directly from the library rather than through
    /// GetJobPreprocessError, maps errorID to a name and returns the id, name and param joined with
    /// the buffer. The name table depends on the model: ids 0 to 4 are shared, while 5 to 7 exist
    /// only for DWX52DC and DWX52DCi, so id 7 reads "CoverOpen" there but "Unknown!" on DWX52D. If
    /// the library call returns 0 no name is assigned and the name part stays empty. The entry is
    /// logged under GetJobPreprocessError.
    /// </summary>
    public string GetPreprocessErrorString()
    {
        string status = "";
        uint errorID = 0;
        uint param = 0;
        uint maxLength = 256;
        char[] strPath = new char[maxLength];
        GCHandle gchPath = GCHandle.Alloc(strPath, GCHandleType.Pinned);
        switch (m_controllerType)
        {
            case MachineTypeEnum.DWX52D:
                if (IDWX52DController.GetJobPreprocessError(out errorID, out param, strPath, maxLength, m_controllerArrayRefIndex) != 0)
                {
                    // id 1 maps to the text "Unknown", while ids missing from the table fall to
                    // the default and read "Unknown!", so the two cases stay distinguishable.
                    switch (errorID)
                    {
                        case 0x0000:
                            status = "None";
                            break;

                        case 0x0001:
                            status = "Unknown";
                            break;

                        case 0x0002:
                            status = "FileOpen";
                            break;

                        case 0x0003:
                            status = "OutputFile";
                            break;

                        case 0x0004:
                            status = "Connection";
                            break;

                        default:
                            status = "Unknown!";
                            break;
                    }
                }
                break;

            case MachineTypeEnum.DWX52DC:
                if (IDWX52DCController.GetJobPreprocessError(out errorID, out param, strPath, maxLength, m_controllerArrayRefIndex) != 0)
                {
                    switch (errorID)
                    {
                        case 0x0000:
                            status = "None";
                            break;

                        case 0x0001:
                            status = "Unknown";
                            break;

                        case 0x0002:
                            status = "FileOpen";
                            break;

                        case 0x0003:
                            status = "OutputFile";
                            break;

                        case 0x0004:
                            status = "Connection";
                            break;

                        // These three ids are mapped only in the DWX52DC and DWX52DCi branches;
                        // for example id 6 reads "AdapterNotFound" here.
                        case 0x0005:
                            status = "MachineError";
                            break;

                        case 0x0006:
                            status = "AdapterNotFound";
                            break;

                        case 0x0007:
                            status = "CoverOpen";
                            break;

                        default:
                            status = "Unknown!";
                            break;
                    }
                }
                break;

            case MachineTypeEnum.DWX52DCi:
                if (IDWX52DCiController.GetJobPreprocessError(out errorID, out param, strPath, maxLength, m_controllerArrayRefIndex) != 0)
                {
                    switch (errorID)
                    {
                        case 0x0000:
                            status = "None";
                            break;

                        case 0x0001:
                            status = "Unknown";
                            break;

                        case 0x0002:
                            status = "FileOpen";
                            break;

                        case 0x0003:
                            status = "OutputFile";
                            break;

                        case 0x0004:
                            status = "Connection";
                            break;

                        case 0x0005:
                            status = "MachineError";
                            break;

                        case 0x0006:
                            status = "AdapterNotFound";
                            break;

                        case 0x0007:
                            status = "CoverOpen";
                            break;

                        default:
                            status = "Unknown!";
                            break;
                    }
                }
                break;

            default:
                break;
        }
        gchPath.Free();
        List<String> paramPassed = new List<String>() { string.Format("{0}", errorID), string.Format("{0}", param), string.Format("{0}", new string(strPath)), string.Format("{0}", maxLength)};
        WriteLogFileSync("GetJobPreprocessError", paramPassed, string.Format("{0}", status));
        // The first two parts read like "6:AdapterNotFound" for DWX52DC with id 6, followed by
        // param.
        return string.Format("{0}:{1}, {2}, {3}", errorID, status, param, strPath);
    }

    /// <summary>
    /// Reads the preprocess state and formats it as the code followed by a name: 1 becomes "1:
    /// Busy" and 7 becomes "7: Unknown". The table is the same for all three models. If the library
    /// call returns 0 the result is an empty string, and UNKNOWN type also returns an empty string.
    /// </summary>
    public string GetPreprocessStatusString()
    {
        string status = "";
        uint state = 0;
        switch (m_controllerType)
        {
            case MachineTypeEnum.DWX52D:
                if (IDWX52DController.GetJobPreprocessStatus(out state, m_controllerArrayRefIndex) != 0)
                {
                    switch (state)
                    {
                        case 0:
                            status = string.Format("{0}: {1}", state, "Idle");
                            break;

                        case 1:
                            status = string.Format("{0}: {1}", state, "Busy");
                            break;

                        case 2:
                            status = string.Format("{0}: {1}", state, "Error");
                            break;

                        default:
                            status = string.Format("{0}: {1}", state, "Unknown");
                            break;
                    }
                }
                break;

            case MachineTypeEnum.DWX52DC:
                if (IDWX52DCController.GetJobPreprocessStatus(out state, m_controllerArrayRefIndex) != 0)
                {
                    switch (state)
                    {
                        case 0:
                            status = string.Format("{0}: {1}", state, "Idle");
                            break;

                        case 1:
                            status = string.Format("{0}: {1}", state, "Busy");
                            break;

                        case 2:
                            status = string.Format("{0}: {1}", state, "Error");
                            break;

                        default:
                            status = string.Format("{0}: {1}", state, "Unknown");
                            break;
                    }
                }
                break;

            case MachineTypeEnum.DWX52DCi:
                if (IDWX52DCiController.GetJobPreprocessStatus(out state, m_controllerArrayRefIndex) != 0)
                {
                    switch (state)
                    {
                        case 0:
                            status = string.Format("{0}: {1}", state, "Idle");
                            break;

                        case 1:
                            status = string.Format("{0}: {1}", state, "Busy");
                            break;

                        case 2:
                            status = string.Format("{0}: {1}", state, "Error");
                            break;

                        default:
                            status = string.Format("{0}: {1}", state, "Unknown");
                            break;
                    }
                }
                break;
            default:
                break;
        }
        List<String> paramPassed = new List<String>() { string.Format("{0}", state) };
        WriteLogFileSync("GetJobPreprocessStatus", paramPassed, string.Format("{0}", status));
        return status;
    }

    /// <summary>
    /// Fills a 7-byte array from the library and returns its bytes decoded as text with
    /// Encoding.Default. Success here means a return of exactly 1; any other value, including other
    /// nonzero values, leaves "UNKNOWN". DWX52D and UNKNOWN type return "UNKNOWN" without a library
    /// call.
    /// </summary>
    public string GetMagazineStatusString()
    {
        uint maxCount = 0;
        byte[] adaptersMounted = { };
        string retVal = "UNKNOWN";
        switch (m_controllerType)
        {
            case MachineTypeEnum.DWX52D:
                // Not supported
                break;

            case MachineTypeEnum.DWX52DC:
                maxCount = 7;
                adaptersMounted = new byte[maxCount];
                // The comparison with 1 is stricter than the Convert.ToBoolean test the wrappers
                // use.
                if (IDWX52DCController.GetDiscAdapterMagazineStatus(adaptersMounted, maxCount, m_controllerArrayRefIndex) == 1)
                {
                    // All 7 bytes are decoded, including any zero bytes the library leaves, so the
                    // string has one character per byte under a single-byte code page.
                    retVal = Encoding.Default.GetString(adaptersMounted);
                }
                break;

            case MachineTypeEnum.DWX52DCi:
                maxCount = 7;
                adaptersMounted = new byte[maxCount];
                if (IDWX52DCiController.GetDiscAdapterMagazineStatus(adaptersMounted, maxCount, m_controllerArrayRefIndex) == 1)
                {
                    retVal = Encoding.Default.GetString(adaptersMounted);
                }
                break;

            default:
                break;
        }
        List<String> paramPassed = new List<String>() { string.Format("{0}", adaptersMounted), string.Format("{0}", maxCount) };
        // The log entry carries the decoded text as its result and no parameter list.
        WriteLogFileSync("GetMagazineStatusString", null, string.Format("{0}", retVal));
        return retVal;
    }

    /// <summary>
    /// Reads six stocker job codes on DWX52DC and turns each into a letter followed by ", ": 0
    /// gives N, 1 Y, 2 C, 3 M and anything else ?. Success here means a return of exactly 1.
    /// DWX52D, DWX52DCi and UNKNOWN type make no library call and return "UNKNOWN".
    /// </summary>
    public string GetAdapterJobStatusString()
    {
        string retVal = "UNKNOWN";
        uint maxCount = 0;
        uint[] stockerStatus = { };
        switch (m_controllerType)
        {
            case MachineTypeEnum.DWX52D:
                // Not supported
                break;

            case MachineTypeEnum.DWX52DC:
                maxCount = 6;
                stockerStatus = new uint[maxCount];
                if (IDWX52DCController.GetDiscAdapterStockerJobStatus(stockerStatus, maxCount, m_controllerArrayRefIndex) == 1)
                {
                    // The loop walks the six codes in array order, so the letters appear in the
                    // same order as the library filled the array.
                    for (uint i = 0; i < maxCount; i++)
                    {
                        switch (stockerStatus[i])
                        {
                            case 0x0000:
                                retVal += "N, ";
                                break;

                            case 0x0001:
                                retVal += "Y, ";
                                break;

                            case 0x0002:
                                retVal += "C, ";
                                break;

                            case 0x0003:
                                retVal += "M, ";
                                break;

                            default:
                                retVal += "?, ";
                                break;
                        }
                    }
                }
                break;

            // This branch makes no library call, so DWX52DCi returns "UNKNOWN" here.
            case MachineTypeEnum.DWX52DCi:
                break;
            default:
                break;
        }
        List<String> paramPassed = new List<String>() { string.Format("{0}", stockerStatus), string.Format("{0}", maxCount) };
        WriteLogFileSync("GetAdapterJobStatusString", null, string.Format("{0}", retVal));
        return retVal;
    }

    /// <summary>
    /// Turns a sequence result code into text without calling the library or logging. Codes 0 to 8
    /// mean the same for every model, but from 100 on the tables differ: DWX52DC and DWX52DCi use
    /// 100 for "DiscNotFound", which shifts the rest by one, so 101 reads "InvalidValue" on DWX52D
    /// but "CorrectionJIGNotFound" on the other two. UNKNOWN type returns "UNKNOWN"; an unmapped
    /// code returns "Unknown!".
    /// </summary>
    public string GetSequenceResultString(uint result)
    {
        string strRet = "UNKNOWN";
        switch (m_controllerType)
        {
            case MachineTypeEnum.DWX52D:
                switch (result)
                {
                    case 0x0000:
                        strRet = "NotCompleted";
                        break;

                    case 0x0001:
                        strRet = "Success";
                        break;

                    case 0x0002:
                        strRet = "Unknown";
                        break;

                    case 0x0003:
                        strRet = "Canceled";
                        break;

                    case 0x0004:
                        strRet = "Aborted";
                        break;

                    case 0x0005:
                        strRet = "Disconnected";
                        break;

                    case 0x0006:
                        strRet = "FatalError";
                        break;

                    case 0x0007:
                        strRet = "SystemError";
                        break;

                    case 0x0008:
                        strRet = "CoverOpen";
                        break;

                    // The DWX52D table runs from 100 to 108, ending with "USBCommFailure" at 108.
                    case 100:
                        strRet = "CorrectionJIGNotFound";
                        break;

                    case 101:
                        strRet = "InvalidValue";
                        break;

                    case 102:
                        strRet = "DetectionPinUndetected";
                        break;

                    case 103:
                        strRet = "DetectionPinError";
                        break;

                    case 104:
                        strRet = "ScanHitFirst";
                        break;

                    case 105:
                        strRet = "ScanReleaseFailure";
                        break;

                    case 106:
                        strRet = "ScanHitFailure";
                        break;

                    case 107:
                        strRet = "ButtonPressed";
                        break;

                    case 108:
                        strRet = "USBCommFailure";
                        break;

                    default:
                        strRet = "Unknown!";
                        break;
                }
                break;

            case MachineTypeEnum.DWX52DC:
                switch (result)
                {
                    case 0x0000:
                        strRet = "NotCompleted";
                        break;

                    case 0x0001:
                        strRet = "Success";
                        break;

                    case 0x0002:
                        strRet = "Unknown";
                        break;

                    case 0x0003:
                        strRet = "Canceled";
                        break;

                    case 0x0004:
                        strRet = "Aborted";
                        break;

                    case 0x0005:
                        strRet = "Disconnected";
                        break;

                    case 0x0006:
                        strRet = "FatalError";
                        break;

                    case 0x0007:
                        strRet = "SystemError";
                        break;

                    case 0x0008:
                        strRet = "CoverOpen";
                        break;

                    // From here the DWX52DC table runs from 100 to 109; the DWX52DCi table below
                    // matches it entry for entry.
                    case 100:
                        strRet = "DiscNotFound";
                        break;

                    case 101:
                        strRet = "CorrectionJIGNotFound";
                        break;

                    case 102:
                        strRet = "InvalidValue";
                        break;

                    case 103:
                        strRet = "DetectionPinUndetected";
                        break;

                    case 104:
                        strRet = "DetectionPinError";
                        break;

                    case 105:
                        strRet = "ScanHitFirst";
                        break;

                    case 106:
                        strRet = "ScanReleaseFailure";
                        break;

                    case 107:
                        strRet = "ScanHitFailure";
                        break;

                    case 108:
                        strRet = "ButtonPressed";
                        break;

                    case 109:
                        strRet = "USBCommFailure";
                        break;

                    default:
                        strRet = "Unknown!";
                        break;
                }
                break;

            case MachineTypeEnum.DWX52DCi:
                switch (result)
                {
                    case 0x0000:
                        strRet = "NotCompleted";
                        break;

                    case 0x0001:
                        strRet = "Success";
                        break;

                    case 0x0002:
                        strRet = "Unknown";
                        break;

                    case 0x0003:
                        strRet = "Canceled";
                        break;

                    case 0x0004:
                        strRet = "Aborted";
                        break;

                    case 0x0005:
                        strRet = "Disconnected";
                        break;

                    case 0x0006:
                        strRet = "FatalError";
                        break;

                    case 0x0007:
                        strRet = "SystemError";
                        break;

                    case 0x0008:
                        strRet = "CoverOpen";
                        break;

                    case 100:
                        strRet = "DiscNotFound";
                        break;

                    case 101:
                        strRet = "CorrectionJIGNotFound";
                        break;

                    case 102:
                        strRet = "InvalidValue";
                        break;

                    case 103:
                        strRet = "DetectionPinUndetected";
                        break;

                    case 104:
                        strRet = "DetectionPinError";
                        break;

                    case 105:
                        strRet = "ScanHitFirst";
                        break;

                    case 106:
                        strRet = "ScanReleaseFailure";
                        break;

                    case 107:
                        strRet = "ScanHitFailure";
                        break;

                    case 108:
                        strRet = "ButtonPressed";
                        break;

                    case 109:
                        strRet = "USBCommFailure";
                        break;

                    default:
                        strRet = "Unknown!";
                        break;
                }
                break;

            default:
                break;
        }
        return strRet;
    }

    /// <summary>
    /// Turns a sequence state into text; the five states 0 to 4 are the same for every model.
    /// Unmapped states and UNKNOWN type both give "UNKNOWN!", and nothing is logged.
    /// </summary>
    public string GetSequenceStateString(uint state)
    {
        // The initial value equals the default-case text, so an UNKNOWN type gives the same answer
        // as an unmapped state.
        string strRet = "UNKNOWN!";
        switch (m_controllerType)
        {
            case MachineTypeEnum.DWX52D:
                switch (state)
                {
                    case 0:
                        strRet = "NotStarted";
                        break;

                    case 1:
                        strRet = "Running";
                        break;

                    case 2:
                        strRet = "Canceling";
                        break;

                    case 3:
                        strRet = "Aborting";
                        break;

                    case 4:
                        strRet = "Completed";
                        break;

                    default:
                        strRet = "UNKNOWN!";
                        break;
                }
                break;

            case MachineTypeEnum.DWX52DC:
                switch (state)
                {
                    case 0:
                        strRet = "NotStarted";
                        break;

                    case 1:
                        strRet = "Running";
                        break;

                    case 2:
                        strRet = "Canceling";
                        break;

                    case 3:
                        strRet = "Aborting";
                        break;

                    case 4:
                        strRet = "Completed";
                        break;

                    default:
                        strRet = "UNKNOWN!";
                        break;
                }
                break;

            case MachineTypeEnum.DWX52DCi:
                switch (state)
                {
                    case 0:
                        strRet = "NotStarted";
                        break;

                    case 1:
                        strRet = "Running";
                        break;

                    case 2:
                        strRet = "Canceling";
                        break;

                    case 3:
                        strRet = "Aborting";
                        break;

                    case 4:
                        strRet = "Completed";
                        break;

                    default:
                        strRet = "UNKNOWN!";
                        break;
                }
                break;

            default:
                break;
        }
        return strRet;
    }

    /// <summary>
    /// Turns a sequence id into its name without calling the library. Ids 0 to 9 are shared; 0x0A
    /// ("CheckDiscAdapter") exists only for DWX52DC and DWX52DCi, so id 10 gives "UNKNOWN!" on
    /// DWX52D. UNKNOWN type returns "UNKNOWN", without the exclamation mark.
    /// </summary>
    public string GetSequenceStringByID(uint ID)
    {
        string result = "UNKNOWN";
        switch (m_controllerType)
        {
            case MachineTypeEnum.DWX52D:
                switch (ID)
                {
                    case 0x0000:
                        result =  "None";
                        break;

                    case 0x0001:
                        result =  "AutomaticCorrection";
                        break;

                    case 0x0002:
                        result =  "SpindleRunIn";
                        break;

                    case 0x0003:
                        result =  "MoveToSpindleRepPos";
                        break;

                    case 0x0004:
                        result =  "ToolChangeTest";
                        break;

                    case 0x0005:
                        result =  "OpenCollet";
                        break;

                    case 0x0006:
                        result =  "CloseCollet";
                        break;

                    case 0x0007:
                        result =  "MoveToCleaningPos";
                        break;

                    case 0x0008:
                        result =  "EmergencyToolRelease";
                        break;

                    case 0x0009:
                        result =  "MoveToView";
                        break;

                    default:
                        result =  "UNKNOWN!";
                        break;
                }
                break;

            case MachineTypeEnum.DWX52DC:
                switch (ID)
                {
                    case 0x0000:
                        result =  "None";
                        break;

                    case 0x0001:
                        result =  "AutomaticCorrection";
                        break;

                    case 0x0002:
                        result =  "SpindleRunIn";
                        break;

                    case 0x0003:
                        result =  "MoveToSpindleRepPos";
                        break;

                    case 0x0004:
                        result =  "ToolChangeTest";
                        break;

                    case 0x0005:
                        result =  "OpenCollet";
                        break;

                    case 0x0006:
                        result =  "CloseCollet";
                        break;

                    case 0x0007:
                        result =  "MoveToCleaningPos";
                        break;

                    case 0x0008:
                        result =  "EmergencyToolRelease";
                        break;

                    case 0x0009:
                        result =  "MoveToView";
                        break;

                    // Only the DWX52DC and DWX52DCi tables have this entry.
                    case 0x000A:
                        result =  "CheckDiscAdapter";
                        break;

                    default:
                        result =  "UNKNOWN!";
                        break;
                }
                break;

            case MachineTypeEnum.DWX52DCi:
                switch (ID)
                {
                    case 0x0000:
                        result =  "None";
                        break;

                    case 0x0001:
                        result =  "AutomaticCorrection";
                        break;

                    case 0x0002:
                        result =  "SpindleRunIn";
                        break;

                    case 0x0003:
                        result =  "MoveToSpindleRepPos";
                        break;

                    case 0x0004:
                        result =  "ToolChangeTest";
                        break;

                    case 0x0005:
                        result =  "OpenCollet";
                        break;

                    case 0x0006:
                        result =  "CloseCollet";
                        break;

                    case 0x0007:
                        result =  "MoveToCleaningPos";
                        break;

                    case 0x0008:
                        result =  "EmergencyToolRelease";
                        break;

                    case 0x0009:
                        result =  "MoveToView";
                        break;

                    case 0x000A:
                        result = "CheckDiscAdapter";
                        break;

                    default:
                        result =  "UNKNOWN!";
                        break;
                }
                break;

            default:
                break;
        }
        return result;
    }

    /// <summary>
    /// Maps a simple status code to a resource text and a colour, written through the two ref
    /// parameters; nothing is returned or logged. The codes follow MachineSimpleStatusEnum, so
    /// status 2 gives OrangeRed with the Busy text and 4 gives Green with the Finish text. For
    /// UNKNOWN type both ref values keep what the caller passed in.
    /// </summary>
    public void GetMachineStatusString(int status, ref string machineStatusString, ref Color colorString)
    {
        switch (m_controllerType)
        {
            case MachineTypeEnum.DWX52D:
                switch (status)
                {
                    case 0:
                        colorString = Color.Red;
                        machineStatusString = Properties.Resources.MachineStatusEvent_Offline;
                        break;

                    case 1:
                        colorString = Color.Green;
                        machineStatusString = Properties.Resources.MachineStatusEvent_Ready;
                        break;

                    case 2:
                        colorString = Color.OrangeRed;
                        machineStatusString = Properties.Resources.MachineStatusEvent_Busy;
                        break;

                    case 3:
                        colorString = Color.Orange;
                        machineStatusString = Properties.Resources.MachineStatusEvent_Pause;
                        break;

                    case 4:
                        colorString = Color.Green;
                        machineStatusString = Properties.Resources.MachineStatusEvent_Finish;
                        break;

                    case 5:
                        colorString = Color.Red;
                        machineStatusString = Properties.Resources.MachineStatusEvent_Error;
                        break;

                    case 6:
                        colorString = Color.Orange;
                        machineStatusString = Properties.Resources.MachineStatusEvent_CoverOpen;
                        break;

                    // int.MaxValue is handled as its own case with the NotConnected text, separate
                    // from 0 (offline); any other unmapped value gets the Unknown text in red.
                    case int.MaxValue:
                        colorString = Color.Red;
                        machineStatusString = Properties.Resources.MachineStatusEvent_NotConnected;
                        break;

                    default:
                        colorString = Color.Red;
                        machineStatusString = Properties.Resources.MachineStatusEvent_Unknown;
                        break;
                }
                break;

            case MachineTypeEnum.DWX52DC:
                switch (status)
                {
                    case 0:
                        colorString = Color.Red;
                        machineStatusString = Properties.Resources.MachineStatusEvent_Offline;
                        break;

                    case 1:
                        colorString = Color.Green;
                        machineStatusString = Properties.Resources.MachineStatusEvent_Ready;
                        break;

                    case 2:
                        colorString = Color.OrangeRed;
                        machineStatusString = Properties.Resources.MachineStatusEvent_Busy;
                        break;

                    case 3:
                        colorString = Color.Orange;
                        machineStatusString = Properties.Resources.MachineStatusEvent_Pause;
                        break;

                    case 4:
                        colorString = Color.Green;
                        machineStatusString = Properties.Resources.MachineStatusEvent_Finish;
                        break;

                    case 5:
                        colorString = Color.Red;
                        machineStatusString = Properties.Resources.MachineStatusEvent_Error;
                        break;

                    case 6:
                        colorString = Color.Orange;
                        machineStatusString = Properties.Resources.MachineStatusEvent_CoverOpen;
                        break;

                    case int.MaxValue:
                        colorString = Color.Red;
                        machineStatusString = Properties.Resources.MachineStatusEvent_NotConnected;
                        break;

                    default:
                        colorString = Color.Red;
                        machineStatusString = Properties.Resources.MachineStatusEvent_Unknown;
                        break;
                }
                break;

            case MachineTypeEnum.DWX52DCi:
                switch (status)
                {
                    case 0:
                        colorString = Color.Red;
                        machineStatusString = Properties.Resources.MachineStatusEvent_Offline;
                        break;

                    case 1:
                        colorString = Color.Green;
                        machineStatusString = Properties.Resources.MachineStatusEvent_Ready;
                        break;

                    case 2:
                        colorString = Color.OrangeRed;
                        machineStatusString = Properties.Resources.MachineStatusEvent_Busy;
                        break;

                    case 3:
                        colorString = Color.Orange;
                        machineStatusString = Properties.Resources.MachineStatusEvent_Pause;
                        break;

                    case 4:
                        colorString = Color.Green;
                        machineStatusString = Properties.Resources.MachineStatusEvent_Finish;
                        break;

                    case 5:
                        colorString = Color.Red;
                        machineStatusString = Properties.Resources.MachineStatusEvent_Error;
                        break;

                    case 6:
                        colorString = Color.Orange;
                        machineStatusString = Properties.Resources.MachineStatusEvent_CoverOpen;
                        break;

                    case int.MaxValue:
                        colorString = Color.Red;
                        machineStatusString = Properties.Resources.MachineStatusEvent_NotConnected;
                        break;

                    default:
                        colorString = Color.Red;
                        machineStatusString = Properties.Resources.MachineStatusEvent_Unknown;
                        break;
                }
                break;

            default:
                break;
        }
    }

    /// <summary>
    /// Maps an operation status code to a resource text and a colour through the ref parameters,
    /// using the same table for all three models: 4 gives Blue with the Milling text and 7 gives
    /// YellowGreen with the Finish text. Nothing is returned or logged, and for UNKNOWN type both
    /// ref values keep the caller's values.
    /// </summary>
    public void GetOperationStatusString(int status, ref string operationStatusString, ref Color colorString)
    {
        switch (m_controllerType)
        {
            case MachineTypeEnum.DWX52D:
                switch (status)
                {
                    case 0:
                        colorString = Color.Red;
                        operationStatusString = Properties.Resources.OperationStatus_Offline;
                        break;

                    case 1:
                        colorString = Color.Orange;
                        operationStatusString = Properties.Resources.OperationStatus_Initializing;
                        break;

                    case 2:
                        colorString = Color.Green;
                        operationStatusString = Properties.Resources.OperationStatus_Ready;
                        break;

                    case 3:
                        colorString = Color.Red;
                        operationStatusString = Properties.Resources.OperationStatus_Error;
                        break;

                    case 4:
                        colorString = Color.Blue;
                        operationStatusString = Properties.Resources.OperationStatus_Milling;
                        break;

                    case 5:
                        colorString = Color.Orange;
                        operationStatusString = Properties.Resources.OperationStatus_Pause;
                        break;

                    case 6:
                        colorString = Color.Orange;
                        operationStatusString = Properties.Resources.OperationStatus_Canceling;
                        break;

                    case 7:
                        colorString = Color.YellowGreen;
                        operationStatusString = Properties.Resources.OperationStatus_Finish;
                        break;

                    case 8:
                        colorString = Color.Orange;
                        operationStatusString = Properties.Resources.OperationStatus_Maintenance;
                        break;

                    // As in GetMachineStatusString, int.MaxValue selects the NotConnected text and
                    // any other unmapped code the Unknown text, both in red.
                    case int.MaxValue:
                        colorString = Color.Red;
                        operationStatusString = Properties.Resources.OperationStatus_NotConnected;
                        break;

                    default:
                        colorString = Color.Red;
                        operationStatusString = Properties.Resources.OperationStatus_Unknown;
                        break;
                }
                break;

            case MachineTypeEnum.DWX52DC:
                switch (status)
                {
                    case 0:
                        colorString = Color.Red;
                        operationStatusString = Properties.Resources.OperationStatus_Offline;
                        break;

                    case 1:
                        colorString = Color.Orange;
                        operationStatusString = Properties.Resources.OperationStatus_Initializing;
                        break;

                    case 2:
                        colorString = Color.Green;
                        operationStatusString = Properties.Resources.OperationStatus_Ready;
                        break;

                    case 3:
                        colorString = Color.Red;
                        operationStatusString = Properties.Resources.OperationStatus_Error;
                        break;

                    case 4:
                        colorString = Color.Blue;
                        operationStatusString = Properties.Resources.OperationStatus_Milling;
                        break;

                    case 5:
                        colorString = Color.Orange;
                        operationStatusString = Properties.Resources.OperationStatus_Pause;
                        break;

                    case 6:
                        colorString = Color.Orange;
                        operationStatusString = Properties.Resources.OperationStatus_Canceling;
                        break;

                    case 7:
                        colorString = Color.YellowGreen;
                        operationStatusString = Properties.Resources.OperationStatus_Finish;
                        break;

                    case 8:
                        colorString = Color.Orange;
                        operationStatusString = Properties.Resources.OperationStatus_Maintenance;
                        break;

                    case int.MaxValue:
                        colorString = Color.Red;
                        operationStatusString = Properties.Resources.OperationStatus_NotConnected;
                        break;

                    default:
                        colorString = Color.Red;
                        operationStatusString = Properties.Resources.OperationStatus_Unknown;
                        break;
                }
                break;

            case MachineTypeEnum.DWX52DCi:
                switch (status)
                {
                    case 0:
                        colorString = Color.Red;
                        operationStatusString = Properties.Resources.OperationStatus_Offline;
                        break;

                    case 1:
                        colorString = Color.Orange;
                        operationStatusString = Properties.Resources.OperationStatus_Initializing;
                        break;

                    case 2:
                        colorString = Color.Green;
                        operationStatusString = Properties.Resources.OperationStatus_Ready;
                        break;

                    case 3:
                        colorString = Color.Red;
                        operationStatusString = Properties.Resources.OperationStatus_Error;
                        break;

                    case 4:
                        colorString = Color.Blue;
                        operationStatusString = Properties.Resources.OperationStatus_Milling;
                        break;

                    case 5:
                        colorString = Color.Orange;
                        operationStatusString = Properties.Resources.OperationStatus_Pause;
                        break;

                    case 6:
                        colorString = Color.Orange;
                        operationStatusString = Properties.Resources.OperationStatus_Canceling;
                        break;

                    case 7:
                        colorString = Color.YellowGreen;
                        operationStatusString = Properties.Resources.OperationStatus_Finish;
                        break;

                    case 8:
                        colorString = Color.Orange;
                        operationStatusString = Properties.Resources.OperationStatus_Maintenance;
                        break;

                    case int.MaxValue:
                        colorString = Color.Red;
                        operationStatusString = Properties.Resources.OperationStatus_NotConnected;
                        break;

                    default:
                        colorString = Color.Red;
                        operationStatusString = Properties.Resources.OperationStatus_Unknown;
                        break;
                }
                break;

            default:
                break;
        }
    }

    /// <summary>
    /// Returns a fixed per-model integer for each MachineGenericEnum key, with -1 where the model
    /// has no value. For example JOB_NAME_MAX_LENGTH is 32 only on DWX52DC, DISC_ADAPTER_STOCK_SIZE
    /// is 6 on DWX52DC and DWX52DCi but -1 on DWX52D, and AUTOMATIC_CORRECTION_NECESSARY_TIME is
    /// 540 on DWX52D, -1 on DWX52DC and 900 on DWX52DCi. Nothing calls the library or the log.
    /// </summary>
    public int GetGenericEnum(MachineGenericEnum machineEnum)
    {
        // UNKNOWN type never enters a model switch, so every key returns this -1.
        int res = -1;
        switch (m_controllerType)
        {
            case MachineTypeEnum.DWX52D:
                switch (machineEnum)
                {
                    case MachineGenericEnum.TOOL_STOCK_SIZE:
                        res = 16;
                        break;
                    case MachineGenericEnum.TOOL_TYPE_SIZE:
                        res = 21;
                        break;
                    case MachineGenericEnum.SAME_TOOL_TYPE_SIZE:
                        res = 3;
                        break;
                    case MachineGenericEnum.TOOL_NAME_MAX_LENGTH:
                        res = 21;
                        break;
                    case MachineGenericEnum.JOB_NAME_MAX_LENGTH:
                        // -1 marks a key without a value for this model, the same marker the
                        // default case uses.
                        res = -1;
                        break;
                    case MachineGenericEnum.CLEANING_TOOL_NUMBER:
                        res = 21;
                        break;
                    case MachineGenericEnum.CLEANING_TOOL_STOCKER_NUMBER:
                        res = 16;
                        break;
                    case MachineGenericEnum.DISC_ADAPTER_STOCK_SIZE:
                        res = -1;
                        break;
                    case MachineGenericEnum.DISC_ADAPTER_NAME_MAX_LENGTH:
                        res = -1;
                        break;
                    case MachineGenericEnum.SYSTEM_REPORT_MAX_LENGTH:
                        res = 4096;
                        break;
                    // These two times have no value on DWX52DC, which returns -1 for both below.
                    case MachineGenericEnum.AUTOMATIC_CORRECTION_NECESSARY_TIME:
                        res = 540;
                        break;
                    case MachineGenericEnum.SPINDLE_RUN_IN_NECESSARY_TIME:
                        res = 3600;
                        break;
                    default:
                        res = -1;
                        break;
                }
                break;

            case MachineTypeEnum.DWX52DC:
                switch (machineEnum)
                {
                    case MachineGenericEnum.TOOL_STOCK_SIZE:
                        res = 16;
                        break;
                    case MachineGenericEnum.TOOL_TYPE_SIZE:
                        res = 21;
                        break;
                    case MachineGenericEnum.SAME_TOOL_TYPE_SIZE:
                        res = 3;
                        break;
                    case MachineGenericEnum.TOOL_NAME_MAX_LENGTH:
                        res = 21;
                        break;
                    case MachineGenericEnum.JOB_NAME_MAX_LENGTH:
                        res = 32;
                        break;
                    case MachineGenericEnum.CLEANING_TOOL_NUMBER:
                        res = 21;
                        break;
                    case MachineGenericEnum.CLEANING_TOOL_STOCKER_NUMBER:
                        res = 16;
                        break;
                    case MachineGenericEnum.DISC_ADAPTER_STOCK_SIZE:
                        res = 6;
                        break;
                    case MachineGenericEnum.DISC_ADAPTER_NAME_MAX_LENGTH:
                        res = 21;
                        break;
                    case MachineGenericEnum.SYSTEM_REPORT_MAX_LENGTH:
                        res = 16384;
                        break;
                    case MachineGenericEnum.AUTOMATIC_CORRECTION_NECESSARY_TIME:
                        res = -1;
                        break;
                    case MachineGenericEnum.SPINDLE_RUN_IN_NECESSARY_TIME:
                        res = -1;
                        break;
                    default:
                        res = -1;
                        break;
                }
                break;

            case MachineTypeEnum.DWX52DCi:
                switch (machineEnum)
                {
                    case MachineGenericEnum.TOOL_STOCK_SIZE:
                        res = 16;
                        break;
                    case MachineGenericEnum.TOOL_TYPE_SIZE:
                        res = 21;
                        break;
                    case MachineGenericEnum.SAME_TOOL_TYPE_SIZE:
                        res = 3;
                        break;
                    case MachineGenericEnum.TOOL_NAME_MAX_LENGTH:
                        res = 21;
                        break;
                    case MachineGenericEnum.JOB_NAME_MAX_LENGTH:
                        res = -1;
                        break;
                    case MachineGenericEnum.CLEANING_TOOL_NUMBER:
                        res = 21;
                        break;
                    case MachineGenericEnum.CLEANING_TOOL_STOCKER_NUMBER:
                        res = 16;
                        break;
                    case MachineGenericEnum.DISC_ADAPTER_STOCK_SIZE:
                        res = 6;
                        break;
                    case MachineGenericEnum.DISC_ADAPTER_NAME_MAX_LENGTH:
                        res = 21;
                        break;
                    case MachineGenericEnum.SYSTEM_REPORT_MAX_LENGTH:
                        res = 16384;
                        break;
                    case MachineGenericEnum.AUTOMATIC_CORRECTION_NECESSARY_TIME:
                        res = 900;
                        break;
                    case MachineGenericEnum.SPINDLE_RUN_IN_NECESSARY_TIME:
                        res = 3600;
                        break;
                    default:
                        res = -1;
                        break;
                }
                break;
            default:
                break;
        }

        return res;
    }

    /// <summary>
    /// Translates a MachineSimpleStatusEnum member into the model's numeric code, which for all
    /// three models equals the member's declared position, 0 to 6. UNKNOWN type returns -1.
    /// </summary>
    public int GetSimpleStatusEnum(MachineSimpleStatusEnum simpleStatusEnum)
    {
        int nRet = -1;

        switch (m_controllerType)
        {
            case MachineTypeEnum.DWX52D:
                switch (simpleStatusEnum)
                {
                    case MachineSimpleStatusEnum.SIMPLESTATUS_OFFLINE:
                        nRet = 0;
                        break;
                    case MachineSimpleStatusEnum.SIMPLESTATUS_READY:
                        nRet = 1;
                        break;
                    case MachineSimpleStatusEnum.SIMPLESTATUS_BUSY:
                        nRet = 2;
                        break;
                    case MachineSimpleStatusEnum.SIMPLESTATUS_PAUSE:
                        nRet = 3;
                        break;
                    case MachineSimpleStatusEnum.SIMPLESTATUS_FINISH:
                        nRet = 4;
                        break;
                    case MachineSimpleStatusEnum.SIMPLESTATUS_ERROR:
                        nRet = 5;
                        break;
                    case MachineSimpleStatusEnum.SIMPLESTATUS_COVEROPEN:
                        nRet = 6;
                        break;
                    // Reached only for a value outside the declared members, for example
                    // (MachineSimpleStatusEnum)9, which returns 0, the offline code.
                    default:
                        nRet = 0;
                        break;
                }
                break;

            case MachineTypeEnum.DWX52DC:
                switch (simpleStatusEnum)
                {
                    case MachineSimpleStatusEnum.SIMPLESTATUS_OFFLINE:
                        nRet = 0;
                        break;
                    case MachineSimpleStatusEnum.SIMPLESTATUS_READY:
                        nRet = 1;
                        break;
                    case MachineSimpleStatusEnum.SIMPLESTATUS_BUSY:
                        nRet = 2;
                        break;
                    case MachineSimpleStatusEnum.SIMPLESTATUS_PAUSE:
                        nRet = 3;
                        break;
                    case MachineSimpleStatusEnum.SIMPLESTATUS_FINISH:
                        nRet = 4;
                        break;
                    case MachineSimpleStatusEnum.SIMPLESTATUS_ERROR:
                        nRet = 5;
                        break;
                    case MachineSimpleStatusEnum.SIMPLESTATUS_COVEROPEN:
                        nRet = 6;
                        break;
                    default:
                        nRet = 0;
                        break;
                }
                break;

            case MachineTypeEnum.DWX52DCi:
                switch (simpleStatusEnum)
                {
                    case MachineSimpleStatusEnum.SIMPLESTATUS_OFFLINE:
                        nRet = 0;
                        break;
                    case MachineSimpleStatusEnum.SIMPLESTATUS_READY:
                        nRet = 1;
                        break;
                    case MachineSimpleStatusEnum.SIMPLESTATUS_BUSY:
                        nRet = 2;
                        break;
                    case MachineSimpleStatusEnum.SIMPLESTATUS_PAUSE:
                        nRet = 3;
                        break;
                    case MachineSimpleStatusEnum.SIMPLESTATUS_FINISH:
                        nRet = 4;
                        break;
                    case MachineSimpleStatusEnum.SIMPLESTATUS_ERROR:
                        nRet = 5;
                        break;
                    case MachineSimpleStatusEnum.SIMPLESTATUS_COVEROPEN:
                        nRet = 6;
                        break;
                    default:
                        nRet = 0;
                        break;
                }
                break;
            default:
                break;
        }

        return nRet;
    }

    /// <summary>
    /// Translates a MachineOperationStatusEnum member into the model's numeric code with the same
    /// table for all three models, for example OPERATIONSTATUS_MILLING to 4 and
    /// OPERATIONSTATUS_MAINTENANCE to 8. These switches have no default, so any member without a
    /// case, and UNKNOWN type, returns -1.
    /// </summary>
    public int GetOperationStatusEnum(MachineOperationStatusEnum operationStatusEnum)
    {
        int nRet = -1;

        switch (m_controllerType)
        {
            case MachineTypeEnum.DWX52D:
                switch (operationStatusEnum)
                {
                    case MachineOperationStatusEnum.OPERATIONSTATUS_OFFLINE:
                        nRet = 0;
                        break;
                    case MachineOperationStatusEnum.OPERATIONSTATUS_INITIAL:
                        nRet = 1;
                        break;
                    case MachineOperationStatusEnum.OPERATIONSTATUS_READY:
                        nRet = 2;
                        break;
                    case MachineOperationStatusEnum.OPERATIONSTATUS_ERROR:
                        nRet = 3;
                        break;
                    case MachineOperationStatusEnum.OPERATIONSTATUS_MILLING:
                        nRet = 4;
                        break;
                    case MachineOperationStatusEnum.OPERATIONSTATUS_PAUSE:
                        nRet = 5;
                        break;
                    // FINISH maps to 7 here, the code GetOperationStatusString shows as Finish.
                    case MachineOperationStatusEnum.OPERATIONSTATUS_FINISH:
                        nRet = 7;
                        break;
                    case MachineOperationStatusEnum.OPERATIONSTATUS_MAINTENANCE:
                        nRet = 8;
                        break;
                }
                break;

            case MachineTypeEnum.DWX52DC:
                switch (operationStatusEnum)
                {
                    case MachineOperationStatusEnum.OPERATIONSTATUS_OFFLINE:
                        nRet = 0;
                        break;
                    case MachineOperationStatusEnum.OPERATIONSTATUS_INITIAL:
                        nRet = 1;
                        break;
                    case MachineOperationStatusEnum.OPERATIONSTATUS_READY:
                        nRet = 2;
                        break;
                    case MachineOperationStatusEnum.OPERATIONSTATUS_ERROR:
                        nRet = 3;
                        break;
                    case MachineOperationStatusEnum.OPERATIONSTATUS_MILLING:
                        nRet = 4;
                        break;
                    case MachineOperationStatusEnum.OPERATIONSTATUS_PAUSE:
                        nRet = 5;
                        break;
                    case MachineOperationStatusEnum.OPERATIONSTATUS_FINISH:
                        nRet = 7;
                        break;
                    case MachineOperationStatusEnum.OPERATIONSTATUS_MAINTENANCE:
                        nRet = 8;
                        break;
                }
                break;

            case MachineTypeEnum.DWX52DCi:
                switch (operationStatusEnum)
                {
                    case MachineOperationStatusEnum.OPERATIONSTATUS_OFFLINE:
                        nRet = 0;
                        break;
                    case MachineOperationStatusEnum.OPERATIONSTATUS_INITIAL:
                        nRet = 1;
                        break;
                    case MachineOperationStatusEnum.OPERATIONSTATUS_READY:
                        nRet = 2;
                        break;
                    case MachineOperationStatusEnum.OPERATIONSTATUS_ERROR:
                        nRet = 3;
                        break;
                    case MachineOperationStatusEnum.OPERATIONSTATUS_MILLING:
                        nRet = 4;
                        break;
                    case MachineOperationStatusEnum.OPERATIONSTATUS_PAUSE:
                        nRet = 5;
                        break;
                    case MachineOperationStatusEnum.OPERATIONSTATUS_FINISH:
                        nRet = 7;
                        break;
                    case MachineOperationStatusEnum.OPERATIONSTATUS_MAINTENANCE:
                        nRet = 8;
                        break;
                }
                break;
            default:
                break;
        }

        return nRet;
    }

    /// <summary>
    /// Translates a single MachineAutomaticCorrectionOption flag into its numeric value, 0, 1, 2 or
    /// 4, identically for all three models. A combined value such as CLEAR_MANUAL | CLEAR_FIRST (3)
    /// matches no case and returns -1, so a combined optionList has to be built by OR-ing
    /// single-flag results. UNKNOWN type also returns -1.
    /// </summary>
    public int GetAutomaticCorrectionOptionEnum(MachineAutomaticCorrectionOption automaticCorrectionOption)
    {
        int nRet = -1;

        switch (m_controllerType)
        {
            case MachineTypeEnum.DWX52D:
                switch (automaticCorrectionOption)
                {
                    case MachineAutomaticCorrectionOption.AUTOMATIC_CORRECTION_OPTION_NONE:
                        nRet = 0;
                        break;
                    case MachineAutomaticCorrectionOption.AUTOMATIC_CORRECTION_OPTION_CLEAR_MANUAL:
                        nRet = 1;
                        break;
                    case MachineAutomaticCorrectionOption.AUTOMATIC_CORRECTION_OPTION_CLEAR_FIRST:
                        nRet = 2;
                        break;
                    case MachineAutomaticCorrectionOption.AUTOMATIC_CORRECTION_OPTION_DETAIL_PROCESS_LOG:
                        nRet = 4;
                        break;
                }
                break;

            case MachineTypeEnum.DWX52DC:
                switch (automaticCorrectionOption)
                {
                    case MachineAutomaticCorrectionOption.AUTOMATIC_CORRECTION_OPTION_NONE:
                        nRet = 0;
                        break;
                    case MachineAutomaticCorrectionOption.AUTOMATIC_CORRECTION_OPTION_CLEAR_MANUAL:
                        nRet = 1;
                        break;
                    case MachineAutomaticCorrectionOption.AUTOMATIC_CORRECTION_OPTION_CLEAR_FIRST:
                        nRet = 2;
                        break;
                    case MachineAutomaticCorrectionOption.AUTOMATIC_CORRECTION_OPTION_DETAIL_PROCESS_LOG:
                        nRet = 4;
                        break;
                }
                break;

            case MachineTypeEnum.DWX52DCi:
                switch (automaticCorrectionOption)
                {
                    case MachineAutomaticCorrectionOption.AUTOMATIC_CORRECTION_OPTION_NONE:
                        nRet = 0;
                        break;
                    case MachineAutomaticCorrectionOption.AUTOMATIC_CORRECTION_OPTION_CLEAR_MANUAL:
                        nRet = 1;
                        break;
                    case MachineAutomaticCorrectionOption.AUTOMATIC_CORRECTION_OPTION_CLEAR_FIRST:
                        nRet = 2;
                        break;
                    case MachineAutomaticCorrectionOption.AUTOMATIC_CORRECTION_OPTION_DETAIL_PROCESS_LOG:
                        nRet = 4;
                        break;
                }
                break;
            default:
                break;
        }

        return nRet;
    }
    #endregion
}
