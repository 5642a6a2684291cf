/*
 * Wraps three static API classes, IDWX52DController, IDWX52DCController and IDWX52DCiController,
 * behind one object. In every method a switch on m_controllerType decides which class gets the
 * call. A session picks the model, either through the type constructor or the _machineName setter,
 * and loads that model's library with LoadDefault. CreateController then stores the handle index
 * m_controllerArrayRefIndex, which every later per-machine call passes as its last argument. After
 * almost every API call, WriteLogFileSync appends the function name, the parameter values and the
 * result to a per-process log file under a per-instance writer lock. Byte results become Boolean
 * (nonzero means true), and strings are read from char buffers up to the length the API reports.
 * The remaining methods turn API status, sequence and generic constants into local enums,
 * localized text and colors.
 */
using System;
using System.Runtime.InteropServices;
using System.Text;
using System.Threading;
using System.Collections.Generic;
using System.IO;
using System.Drawing;
using System.Diagnostics;
// Class that handles all interactions with the DWX-52D, DWX-52DC and DWX-52DCi machines and logs every API call.
public class machineController
{
    /// <summary>
    /// Selects which API class receives each call. UNKNOWN (-1) is the starting value, and no
    /// dispatch switch in this class has a case for it. While it is set, every device method skips
    /// the API and returns its default: false, 0, "NOT_SET" or "UNKNOWN", with ref arguments left
    /// holding the caller's own values.
    /// </summary>
    public enum machineTypeEnum
    {
        UNKNOWN = -1,
        DWX52D = 0,
        DWX52DC = 1,
        DWX52DCi = 2
    };

    /// <summary>
    /// Model-independent keys for the size and time constants that each API class exposes under its
    /// GENERIC enum. getGenericEnum translates one key for the current model and returns -1 where
    /// that model defines no such constant.
    /// </summary>
    public enum machineGenericEnum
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
    };

    /// <summary>
    /// Local simple-status codes. GetMachineStatusString writes them into machineStatusType, and
    /// getSimpleStatusEnum converts them back into the current model's SIMPLESTATUS numbers. No
    /// member stands for NOT_CONNECTED; that case carries the API's own number instead.
    /// </summary>
    public enum machineSimpleStatusEnum
    {
        SIMPLESTATUS_OFFLINE,
        SIMPLESTATUS_READY,
        SIMPLESTATUS_BUSY,
        SIMPLESTATUS_PAUSE,
        SIMPLESTATUS_FINISH,
        SIMPLESTATUS_ERROR,
        SIMPLESTATUS_COVEROPEN,
    };

    /// <summary>
    /// Local operation-status codes. GetOperationStatusString writes them, and
    /// getOperationStatusEnum converts them back into the model's OPERATIONSTATUS numbers. As with
    /// the simple status, no local member covers NOT_CONNECTED.
    /// </summary>
    public enum machineOperationStatusEnum
    {
        OPERATIONSTATUS_OFFLINE,
        OPERATIONSTATUS_INITIAL,
        OPERATIONSTATUS_READY,
        OPERATIONSTATUS_ERROR,
        OPERATIONSTATUS_MILLING,
        OPERATIONSTATUS_PAUSE,
        OPERATIONSTATUS_CANCELING,
        OPERATIONSTATUS_FINISH,
        OPERATIONSTATUS_MAINTENANCE,
    }

    /// <summary>
    /// Local names for the automatic-correction options. getAutomaticCorrectionOptionEnum
    /// translates one member into the value the current model's AUTOMATIC_CORRECTION_OPTION enum
    /// uses. That value can then be passed to BeginAutomaticCorrection as its optionList.
    /// </summary>
    public enum machineAutomaticCorrectionOption
    {
        AUTOMATIC_CORRECTION_OPTION_NONE,
        AUTOMATIC_CORRECTION_OPTION_CLEAR_MANUAL,
        AUTOMATIC_CORRECTION_OPTION_CLEAR_FIRST,
        /// <summary>
        /// NONE, CLEAR_MANUAL and CLEAR_FIRST take the implicit values 0, 1 and 2. This member is
        /// set to 4 explicitly, so no member has the value 3.
        /// </summary>
        AUTOMATIC_CORRECTION_OPTION_DETAIL_PROCESS_LOG = 4
    }

    /// <summary>
    /// Name of the machine this object targets. It is logged with every entry and sent to
    /// CreateController. Assigning through _machineName also picks the model, but CreateController
    /// and the copy constructor write this field directly and leave m_controllerType unchanged.
    /// </summary>
    private string m_machineName = "";
    /// <summary>
    /// Plain get/set over m_controllerType with no side effect. Setting it redirects later calls to
    /// another API class, but it neither loads that class's library nor touches m_APILoaded.
    /// </summary>
    public machineTypeEnum _controllerType
    {
        get { return m_controllerType; }
        set { m_controllerType = value; }
    }

    private machineTypeEnum m_controllerType = machineTypeEnum.UNKNOWN;

    /// <summary>
    /// Read-only view of the handle index that CreateController receives through its out argument.
    /// It reads 0 until a create call has written it.
    /// </summary>
    public UInt32 _controllerRefIndex
    {
        get { return m_controllerArrayRefIndex; }
    }

    /// <summary>
    /// Reading returns the stored name. Assigning also detects the model from the text and may load
    /// that model's library.
    /// </summary>
    public String _machineName
    {
        get { return m_machineName; }
        // The substring tests run from the longest model name to the shortest, because "DWX-52DCi"
        // contains "DWX-52DC", which contains "DWX-52D". Testing the short form first would
        // classify every machine as DWX52D. For example, a name containing "DWX-52DC" but not
        // "DWX-52DCi" fails the first test, passes the second and selects DWX52DC. A name with
        // none of the three substrings leaves m_controllerType as it was.
        set { m_machineName = value; if (m_machineName.IndexOf("DWX-52DCi") != -1)
            {
                m_controllerType = machineTypeEnum.DWX52DCi;
                // The library is loaded here only while m_APILoaded is false. The Byte this
                // LoadDefault returns is neither stored nor logged, so m_APILoaded keeps its
                // previous value.
                if (!m_APILoaded)
                    IDWX52DCiController.LoadDefault();
            }
            else if(m_machineName.IndexOf("DWX-52DC") != -1)
            {
                // Second-longest match; it is only reached once the "DWX-52DCi" test has failed.
                m_controllerType = machineTypeEnum.DWX52DC;
                if (!m_APILoaded)
                    IDWX52DCController.LoadDefault();
            }
            else if (m_machineName.IndexOf("DWX-52D") != -1)
            {
                // Shortest match, tested last, so it only catches names that contain neither
                // longer model name.
                m_controllerType = machineTypeEnum.DWX52D;
                if (!m_APILoaded)
                    IDWX52DController.LoadDefault();
            }
        }
    }

    /// <summary>
    /// Loaded flag for the API library. The type constructor sets it from the LoadDefault result,
    /// and a nonzero FreeDefault clears it. The public LoadDefault method and the _machineName
    /// setter only read it.
    /// </summary>
    private bool m_APILoaded;
    /// <summary>
    /// Handle index for this machine. CreateController writes it through an out argument, and every
    /// call that addresses a single machine passes it last. Calls that take no handle, such as
    /// EnumMachines or DeleteAllControllers, ignore it.
    /// </summary>
    private UInt32 m_controllerArrayRefIndex;
    /// <summary>
    /// Used only in writer mode, by WriteLogFileSync. Because each instance owns its own lock, it
    /// orders log writes only among threads that share this object. Other controller objects
    /// writing the same file do not wait on it.
    /// </summary>
    private ReaderWriterLock m_readerWriterLock = new ReaderWriterLock();

    /// <summary>
    /// Computed once per instance from the user temp folder, a LAB subfolder and the current
    /// process name. For example, a process named App logs to &lt;temp&gt;\LAB\App\APICallsLog.log.
    /// Every instance in one process therefore appends to the same file.
    /// </summary>
    private String logFileName = Path.GetTempPath() + "LAB\\" + Process.GetCurrentProcess().ProcessName + "\\APICallsLog.log";
    /// <summary>
    /// Counts log writes that ended in an exception, such as a lock timeout or an I/O error. It is
    /// only ever incremented, and the increment is atomic, so failures on parallel threads are not
    /// lost.
    /// </summary>
    private int writerTimeouts;

    /// <summary>
    /// Appends one entry for an API call. paramPassed may be null for calls without arguments, and
    /// _resultValue is the result already formatted as text. Any exception raised inside is caught
    /// at the bottom, so a logging failure never reaches the device wrapper that called it.
    /// </summary>
    private void WriteLogFileSync(String _functionName, List<string> paramPassed, String _resultValue)
    {
        try
        {
            // Waits up to Int32.MaxValue milliseconds for exclusive access. If the wait expires,
            // the ApplicationException it raises is caught below and counted in writerTimeouts.
            m_readerWriterLock.AcquireWriterLock(Int32.MaxValue);

            try
            {
                // Creates the LAB\<process> folder on the first write. CreateDirectory also
                // creates any missing parent folder.
                if (!Directory.Exists(Path.GetDirectoryName(logFileName)))
                    Directory.CreateDirectory(Path.GetDirectoryName(logFileName));

                // Creates an empty log file when none exists and closes the returned stream at
                // once, so no handle stays open before AppendText.
                if (!File.Exists(logFileName))
                    File.Create(logFileName).Close();

                String paramString = "";

                // The null test sits in the loop condition, so a null list yields an empty
                // parameter text rather than an exception. Labels start at 1. For ["3", "abc"],
                // paramString becomes " Param1: 3" and then " Param1: 3 Param2: abc".
                for (int i = 0; paramPassed != null && i < paramPassed.Count; i++)
                    paramString = String.Format("{0} Param{1}: {2}", paramString, i + 1, paramPassed[i]);

                // Each entry begins with a line break, a row of 25 '#' characters and another line
                // break. On the next line come the local time, the managed thread id, the machine
                // name, the function name, the parameter text and the result.
                String logEntry = String.Format("{0}#########################{1} {2} - THREAD ID: {3}: MACHINE NAME: {4} Function: {5} {6} Result: {7}",
                    Environment.NewLine, Environment.NewLine, DateTime.Now, Thread.CurrentThread.ManagedThreadId, m_machineName, _functionName, paramString, _resultValue);

                // The file is reopened for every entry. Closing the writer right after the single
                // Write flushes the entry to disk before the lock is released.
                StreamWriter writer = File.AppendText(logFileName);
                TextWriter.Synchronized(writer).Write(logEntry);
                writer.Close();
            }
            finally
            {
                // Releasing in finally means an I/O exception cannot leave the writer lock held,
                // which would block every later log write from this object.
                m_readerWriterLock.ReleaseWriterLock();
            }
        }
        catch (Exception)
        {
            // Every failure ends here, and only the counter records it; the caller of the wrapper
            // sees nothing.
            Interlocked.Increment(ref writerTimeouts);
        }
    }

    /// <summary>
    /// Copies only the model and the name, writing the fields directly so no library is loaded and
    /// no entry is logged. m_APILoaded starts false and the handle index starts at 0. The copy
    /// therefore passes index 0 to per-machine calls until its own CreateController sets the index.
    /// </summary>
    public machineController(machineController machController)
    {
        m_controllerType = machController._controllerType;
        m_machineName    = machController._machineName;
    }
    /// <summary>
    /// Loads the chosen model's API library, stores the outcome in m_APILoaded and logs it as
    /// LoadDefault. With UNKNOWN no case runs, loadDefault stays 0, m_APILoaded is false and the
    /// log shows 0.
    /// </summary>
    public machineController(machineTypeEnum controllerType)
    {
        Byte loadDefault = 0;
        m_controllerType = controllerType;

        switch (m_controllerType)
        {

            case machineTypeEnum.DWX52D:
                loadDefault = IDWX52DController.LoadDefault();
                break;
            case machineTypeEnum.DWX52DC:
                loadDefault = IDWX52DCController.LoadDefault();
                break;

            case machineTypeEnum.DWX52DCi:
                loadDefault = IDWX52DCiController.LoadDefault();
                break;
        }

        // Convert.ToBoolean on a Byte is true for any nonzero value, so a result of 1 or 255 both
        // count as loaded.
        m_APILoaded = Convert.ToBoolean(loadDefault);
        WriteLogFileSync("LoadDefault", null, String.Format("{0}", loadDefault));
    }
    /// <summary>
    /// Treats any nonzero simple-status value as connected. Only a 0 from the API, or the UNKNOWN
    /// model (which makes no call), gives false. The entry is logged under the name
    /// GetSimpleStatus, the same name the GetSimpleStatus wrapper uses, so the two cannot be told
    /// apart in the log.
    /// </summary>
    public Boolean isConnected()
    {
        Boolean isConnected = false;
        UInt32 retVal = 0;

        switch (m_controllerType)
        {
            case machineTypeEnum.DWX52D:
                retVal = IDWX52DController.GetSimpleStatus(m_controllerArrayRefIndex);
                break;
            case machineTypeEnum.DWX52DC:
                retVal = IDWX52DCController.GetSimpleStatus(m_controllerArrayRefIndex);
                break;
            case machineTypeEnum.DWX52DCi:
                retVal = IDWX52DCiController.GetSimpleStatus(m_controllerArrayRefIndex);
                break;
        }

        WriteLogFileSync("GetSimpleStatus", null, String.Format("{0}", retVal));

        // The raw status is reduced to zero versus nonzero; which nonzero status the machine
        // reported is logged above but not returned.
        if (retVal != 0)
            isConnected = true;

        return isConnected;
    }
    /// <summary>
    /// Calls the model's LoadDefault only while m_APILoaded is false, and returns that call's
    /// result. The result is logged but not written back to m_APILoaded. When the flag is already
    /// true, the API is not called, and true is both logged and returned.
    /// </summary>
    public Boolean LoadDefault()
    {
        if (!m_APILoaded)
        {
            Byte loadDefault = 0;

            switch (m_controllerType)
            {

                case machineTypeEnum.DWX52D:
                    loadDefault = IDWX52DController.LoadDefault();
                    break;
                case machineTypeEnum.DWX52DC:
                    loadDefault = IDWX52DCController.LoadDefault();
                    break;

                case machineTypeEnum.DWX52DCi:
                    loadDefault = IDWX52DCiController.LoadDefault();
                    break;
            }

            WriteLogFileSync("LoadDefault", null, String.Format("{0}", loadDefault));
            return (Convert.ToBoolean(loadDefault));
        }
        else
        {
            // This log result is formatted from a Boolean, so it reads True instead of the numeric
            // code that the loading branch logs.
            WriteLogFileSync("LoadDefault", null, String.Format("{0}", m_APILoaded));
            return (m_APILoaded);
        }
            
    }
    /// <summary>
    /// A successful unload resets m_APILoaded, so a later LoadDefault loads the library again.
    /// </summary>
    public Boolean FreeDefault()
    {
        // With UNKNOWN no unload call runs, freeDefault stays 0, the flag is untouched and false
        // is returned.
        Byte freeDefault = 0;
        switch (m_controllerType)
        {
            case machineTypeEnum.DWX52D:
                freeDefault = IDWX52DController.FreeDefault();
                break;

            case machineTypeEnum.DWX52DC:
                freeDefault = IDWX52DCController.FreeDefault();
                break;

            case machineTypeEnum.DWX52DCi:
                freeDefault = IDWX52DCiController.FreeDefault();
                break;

        }

        if (Convert.ToBoolean(freeDefault))
            m_APILoaded = false;

        WriteLogFileSync("FreeDefault", null, String.Format("{0}", freeDefault));
        return (Convert.ToBoolean(freeDefault));
    }
    /// <summary>
    /// Reads the version as a UTF-16 string from the pointer the API returns. PtrToStringUni stops
    /// at the first null character. With UNKNOWN the text "NOT_SET" is returned and logged.
    /// </summary>
    public String GetAPIVersion()
    {
        String retVal = "NOT_SET";

        switch (m_controllerType)
        {
            case machineTypeEnum.DWX52D:
                retVal = Marshal.PtrToStringUni(IDWX52DController.GetAPIVersion());
                break;

            case machineTypeEnum.DWX52DC:
                retVal = Marshal.PtrToStringUni(IDWX52DCController.GetAPIVersion());
                break;

            case machineTypeEnum.DWX52DCi:
                retVal = Marshal.PtrToStringUni(IDWX52DCiController.GetAPIVersion());
                break;
        }

        WriteLogFileSync("GetAPIVersion", null, String.Format("{0}", retVal));
        return (retVal);
    }
    /// <summary>
    /// Supplies a 0x100 (256) character buffer and keeps only the first strLengthReturned
    /// characters the API reports, so unused buffer space is dropped. A reported length above 256
    /// makes the String constructor throw ArgumentOutOfRangeException. The buffer is pinned for the
    /// call and released before logging.
    /// </summary>
    public String GetSupportFileDirectoryPath()
    {
        UInt32 supportPathBufferSize = 0x100;
        UInt32 strLengthReturned = 0;
        String retVal = "NOT_SET";

        var buffer = new char[supportPathBufferSize];
        GCHandle gcHan = GCHandle.Alloc(buffer, GCHandleType.Pinned);

        List<string> paramPassed = new List<string>
        {
            String.Format("{0}", buffer),
            String.Format("{0}", supportPathBufferSize)
        };

        switch (m_controllerType)
        {
            case machineTypeEnum.DWX52D:
                strLengthReturned = IDWX52DController.GetSupportFileDirectoryPath(buffer, supportPathBufferSize);
                // For example, a reported length of 12 keeps buffer[0] through buffer[11]; a
                // length of 0 gives an empty string rather than "NOT_SET".
                retVal = new String(buffer, 0, Convert.ToInt32(strLengthReturned));
                break;

            case machineTypeEnum.DWX52DC:
                strLengthReturned = IDWX52DCController.GetSupportFileDirectoryPath(buffer, supportPathBufferSize);
                retVal = new String(buffer, 0, Convert.ToInt32(strLengthReturned));
                break;

            case machineTypeEnum.DWX52DCi:
                strLengthReturned = IDWX52DCiController.GetSupportFileDirectoryPath(buffer, supportPathBufferSize);
                retVal = new String(buffer, 0, Convert.ToInt32(strLengthReturned));
                break;
        }

        gcHan.Free();

        WriteLogFileSync("GetSupportFileDirectoryPath", paramPassed, String.Format("{0}", retVal));
        return (retVal);
    }
    /// <summary>
    /// Returns the API's machine count as a signed value; with UNKNOWN it returns 0.
    /// CreateController calls this first and goes on to create a controller only when the count is
    /// greater than 0.
    /// </summary>
    public Int32 EnumMachines()
    {
        Int32 retVal = 0;

        switch (m_controllerType)
        {
            case machineTypeEnum.DWX52D:
                retVal = IDWX52DController.EnumMachines();
                break;

            case machineTypeEnum.DWX52DC:
                retVal = IDWX52DCController.EnumMachines();
                break;

            case machineTypeEnum.DWX52DCi:
                retVal = IDWX52DCiController.EnumMachines();
                break;
        }

        WriteLogFileSync("EnumMachines", null ,String.Format("{0}", retVal));
        return (retVal);
    }
    /// <summary>
    /// Reads the name stored at index into a 256-character buffer and keeps as many characters as
    /// the API reports. A reported length of 0 gives an empty string. The index is passed on
    /// unchanged; it is not checked here against the EnumMachines count.
    /// </summary>
    public String GetMachineName(Int32 index) 
    {
        UInt32 maxLength = 256;
        UInt32 number = 0;
        String retVal = "NOT_SET";

        var buffer = new char[maxLength];
        GCHandle gcHan = GCHandle.Alloc(buffer, GCHandleType.Pinned);

        List<string> paramPassed = new List<string>
        {
            String.Format("{0}", index),
            String.Format("{0}", buffer),
            String.Format("{0}", maxLength)
        };

        switch (m_controllerType)
        {
            case machineTypeEnum.DWX52D:
                number = IDWX52DController.GetMachineName(index, buffer, maxLength);
                retVal = new String(buffer, 0, Convert.ToInt32(number));
                break;

            case machineTypeEnum.DWX52DC:
                number = IDWX52DCController.GetMachineName(index, buffer, maxLength);
                retVal = new String(buffer, 0, Convert.ToInt32(number));
                break;

            case machineTypeEnum.DWX52DCi:
                number = IDWX52DCiController.GetMachineName(index, buffer, maxLength);
                retVal = new String(buffer, 0, Convert.ToInt32(number));
                break;
        }

        gcHan.Free();

        WriteLogFileSync("GetMachineName", paramPassed , String.Format("{0}", retVal));
        return (retVal);
    }
    /// <summary>
    /// Passes name to the API as a char array; a null name throws NullReferenceException at
    /// ToCharArray. The logged parameter is the name text, and the result is logged as the raw
    /// Byte.
    /// </summary>
    public Boolean IsValidMachineName(String name)
    {
        Byte retVal = 0;
        Char[] buffer = new char[256];
        GCHandle gcHan = GCHandle.Alloc(buffer, GCHandleType.Pinned);

        buffer = name.ToCharArray();

        List<string> paramPassed = new List<string>
        {
            String.Format("{0}", new String(buffer))
        };

        switch (m_controllerType)
        {
            case machineTypeEnum.DWX52D:
                retVal = IDWX52DController.IsValidMachineName(buffer);
                break;

            case machineTypeEnum.DWX52DC:
                // The DWX52DC case makes no API call and always reports the name as valid, so for
                // that model CreateController's validity gate always passes.
                retVal = 1;
                break;

            case machineTypeEnum.DWX52DCi:
                retVal = IDWX52DCiController.IsValidMachineName(buffer);
                break;
        }

        gcHan.Free();

        WriteLogFileSync("IsValidMachineName", paramPassed ,String.Format("{0}", retVal));
        return (Convert.ToBoolean(retVal));
    }
    /// <summary>
    /// An empty argument reuses the stored m_machineName, and when both are empty the method
    /// returns false with no API call and no log entry. A non-empty argument replaces the stored
    /// name by writing the field, so the model is not re-detected from it. A null argument throws
    /// at the Length check.
    /// </summary>
    public Boolean CreateController(String machineName) // this will call EnumMachines and IsValidMachineName function internally
    {
        Int32 maxLength = 256;
        Byte retVal = 0;
        Char[] buffer = new char[maxLength];

        if ((machineName.Length == 0) && (m_machineName.Length == 0))
            return (false);

        if (machineName.Length > 0)
            m_machineName = machineName;

        // Enumeration runs before validation and creation, and its count gates the create call in
        // each model case below. It also adds its own EnumMachines log entry.
        Int32 machinesFound = EnumMachines();

        GCHandle gcHan = GCHandle.Alloc(buffer, GCHandleType.Pinned);

        // The API receives the stored name as a fresh char array with no terminating null added
        // here.
        buffer = m_machineName.ToCharArray();

        List<string> paramPassed = new List<string>
        {
            String.Format("{0}", new String(buffer)),
        };

        // IsValidMachineName writes its own log entry. A full attempt therefore leaves three
        // entries, EnumMachines, IsValidMachineName and CreateController, in that order. If the
        // name is rejected, no create call is made and false is logged.
        if (IsValidMachineName(m_machineName))
        {
            switch (m_controllerType)
            {
                case machineTypeEnum.DWX52D:
                    // With no machines found retVal stays 0 and m_controllerArrayRefIndex keeps
                    // its previous value.
                    if (machinesFound > 0)
                        retVal = IDWX52DController.CreateController(buffer, out m_controllerArrayRefIndex);
                    break;

                case machineTypeEnum.DWX52DC:
                    if (machinesFound > 0)
                        retVal = IDWX52DCController.CreateController(buffer, out m_controllerArrayRefIndex);
                    break;

                case machineTypeEnum.DWX52DCi:
                    if (machinesFound > 0)
                        retVal = IDWX52DCiController.CreateController(buffer, out m_controllerArrayRefIndex);
                    break;
            }
        }
        gcHan.Free();
        WriteLogFileSync("CreateController", paramPassed, String.Format("{0}", retVal));
        return (Convert.ToBoolean(retVal));

    }
    /// <summary>
    /// Passes the current handle index to the model's DeleteController. The index field is not
    /// reset afterwards, so _controllerRefIndex still returns the old value.
    /// </summary>
    public Boolean DeleteController()
    {
        Byte retVal = 0;
        switch (m_controllerType)
        {
            case machineTypeEnum.DWX52D:
                    retVal = IDWX52DController.DeleteController(m_controllerArrayRefIndex);
                break;

            case machineTypeEnum.DWX52DC:
                    retVal = IDWX52DCController.DeleteController(m_controllerArrayRefIndex);
                break;

            case machineTypeEnum.DWX52DCi:
                    retVal = IDWX52DCiController.DeleteController(m_controllerArrayRefIndex);
                break;
        }

        WriteLogFileSync("DeleteController", null, String.Format("{0}", retVal));
        return (Convert.ToBoolean(retVal));
    }
    /// <summary>
    /// Takes no handle index, so it works at the API-class level rather than on this object's
    /// controller alone. m_controllerArrayRefIndex is left unchanged.
    /// </summary>
    public Boolean DeleteAllControllers()
    {
        Byte retVal = 0;
        switch (m_controllerType)
        {
            case machineTypeEnum.DWX52D:
                retVal = IDWX52DController.DeleteAllControllers();
                break;

            case machineTypeEnum.DWX52DC:
                retVal = IDWX52DCController.DeleteAllControllers();
                break;

            case machineTypeEnum.DWX52DCi:
                retVal = IDWX52DCiController.DeleteAllControllers();
                break;
        }

        WriteLogFileSync("DeleteAllControllers", null, String.Format("{0}", retVal));
        return (Convert.ToBoolean(retVal));
    }
    /// <summary>
    /// Returns the raw update counter the API reports for this handle, or 0 for UNKNOWN. The value
    /// is logged unchanged.
    /// </summary>
    public UInt32 GetUpdateCount()
    {
        UInt32 updateCountRetVal = 0;

        switch (m_controllerType)
        {
            case machineTypeEnum.DWX52D:
                updateCountRetVal = IDWX52DController.GetUpdateCount(m_controllerArrayRefIndex);
                break;

            case machineTypeEnum.DWX52DC:
                updateCountRetVal = IDWX52DCController.GetUpdateCount(m_controllerArrayRefIndex);
                break;

            case machineTypeEnum.DWX52DCi:
                updateCountRetVal = IDWX52DCiController.GetUpdateCount(m_controllerArrayRefIndex);
                break;
        }

        WriteLogFileSync("GetUpdateCount", null, String.Format("{0}", updateCountRetVal));
        return (updateCountRetVal);
    }
    /// <summary>
    /// Returns the raw value in the model's SIMPLESTATUS numbering, which GetMachineStatusString
    /// and GetMachineStatusMessageString interpret. It is 0 for UNKNOWN because no call is made.
    /// </summary>
    public UInt32 GetSimpleStatus()
    {
        UInt32 retVal = 0;
        switch (m_controllerType)
        {
            case machineTypeEnum.DWX52D:
                retVal = IDWX52DController.GetSimpleStatus(m_controllerArrayRefIndex);
                break;

            case machineTypeEnum.DWX52DC:
                retVal = IDWX52DCController.GetSimpleStatus(m_controllerArrayRefIndex);
                break;

            case machineTypeEnum.DWX52DCi:
                retVal = IDWX52DCiController.GetSimpleStatus(m_controllerArrayRefIndex);
                break;
        }

        WriteLogFileSync("GetSimpleStatus", null, String.Format("{0}", retVal));
        return (retVal);
    }
    /// <summary>
    /// Returns the raw value in the model's OPERATIONSTATUS numbering, which
    /// GetOperationStatusString turns into a local code, text and color. It is 0 for UNKNOWN.
    /// </summary>
    public UInt32 GetOperationStatus()
    {
        UInt32 retVal = 0;
        switch (m_controllerType)
        {
            case machineTypeEnum.DWX52D:
                retVal = IDWX52DController.GetOperationStatus(m_controllerArrayRefIndex);
                break;

            case machineTypeEnum.DWX52DC:
                retVal = IDWX52DCController.GetOperationStatus(m_controllerArrayRefIndex);
                break;

            case machineTypeEnum.DWX52DCi:
                retVal = IDWX52DCiController.GetOperationStatus(m_controllerArrayRefIndex);
                break;
        }

        WriteLogFileSync("GetOperationStatus", null, String.Format("{0}", retVal));
        return (retVal);
    }
    /// <summary>
    /// number is taken by ref here but handed to the API as out, so the API's value replaces
    /// whatever the caller passed. With UNKNOWN the caller's value survives and false is returned.
    /// paramPassed is built after the call, so the log shows the number read, not the one passed
    /// in.
    /// </summary>
    public Boolean GetCurrentToolNumber(ref UInt32 number)
    {
        Byte retVal = 0;

        switch (m_controllerType)
        {
            case machineTypeEnum.DWX52D:
                retVal = IDWX52DController.GetCurrentToolNumber(out number, m_controllerArrayRefIndex);
                break;

            case machineTypeEnum.DWX52DC:
                retVal = IDWX52DCController.GetCurrentToolNumber(out number, m_controllerArrayRefIndex);
                break;

            case machineTypeEnum.DWX52DCi:
                retVal = IDWX52DCiController.GetCurrentToolNumber(out number, m_controllerArrayRefIndex);
                break;
        }

        List<string> paramPassed = new List<string>
        {
            String.Format("{0}", number),
        };

        WriteLogFileSync("GetCurrentToolNumber", paramPassed, String.Format("{0}", retVal));
        return (Convert.ToBoolean(retVal));
    }
    /// <summary>
    /// rpm receives the speed the API reports. The return value only tells whether the read
    /// succeeded: nonzero from the API means true. The logged rpm is the value after the call.
    /// </summary>
    public Boolean GetActualSpindleSpeed(ref UInt32 rpm)
    {
        Byte retVal = 0;

        switch (m_controllerType)
        {
            case machineTypeEnum.DWX52D:
                retVal = IDWX52DController.GetActualSpindleSpeed(out rpm, m_controllerArrayRefIndex);
                break;

            case machineTypeEnum.DWX52DC:
                retVal = IDWX52DCController.GetActualSpindleSpeed(out rpm, m_controllerArrayRefIndex);
                break;

            case machineTypeEnum.DWX52DCi:
                retVal = IDWX52DCiController.GetActualSpindleSpeed(out rpm, m_controllerArrayRefIndex);
                break;
        }

        List<string> paramPassed = new List<string>
        {
            String.Format("{0}", rpm),
        };

        WriteLogFileSync("GetActualSpindleSpeed", paramPassed, String.Format("{0}", retVal));
        return (Convert.ToBoolean(retVal));
    }
    /// <summary>
    /// Fills id (UInt16), param (UInt16) and type (UInt32) in one call, and all three are logged
    /// after it. The Boolean says only whether the read worked; the error itself is in the three
    /// values.
    /// </summary>
    public Boolean GetError(ref UInt16 id, ref UInt16 param, ref UInt32 type)
    {
        Byte retVal = 0;
        switch (m_controllerType)
        {
            case machineTypeEnum.DWX52D:
                retVal = IDWX52DController.GetError(out id ,out param ,out type, m_controllerArrayRefIndex);
                break;

            case machineTypeEnum.DWX52DC:
                retVal = IDWX52DCController.GetError(out id, out param, out type, m_controllerArrayRefIndex);
                break;

            case machineTypeEnum.DWX52DCi:
                retVal = IDWX52DCiController.GetError(out id, out param, out type, m_controllerArrayRefIndex);
                break;
        }

        List<string> paramPassed = new List<string>
        {
            String.Format("{0}", id),
            String.Format("{0}", param),
            String.Format("{0}", type),
        };

        WriteLogFileSync("GetError", paramPassed, String.Format("{0}", retVal));
        return (Convert.ToBoolean(retVal));
    }
    /// <summary>
    /// Only the DWX52DC API is called. The DWX52D and DWX52DCi cases are empty, so for those models
    /// retVal stays 0, bBuffering keeps the caller's value and false is returned.
    /// </summary>
    public Boolean GetDataBufferingState(ref Boolean bBuffering)
    {
        Byte retVal = 0;
        switch (m_controllerType)
        {
            case machineTypeEnum.DWX52DC:
                retVal = IDWX52DCController.GetDataBufferingState(out bBuffering, m_controllerArrayRefIndex);
                break;

            case machineTypeEnum.DWX52D:
               
                break;

            case machineTypeEnum.DWX52DCi:

                break;
        }

        List<string> paramPassed = new List<string>
        {
            String.Format("{0}", bBuffering),
        };

        WriteLogFileSync("GetDataBufferingState", paramPassed, String.Format("{0}", retVal));
        return (Convert.ToBoolean(retVal));
    }
    /// <summary>
    /// Passes filePath to the model's OutputFile as a new char array from ToCharArray, while the
    /// string object itself stays pinned until the call returns. The path is added to the parameter
    /// list before the call, and the Byte result is logged as a number.
    /// </summary>
    public Boolean OutputFile(String filePath)
    {
        Byte retVal = 0;
        GCHandle gcHan;
        gcHan = GCHandle.Alloc(filePath, GCHandleType.Pinned);
        List<string> paramPassed = new List<string>
        {
            String.Format("{0}", filePath)
        };

        switch (m_controllerType)
        {
            case machineTypeEnum.DWX52D:
                retVal = IDWX52DController.OutputFile(filePath.ToCharArray(), m_controllerArrayRefIndex);
                break;

            case machineTypeEnum.DWX52DC:
                retVal = IDWX52DCController.OutputFile(filePath.ToCharArray(), m_controllerArrayRefIndex);
                break;

            case machineTypeEnum.DWX52DCi:
                retVal = IDWX52DCiController.OutputFile(filePath.ToCharArray(), m_controllerArrayRefIndex);
                break;
        }

        gcHan.Free();
        WriteLogFileSync("OutputFile", paramPassed, String.Format("{0}", retVal));
        return (Convert.ToBoolean(retVal));
    }
    /// <summary>
    /// Sends the cancel request for this handle and logs the Byte result; there is no job index
    /// argument.
    /// </summary>
    public Boolean CancelJob()
    {
        Byte retVal = 0;
        switch (m_controllerType)
        {
            case machineTypeEnum.DWX52D:
                retVal = IDWX52DController.CancelJob(m_controllerArrayRefIndex);
                break;

            case machineTypeEnum.DWX52DC:
                retVal = IDWX52DCController.CancelJob(m_controllerArrayRefIndex);
                break;

            case machineTypeEnum.DWX52DCi:
                retVal = IDWX52DCiController.CancelJob(m_controllerArrayRefIndex);
                break;
        }

        WriteLogFileSync("CancelJob", null, String.Format("{0}", retVal));
        return (Convert.ToBoolean(retVal));
    }
    /// <summary>
    /// Pause request for this handle; like CancelJob, it takes no job index and returns true for
    /// any nonzero API result.
    /// </summary>
    public Boolean PauseJob()
    {
        Byte retVal = 0;
        switch (m_controllerType)
        {
            case machineTypeEnum.DWX52D:
                retVal = IDWX52DController.PauseJob(m_controllerArrayRefIndex);
                break;

            case machineTypeEnum.DWX52DC:
                retVal = IDWX52DCController.PauseJob(m_controllerArrayRefIndex);
                break;

            case machineTypeEnum.DWX52DCi:
                retVal = IDWX52DCiController.PauseJob(m_controllerArrayRefIndex);
                break;
        }

        WriteLogFileSync("PauseJob", null, String.Format("{0}", retVal));
        return (Convert.ToBoolean(retVal));
    }
    /// <summary>
    /// Resume request for this handle; with UNKNOWN nothing is sent and false is returned and
    /// logged.
    /// </summary>
    public Boolean ResumeJob()
    {
        Byte retVal = 0;
        switch (m_controllerType)
        {
            case machineTypeEnum.DWX52D:
                retVal = IDWX52DController.ResumeJob(m_controllerArrayRefIndex);
                break;

            case machineTypeEnum.DWX52DC:
                retVal = IDWX52DCController.ResumeJob(m_controllerArrayRefIndex);
                break;

            case machineTypeEnum.DWX52DCi:
                retVal = IDWX52DCiController.ResumeJob(m_controllerArrayRefIndex);
                break;
        }

        WriteLogFileSync("ResumeJob", null, String.Format("{0}", retVal));
        return (Convert.ToBoolean(retVal));
    }
    /// <summary>
    /// Reads the name, estimated seconds and remaining seconds of the job at index through a
    /// 256-character buffer. Unlike the Byte wrappers, the API result here is UInt32, though any
    /// nonzero value still maps to true. name is an out parameter, so it is always assigned, and
    /// for UNKNOWN it becomes the empty string.
    /// </summary>
    public Boolean GetProcessingJobInfo(UInt32 index, out String name, ref UInt32 estimatedSec, ref UInt32 remainingSec)
    {
        UInt32 retVal = 0;
        UInt32 maxLength = 256;
        char[] buffer = new char[maxLength];
        GCHandle gcHan = GCHandle.Alloc(buffer, GCHandleType.Pinned);

        switch (m_controllerType)
        {
            case machineTypeEnum.DWX52D:
                retVal = IDWX52DController.GetProcessingJobInfo(index, buffer, maxLength, out estimatedSec, out remainingSec, m_controllerArrayRefIndex);
                break;

            case machineTypeEnum.DWX52DC:
                retVal = IDWX52DCController.GetProcessingJobInfo(index, buffer, maxLength, out estimatedSec, out remainingSec, m_controllerArrayRefIndex);
                break;

            case machineTypeEnum.DWX52DCi:
                retVal = IDWX52DCiController.GetProcessingJobInfo(index, buffer, maxLength, out estimatedSec, out remainingSec, m_controllerArrayRefIndex);
                break;
        }

        // Builds the name from the whole buffer and deletes every null character instead of using
        // a returned length. Because the array starts zeroed, a returned "Job1" followed by nulls
        // yields "Job1".
        name = new String(buffer).Replace("\0", string.Empty);

        List<string> paramPassed = new List<string>
        {
            String.Format("{0}", index),
            String.Format("{0}", name),
            String.Format("{0}", estimatedSec),
            String.Format("{0}", remainingSec)
        };

        WriteLogFileSync("GetProcessingJobInfo", paramPassed, String.Format("{0}", retVal));

        gcHan.Free();
        return (Convert.ToBoolean(retVal));
    }
    /// <summary>
    /// count receives the API's value and is logged after the call. With UNKNOWN the caller's count
    /// stays and false is returned.
    /// </summary>
    public Boolean GetProcessingJobCount(ref UInt32 count)
    {
        Byte retVal = 0;
        switch (m_controllerType)
        {
            case machineTypeEnum.DWX52D:
                retVal = IDWX52DController.GetProcessingJobCount(out count, m_controllerArrayRefIndex);
                break;

            case machineTypeEnum.DWX52DC:
                retVal = IDWX52DCController.GetProcessingJobCount(out count, m_controllerArrayRefIndex);
                break;

            case machineTypeEnum.DWX52DCi:
                retVal = IDWX52DCiController.GetProcessingJobCount(out count, m_controllerArrayRefIndex);
                break;
        }

        List<string> paramPassed = new List<string>
        {
            String.Format("{0}", count),
        };

        WriteLogFileSync("GetProcessingJobCount", paramPassed, String.Format("{0}", retVal));
        return (Convert.ToBoolean(retVal));
    }
    /// <summary>
    /// index is Int32, signed, while GetProcessingJobInfo and DeleteProcessingJob take UInt32, so a
    /// caller passing it on has to convert it. It is logged after the API has written it.
    /// </summary>
    public Boolean GetCurrentJobIndex(ref Int32 index)
    {
        Byte retVal = 0;
        switch (m_controllerType)
        {
            case machineTypeEnum.DWX52D:
                retVal = IDWX52DController.GetCurrentJobIndex(out index, m_controllerArrayRefIndex);
                break;

            case machineTypeEnum.DWX52DC:
                retVal = IDWX52DCController.GetCurrentJobIndex(out index, m_controllerArrayRefIndex);
                break;

            case machineTypeEnum.DWX52DCi:
                retVal = IDWX52DCiController.GetCurrentJobIndex(out index, m_controllerArrayRefIndex);
                break;
        }

        List<string> paramPassed = new List<string>
        {
            String.Format("{0}", index),
        };

        WriteLogFileSync("GetCurrentJobIndex", paramPassed, String.Format("{0}", retVal));
        return (Convert.ToBoolean(retVal));
    }
    /// <summary>
    /// index is input only, so the logged value is the one passed. The result says whether the API
    /// accepted the deletion.
    /// </summary>
    public Boolean DeleteProcessingJob(UInt32 index)
    {
        Byte retVal = 0;
        switch (m_controllerType)
        {
            case machineTypeEnum.DWX52D:
                retVal = IDWX52DController.DeleteProcessingJob(index, m_controllerArrayRefIndex);
                break;

            case machineTypeEnum.DWX52DC:
                retVal = IDWX52DCController.DeleteProcessingJob(index, m_controllerArrayRefIndex);
                break;

            case machineTypeEnum.DWX52DCi:
                retVal = IDWX52DCiController.DeleteProcessingJob(index, m_controllerArrayRefIndex);
                break;
        }

        List<string> paramPassed = new List<string>
        {
            String.Format("{0}", index),
        };

        WriteLogFileSync("DeleteProcessingJob", paramPassed, String.Format("{0}", retVal));
        return (Convert.ToBoolean(retVal));
    }
    /// <summary>
    /// seconds receives the elapsed time the API reports for the current job, logged after the
    /// call.
    /// </summary>
    public Boolean GetJobElapsedTime(ref UInt32 seconds)
    {
        Byte retVal = 0;
        switch (m_controllerType)
        {
            case machineTypeEnum.DWX52D:
                retVal = IDWX52DController.GetJobElapsedTime(out seconds, m_controllerArrayRefIndex);
                break;

            case machineTypeEnum.DWX52DC:
                retVal = IDWX52DCController.GetJobElapsedTime(out seconds, m_controllerArrayRefIndex);
                break;

            case machineTypeEnum.DWX52DCi:
                retVal = IDWX52DCiController.GetJobElapsedTime(out seconds, m_controllerArrayRefIndex);
                break;
        }

        List<string> paramPassed = new List<string>
        {
            String.Format("{0}", seconds),
        };

        WriteLogFileSync("GetJobElapsedTime", paramPassed, String.Format("{0}", retVal));
        return (Convert.ToBoolean(retVal));
    }
    /// <summary>
    /// seconds receives the API's total remaining time. The return value only reports whether the
    /// read succeeded.
    /// </summary>
    public Boolean GetTotalJobRemainingTime(ref UInt32 seconds)
    {
        Byte retVal = 0;
        switch (m_controllerType)
        {
            case machineTypeEnum.DWX52D:
                retVal = IDWX52DController.GetTotalJobRemainingTime(out seconds, m_controllerArrayRefIndex);
                break;

            case machineTypeEnum.DWX52DC:
                retVal = IDWX52DCController.GetTotalJobRemainingTime(out seconds, m_controllerArrayRefIndex);
                break;

            case machineTypeEnum.DWX52DCi:
                retVal = IDWX52DCiController.GetTotalJobRemainingTime(out seconds, m_controllerArrayRefIndex);
                break;
        }

        List<string> paramPassed = new List<string>
        {
            String.Format("{0}", seconds),
        };

        WriteLogFileSync("GetTotalJobRemainingTime", paramPassed, String.Format("{0}", retVal));
        return (Convert.ToBoolean(retVal));
    }
    /// <summary>
    /// seconds receives the API's total estimated time, the counterpart of
    /// GetTotalJobRemainingTime.
    /// </summary>
    public Boolean GetTotalJobEstimatedTime(ref UInt32 seconds)
    {
        Byte retVal = 0;
        switch (m_controllerType)
        {
            case machineTypeEnum.DWX52D:
                retVal = IDWX52DController.GetTotalJobEstimatedTime(out seconds, m_controllerArrayRefIndex);
                break;

            case machineTypeEnum.DWX52DC:
                retVal = IDWX52DCController.GetTotalJobEstimatedTime(out seconds, m_controllerArrayRefIndex);
                break;

            case machineTypeEnum.DWX52DCi:
                retVal = IDWX52DCiController.GetTotalJobEstimatedTime(out seconds, m_controllerArrayRefIndex);
                break;
        }

        List<string> paramPassed = new List<string>
        {
            String.Format("{0}", seconds),
        };

        WriteLogFileSync("GetTotalJobEstimatedTime", paramPassed, String.Format("{0}", retVal));
        return (Convert.ToBoolean(retVal));
    }
    /// <summary>
    /// status receives the code in the model's PREPROCESS_STATUS numbering, which
    /// GetPreprocessStatusString turns into text. The Boolean only reports whether the read
    /// succeeded.
    /// </summary>
    public Boolean GetJobPreprocessStatus(ref UInt32 status)
    {
        Byte retVal = 0;

        switch(m_controllerType)
        {
            case machineTypeEnum.DWX52D:
                retVal = IDWX52DController.GetJobPreprocessStatus(out status, m_controllerArrayRefIndex); ;
                break;

            case machineTypeEnum.DWX52DC:
                retVal = IDWX52DCController.GetJobPreprocessStatus(out status, m_controllerArrayRefIndex); ;
                break;

            case machineTypeEnum.DWX52DCi:
                retVal = IDWX52DCiController.GetJobPreprocessStatus(out status, m_controllerArrayRefIndex); ;
                break;
        }

        List<string> paramPassed = new List<string>
        {
            String.Format("{0}", status),
        };

        WriteLogFileSync("GetJobPreprocessStatus", paramPassed, String.Format("{0}", retVal));

        return (Convert.ToBoolean(retVal));
    }
    /// <summary>
    /// Allocates a maxLength-character buffer, copies into it as much of filePath as fits, and lets
    /// the API fill id, param and the buffer. The buffer text, padded with unused null characters,
    /// goes only to the log; the method returns just the success flag.
    /// </summary>
    public Boolean GetJobPreprocessError(ref UInt32 id, ref UInt32 param, String filePath, UInt32 maxLength)
    {
        Byte retVal = 0;
        char[] buffer = new char[maxLength];
        GCHandle gcHan = GCHandle.Alloc(buffer, GCHandleType.Pinned);

        // Math.Min keeps CopyTo inside both the string and the buffer. A 300-character path with
        // maxLength 256 copies 256 characters, and maxLength 0 copies nothing.
        filePath.CopyTo(0, buffer, 0, Math.Min(filePath.Length, buffer.Length));

        switch (m_controllerType)
        {
            case machineTypeEnum.DWX52D:
                retVal = IDWX52DController.GetJobPreprocessError(out id, out param, buffer, maxLength, m_controllerArrayRefIndex); ;
                break;

            case machineTypeEnum.DWX52DC:
                retVal = IDWX52DCController.GetJobPreprocessError(out id, out param, buffer, maxLength, m_controllerArrayRefIndex); ;
                break;

            case machineTypeEnum.DWX52DCi:
                retVal = IDWX52DCiController.GetJobPreprocessError(out id, out param, buffer, maxLength, m_controllerArrayRefIndex);
                break;
        }

        List<string> paramPassed = new List<string>
        {
            String.Format("{0}", id),
            String.Format("{0}", param),
            String.Format("{0}", new String(buffer)),
            String.Format("{0}", maxLength),
        };

        WriteLogFileSync("GetJobPreprocessError", paramPassed, String.Format("{0}", retVal));
        gcHan.Free();
        return (Convert.ToBoolean(retVal));
    }
    /// <summary>
    /// id is in the model's SEQUENCE_ID numbering and state in SEQUENCE_STATE.
    /// GetSequenceStringByID and GetSequenceStateString turn each into text. Both values are logged
    /// after the call.
    /// </summary>
    public Boolean GetCurrentSequence(ref UInt32 id, ref UInt32 state)
    {
        Byte retVal = 0;
        switch (m_controllerType)
        {
            case machineTypeEnum.DWX52D:
                retVal = IDWX52DController.GetCurrentSequence(out id, out state, m_controllerArrayRefIndex);
                break;

            case machineTypeEnum.DWX52DC:
                retVal = IDWX52DCController.GetCurrentSequence(out id, out state, m_controllerArrayRefIndex);
                break;

            case machineTypeEnum.DWX52DCi:
                retVal = IDWX52DCiController.GetCurrentSequence(out id, out state, m_controllerArrayRefIndex);
                break;
        }

        List<string> paramPassed = new List<string>
        {
            String.Format("{0}", id),
            String.Format("{0}", state),
        };

        WriteLogFileSync("GetCurrentSequence", paramPassed, String.Format("{0}", retVal));
        return (Convert.ToBoolean(retVal));
    }
    /// <summary>
    /// Acts on whichever sequence is current, since no sequence id is passed. Only the API's Byte
    /// result is returned.
    /// </summary>
    public Boolean CancelCurrentSequence()
    {
        Byte retVal = 0;
        switch (m_controllerType)
        {
            case machineTypeEnum.DWX52D:
                retVal = IDWX52DController.CancelCurrentSequence(m_controllerArrayRefIndex);
                break;

            case machineTypeEnum.DWX52DC:
                retVal = IDWX52DCController.CancelCurrentSequence(m_controllerArrayRefIndex);
                break;

            case machineTypeEnum.DWX52DCi:
                retVal = IDWX52DCiController.CancelCurrentSequence(m_controllerArrayRefIndex);
                break;
        }

        WriteLogFileSync("CancelCurrentSequence", null, String.Format("{0}", retVal));
        return (Convert.ToBoolean(retVal));
    }
    /// <summary>
    /// Like CancelCurrentSequence, it targets the current sequence without an id, and logs and
    /// returns only the API's result.
    /// </summary>
    public Boolean AbortCurrentSequence()
    {
        Byte retVal = 0;
        switch (m_controllerType)

        {
            case machineTypeEnum.DWX52D:
                retVal = IDWX52DController.AbortCurrentSequence(m_controllerArrayRefIndex);
                break;

            case machineTypeEnum.DWX52DC:
                retVal = IDWX52DCController.AbortCurrentSequence(m_controllerArrayRefIndex);
                break;

            case machineTypeEnum.DWX52DCi:
                retVal = IDWX52DCiController.AbortCurrentSequence(m_controllerArrayRefIndex);
                break;
        }

        WriteLogFileSync("AbortCurrentSequence", null, String.Format("{0}", retVal));
        return (Convert.ToBoolean(retVal));
    }
    /// <summary>
    /// optionList goes to the API unchanged; getAutomaticCorrectionOptionEnum gives the model's
    /// value for one local option. It is logged after the call, so the log shows exactly the number
    /// sent.
    /// </summary>
    public Boolean BeginAutomaticCorrection(UInt32 optionList)
    {
        Byte retVal = 0;
        switch (m_controllerType)
        {
            case machineTypeEnum.DWX52D:
                retVal = IDWX52DController.BeginAutomaticCorrection(optionList, m_controllerArrayRefIndex);
                break;

            case machineTypeEnum.DWX52DC:
                retVal = IDWX52DCController.BeginAutomaticCorrection(optionList, m_controllerArrayRefIndex);
                break;

            case machineTypeEnum.DWX52DCi:
                retVal = IDWX52DCiController.BeginAutomaticCorrection(optionList, m_controllerArrayRefIndex);
                break;
        }

        List<string> paramPassed = new List<string>
        {
            String.Format("{0}", optionList),
        };

        WriteLogFileSync("BeginAutomaticCorrection", paramPassed, String.Format("{0}", retVal));
        return (Convert.ToBoolean(retVal));
    }
    /// <summary>
    /// sec receives the remaining automatic-correction time from the API and is logged after the
    /// call.
    /// </summary>
    public Boolean GetAutomaticCorrectionRemainingTime(ref UInt32 sec) {
        Byte retVal = 0;
        switch (m_controllerType)
        {
            case machineTypeEnum.DWX52D:
                retVal = IDWX52DController.GetAutomaticCorrectionRemainingTime(out sec, m_controllerArrayRefIndex);
                break;

            case machineTypeEnum.DWX52DC:
                retVal = IDWX52DCController.GetAutomaticCorrectionRemainingTime(out sec, m_controllerArrayRefIndex);
                break;

            case machineTypeEnum.DWX52DCi:
                retVal = IDWX52DCiController.GetAutomaticCorrectionRemainingTime(out sec, m_controllerArrayRefIndex);
                break;
        }

        List<string> paramPassed = new List<string>
        {
            String.Format("{0}", sec),
        };

        WriteLogFileSync("GetAutomaticCorrectionRemainingTime", paramPassed, String.Format("{0}", retVal));
        return (Convert.ToBoolean(retVal));
    }
    /// <summary>
    /// result receives the code of the last automatic-correction run. The Boolean says only whether
    /// that code could be read.
    /// </summary>
    public Boolean GetLastAutomaticCorrectionResult(ref UInt32 result)
    {
        Byte retVal = 0;
        switch (m_controllerType)
        {
            case machineTypeEnum.DWX52D:
                retVal = IDWX52DController.GetLastAutomaticCorrectionResult(out result, m_controllerArrayRefIndex);
                break;

            case machineTypeEnum.DWX52DC:
                retVal = IDWX52DCController.GetLastAutomaticCorrectionResult(out result, m_controllerArrayRefIndex);
                break;

            case machineTypeEnum.DWX52DCi:
                retVal = IDWX52DCiController.GetLastAutomaticCorrectionResult(out result, m_controllerArrayRefIndex);
                break;
        }
        
        List<string> paramPassed = new List<string>
        {
            String.Format("{0}", result),
        };

        WriteLogFileSync("GetLastAutomaticCorrectionResult", paramPassed, String.Format("{0}", retVal));
        return (Convert.ToBoolean(retVal));
    }
    /// <summary>
    /// Starts the spindle run-in for this handle; the return is the API's acceptance of the start,
    /// not the outcome, which GetLastSpindleRunInResult reads.
    /// </summary>
    public Boolean BeginSpindleRunIn()
    {
        Byte retVal = 0;
        switch (m_controllerType)
        {
            case machineTypeEnum.DWX52D:
                retVal = IDWX52DController.BeginSpindleRunIn(m_controllerArrayRefIndex);
                break;

            case machineTypeEnum.DWX52DC:
                retVal = IDWX52DCController.BeginSpindleRunIn(m_controllerArrayRefIndex);
                break;

            case machineTypeEnum.DWX52DCi:
                retVal = IDWX52DCiController.BeginSpindleRunIn(m_controllerArrayRefIndex);
                break;
        }

        WriteLogFileSync("BeginSpindleRunIn", null, String.Format("{0}", retVal));
        return (Convert.ToBoolean(retVal));
    }
    /// <summary>
    /// Returns two numbers, the current step and the highest step, for example step 3 of maxstep
    /// 10. Both are logged after the call, in that order.
    /// </summary>
    public Boolean GetSpindleRunInStep(ref UInt32 step, ref UInt32 maxstep)
    {
        Byte retVal = 0;
        switch (m_controllerType)
        {
            case machineTypeEnum.DWX52D:
                retVal = IDWX52DController.GetSpindleRunInStep(out step, out maxstep, m_controllerArrayRefIndex);
                break;

            case machineTypeEnum.DWX52DC:
                retVal = IDWX52DCController.GetSpindleRunInStep(out step, out maxstep, m_controllerArrayRefIndex);
                break;

            case machineTypeEnum.DWX52DCi:
                retVal = IDWX52DCiController.GetSpindleRunInStep(out step, out maxstep, m_controllerArrayRefIndex);
                break;
        }

        List<string> paramPassed = new List<string>
        {
            String.Format("{0}", step),
            String.Format("{0}", maxstep),
        };

        WriteLogFileSync("GetSpindleRunInStep", paramPassed, String.Format("{0}", retVal));
        return (Convert.ToBoolean(retVal));
    }
    /// <summary>
    /// sec receives the remaining run-in time as reported by the API, logged after the call.
    /// </summary>
    public Boolean GetSpindleRunInRemainingTime(ref UInt32 sec)
    {
        Byte retVal = 0;
        switch (m_controllerType)
        {
            case machineTypeEnum.DWX52D:
                retVal = IDWX52DController.GetSpindleRunInRemainingTime(out sec, m_controllerArrayRefIndex);
                break;

            case machineTypeEnum.DWX52DC:
                retVal = IDWX52DCController.GetSpindleRunInRemainingTime(out sec, m_controllerArrayRefIndex);
                break;

            case machineTypeEnum.DWX52DCi:
                retVal = IDWX52DCiController.GetSpindleRunInRemainingTime(out sec, m_controllerArrayRefIndex);
                break;
        }

        List<string> paramPassed = new List<string>
        {
            String.Format("{0}", sec),
        };

        WriteLogFileSync("GetSpindleRunInRemainingTime", paramPassed, String.Format("{0}", retVal));
        return (Convert.ToBoolean(retVal));
    }
    /// <summary>
    /// result receives the outcome code of the last run-in; false means the code could not be read.
    /// </summary>
    public Boolean GetLastSpindleRunInResult(ref UInt32 result)
    {
        Byte retVal = 0;
        switch (m_controllerType)
        {
            case machineTypeEnum.DWX52D:
                retVal = IDWX52DController.GetLastSpindleRunInResult(out result, m_controllerArrayRefIndex);
                break;

            case machineTypeEnum.DWX52DC:
                retVal = IDWX52DCController.GetLastSpindleRunInResult(out result, m_controllerArrayRefIndex);
                break;

            case machineTypeEnum.DWX52DCi:
                retVal = IDWX52DCiController.GetLastSpindleRunInResult(out result, m_controllerArrayRefIndex);
                break;
        }

        List<string> paramPassed = new List<string>
        {
            String.Format("{0}", result),
        };

        WriteLogFileSync("GetLastSpindleRunInResult", paramPassed, String.Format("{0}", retVal));
        return (Convert.ToBoolean(retVal));
    }
    /// <summary>
    /// Starts the move for this handle and logs only the API's acceptance. The outcome is read
    /// later through GetLastMoveToSpindleReplacementPositionResult.
    /// </summary>
    public Boolean BeginMoveToSpindleReplacementPosition()
    {
        Byte retVal = 0;
        switch (m_controllerType)
        {
            case machineTypeEnum.DWX52D:
                retVal = IDWX52DController.BeginMoveToSpindleReplacementPosition(m_controllerArrayRefIndex);
                break;

            case machineTypeEnum.DWX52DC:
                retVal = IDWX52DCController.BeginMoveToSpindleReplacementPosition(m_controllerArrayRefIndex);
                break;

            case machineTypeEnum.DWX52DCi:
                retVal = IDWX52DCiController.BeginMoveToSpindleReplacementPosition(m_controllerArrayRefIndex);
                break;
        }

        WriteLogFileSync("BeginMoveToSpindleReplacementPosition", null, String.Format("{0}", retVal));
        return (Convert.ToBoolean(retVal));
    }
    /// <summary>
    /// result receives the outcome code of the last move started by
    /// BeginMoveToSpindleReplacementPosition.
    /// </summary>
    public Boolean GetLastMoveToSpindleReplacementPositionResult(ref UInt32 result)
    {
        Byte retVal = 0;
        switch (m_controllerType)
        {
            case machineTypeEnum.DWX52D:
                retVal = IDWX52DController.GetLastMoveToSpindleReplacementPositionResult(out result, m_controllerArrayRefIndex);
                break;

            case machineTypeEnum.DWX52DC:
                retVal = IDWX52DCController.GetLastMoveToSpindleReplacementPositionResult(out result, m_controllerArrayRefIndex);
                break;

            case machineTypeEnum.DWX52DCi:
                retVal = IDWX52DCiController.GetLastMoveToSpindleReplacementPositionResult(out result, m_controllerArrayRefIndex);
                break;
        }

        List<string> paramPassed = new List<string>
        {
            String.Format("{0}", result),
        };

        WriteLogFileSync("GetLastMoveToSpindleReplacementPositionResult", paramPassed, String.Format("{0}", retVal));
        return (Convert.ToBoolean(retVal));
    }
    /// <summary>
    /// stockerList is passed to the API unchanged and logged as a number.
    /// </summary>
    public Boolean BeginToolChangeTest(UInt32 stockerList)
    {
        Byte retVal = 0;
        switch (m_controllerType)
        {
            case machineTypeEnum.DWX52D:
                retVal = IDWX52DController.BeginToolChangeTest(stockerList, m_controllerArrayRefIndex);
                break;

            case machineTypeEnum.DWX52DC:
                retVal = IDWX52DCController.BeginToolChangeTest(stockerList, m_controllerArrayRefIndex);
                break;

            case machineTypeEnum.DWX52DCi:
                retVal = IDWX52DCiController.BeginToolChangeTest(stockerList, m_controllerArrayRefIndex);
                break;
        }

        List<string> paramPassed = new List<string>
        {
            String.Format("{0}", stockerList),
        };

        WriteLogFileSync("BeginToolChangeTest", paramPassed, String.Format("{0}", retVal));
        return (Convert.ToBoolean(retVal));
    }
    /// <summary>
    /// result receives the code of the last tool-change test; the Boolean reports only whether it
    /// was read.
    /// </summary>
    public Boolean GetLastToolChangeTestResult(ref UInt32 result)
    {
        Byte retVal = 0;
        switch (m_controllerType)
        {
            case machineTypeEnum.DWX52D:
                retVal = IDWX52DController.GetLastToolChangeTestResult(out result, m_controllerArrayRefIndex);
                break;

            case machineTypeEnum.DWX52DC:
                retVal = IDWX52DCController.GetLastToolChangeTestResult(out result, m_controllerArrayRefIndex);
                break;

            case machineTypeEnum.DWX52DCi:
                retVal = IDWX52DCiController.GetLastToolChangeTestResult(out result, m_controllerArrayRefIndex);
                break;
        }

        List<string> paramPassed = new List<string>
        {
            String.Format("{0}", result),
        };

        WriteLogFileSync("GetLastToolChangeTestResult", paramPassed, String.Format("{0}", retVal));
        return (Convert.ToBoolean(retVal));
    }
    /// <summary>
    /// Starts opening the collet for this handle; only the start status is returned.
    /// </summary>
    public Boolean BeginOpenCollet()
    {
        Byte retVal = 0;
        switch (m_controllerType)
        {
            case machineTypeEnum.DWX52D:
                retVal = IDWX52DController.BeginOpenCollet(m_controllerArrayRefIndex);
                break;

            case machineTypeEnum.DWX52DC:
                retVal = IDWX52DCController.BeginOpenCollet(m_controllerArrayRefIndex);
                break;

            case machineTypeEnum.DWX52DCi:
                retVal = IDWX52DCiController.BeginOpenCollet(m_controllerArrayRefIndex);
                break;
        }

        WriteLogFileSync("BeginOpenCollet", null, String.Format("{0}", retVal));
        return (Convert.ToBoolean(retVal));
    }
    /// <summary>
    /// result receives the outcome code of the last BeginOpenCollet run.
    /// </summary>
    public Boolean GetLastOpenColletResult(ref UInt32 result)
    {
        Byte retVal = 0;
        switch (m_controllerType)
        {
            case machineTypeEnum.DWX52D:
                retVal = IDWX52DController.GetLastOpenColletResult(out result, m_controllerArrayRefIndex);
                break;

            case machineTypeEnum.DWX52DC:
                retVal = IDWX52DCController.GetLastOpenColletResult(out result, m_controllerArrayRefIndex);
                break;

            case machineTypeEnum.DWX52DCi:
                retVal = IDWX52DCiController.GetLastOpenColletResult(out result, m_controllerArrayRefIndex);
                break;
        }

        List<string> paramPassed = new List<string>
        {
            String.Format("{0}", result),
        };

        WriteLogFileSync("GetLastOpenColletResult", paramPassed, String.Format("{0}", retVal));
        return (Convert.ToBoolean(retVal));
    }
    /// <summary>
    /// Starts closing the collet; the outcome is read separately with GetLastCloseColletResult.
    /// </summary>
    public Boolean BeginCloseCollet()
    {
        Byte retVal = 0;
        switch (m_controllerType)
        {
            case machineTypeEnum.DWX52D:
                retVal = IDWX52DController.BeginCloseCollet(m_controllerArrayRefIndex);
                break;

            case machineTypeEnum.DWX52DC:
                retVal = IDWX52DCController.BeginCloseCollet(m_controllerArrayRefIndex);
                break;

            case machineTypeEnum.DWX52DCi:
                retVal = IDWX52DCiController.BeginCloseCollet(m_controllerArrayRefIndex);
                break;
        }

        WriteLogFileSync("BeginCloseCollet", null, String.Format("{0}", retVal));
        return (Convert.ToBoolean(retVal));
    }
    /// <summary>
    /// result receives the outcome code of the last BeginCloseCollet run.
    /// </summary>
    public Boolean GetLastCloseColletResult(ref UInt32 result)
    {
        Byte retVal = 0;
        switch (m_controllerType)
        {
            case machineTypeEnum.DWX52D:
                retVal = IDWX52DController.GetLastCloseColletResult(out result, m_controllerArrayRefIndex);
                break;

            case machineTypeEnum.DWX52DC:
                retVal = IDWX52DCController.GetLastCloseColletResult(out result, m_controllerArrayRefIndex);
                break;

            case machineTypeEnum.DWX52DCi:
                retVal = IDWX52DCiController.GetLastCloseColletResult(out result, m_controllerArrayRefIndex);
                break;
        }

        List<string> paramPassed = new List<string>
        {
            String.Format("{0}", result),
        };

        WriteLogFileSync("GetLastCloseColletResult", paramPassed, String.Format("{0}", retVal));
        return (Convert.ToBoolean(retVal));
    }
    /// <summary>
    /// posID is passed unchanged to select the cleaning position and is logged as a number.
    /// </summary>
    public Boolean BeginMoveToCleaningPosition(UInt32 posID)
    {
        Byte retVal = 0;
        switch (m_controllerType)
        {
            case machineTypeEnum.DWX52D:
                retVal = IDWX52DController.BeginMoveToCleaningPosition(posID, m_controllerArrayRefIndex);
                break;

            case machineTypeEnum.DWX52DC:
                retVal = IDWX52DCController.BeginMoveToCleaningPosition(posID, m_controllerArrayRefIndex);
                break;

            case machineTypeEnum.DWX52DCi:
                retVal = IDWX52DCiController.BeginMoveToCleaningPosition(posID, m_controllerArrayRefIndex);
                break;
        }

        List<string> paramPassed = new List<string>
        {
            String.Format("{0}", posID),
        };
        WriteLogFileSync("BeginMoveToCleaningPosition", paramPassed, String.Format("{0}", retVal));
        return (Convert.ToBoolean(retVal));
    }
    /// <summary>
    /// result receives the outcome code of the last move started by BeginMoveToCleaningPosition.
    /// </summary>
    public Boolean GetLastMoveToCleaningPositionResult(ref UInt32 result)
    {
        Byte retVal = 0;
        switch (m_controllerType)
        {
            case machineTypeEnum.DWX52D:
                retVal = IDWX52DController.GetLastMoveToCleaningPositionResult(out result, m_controllerArrayRefIndex);
                break;

            case machineTypeEnum.DWX52DC:
                retVal = IDWX52DCController.GetLastMoveToCleaningPositionResult(out result, m_controllerArrayRefIndex);
                break;

            case machineTypeEnum.DWX52DCi:
                retVal = IDWX52DCiController.GetLastMoveToCleaningPositionResult(out result, m_controllerArrayRefIndex);
                break;
        }

        List<string> paramPassed = new List<string>
        {
            String.Format("{0}", result),
        };

        WriteLogFileSync("GetLastMoveToCleaningPositionResult", paramPassed, String.Format("{0}", retVal));
        return (Convert.ToBoolean(retVal));
    }
    /// <summary>
    /// Starts the emergency tool release for this handle. Progress and outcome are read through
    /// GetEmergencyToolReleaseStep and GetLastEmergencyToolReleaseResult.
    /// </summary>
    public Boolean BeginEmergencyToolRelease()
    {
        Byte retVal = 0;
        switch (m_controllerType)
        {
            case machineTypeEnum.DWX52D:
                retVal = IDWX52DController.BeginEmergencyToolRelease(m_controllerArrayRefIndex);
                break;

            case machineTypeEnum.DWX52DC:
                retVal = IDWX52DCController.BeginEmergencyToolRelease(m_controllerArrayRefIndex);
                break;

            case machineTypeEnum.DWX52DCi:
                retVal = IDWX52DCiController.BeginEmergencyToolRelease(m_controllerArrayRefIndex);
                break;
        }

        WriteLogFileSync("BeginEmergencyToolRelease", null, String.Format("{0}", retVal));
        return (Convert.ToBoolean(retVal));
    }
    /// <summary>
    /// step receives the current step number of the release, logged after the call.
    /// </summary>
    public Boolean GetEmergencyToolReleaseStep(ref UInt32 step)
    {
        Byte retVal = 0;
        switch (m_controllerType)
        {
            case machineTypeEnum.DWX52D:
                retVal = IDWX52DController.GetEmergencyToolReleaseStep(out step, m_controllerArrayRefIndex);
                break;

            case machineTypeEnum.DWX52DC:
                retVal = IDWX52DCController.GetEmergencyToolReleaseStep(out step, m_controllerArrayRefIndex);
                break;

            case machineTypeEnum.DWX52DCi:
                retVal = IDWX52DCiController.GetEmergencyToolReleaseStep(out step, m_controllerArrayRefIndex);
                break;
        }

        List<string> paramPassed = new List<string>
        {
            String.Format("{0}", step),
        };

        WriteLogFileSync("GetEmergencyToolReleaseStep", paramPassed, String.Format("{0}", retVal));
        return (Convert.ToBoolean(retVal));
    }
    /// <summary>
    /// result receives the outcome code of the last emergency tool release.
    /// </summary>
    public Boolean GetLastEmergencyToolReleaseResult(ref UInt32 result)
    {
        Byte retVal = 0;
        switch (m_controllerType)
        {
            case machineTypeEnum.DWX52D:
                retVal = IDWX52DController.GetLastEmergencyToolReleaseResult(out result, m_controllerArrayRefIndex);
                break;

            case machineTypeEnum.DWX52DC:
                retVal = IDWX52DCController.GetLastEmergencyToolReleaseResult(out result, m_controllerArrayRefIndex);
                break;

            case machineTypeEnum.DWX52DCi:
                retVal = IDWX52DCiController.GetLastEmergencyToolReleaseResult(out result, m_controllerArrayRefIndex);
                break;
        }

        List<string> paramPassed = new List<string>
        {
            String.Format("{0}", result),
        };

        WriteLogFileSync("GetLastEmergencyToolReleaseResult", paramPassed, String.Format("{0}", retVal));
        return (Convert.ToBoolean(retVal));
    }
    /// <summary>
    /// Starts the move to the viewing position; only the start status is returned and logged.
    /// </summary>
    public Boolean BeginMoveToView()
    {
        Byte retVal = 0;
        switch (m_controllerType)
        {
            case machineTypeEnum.DWX52D:
                retVal = IDWX52DController.BeginMoveToView(m_controllerArrayRefIndex);
                break;

            case machineTypeEnum.DWX52DC:
                retVal = IDWX52DCController.BeginMoveToView(m_controllerArrayRefIndex);
                break;

            case machineTypeEnum.DWX52DCi:
                retVal = IDWX52DCiController.BeginMoveToView(m_controllerArrayRefIndex);
                break;
        }

        WriteLogFileSync("BeginMoveToView", null, String.Format("{0}", retVal));
        return (Convert.ToBoolean(retVal));
    }

    /// <summary>
    /// result receives the outcome code of the last BeginMoveToView run.
    /// </summary>
    public Boolean GetLastMoveToViewResult(ref UInt32 result)
    {
        Byte retVal = 0;
        switch (m_controllerType)
        {
            case machineTypeEnum.DWX52D:
                retVal = IDWX52DController.GetLastMoveToViewResult(out result, m_controllerArrayRefIndex);
                break;

            case machineTypeEnum.DWX52DC:
                retVal = IDWX52DCController.GetLastMoveToViewResult(out result, m_controllerArrayRefIndex);
                break;

            case machineTypeEnum.DWX52DCi:
                retVal = IDWX52DCiController.GetLastMoveToViewResult(out result, m_controllerArrayRefIndex);
                break;
        }

        List<string> paramPassed = new List<string>
        {
            String.Format("{0}", result),
        };

        WriteLogFileSync("GetLastMoveToViewResult", paramPassed, String.Format("{0}", retVal));
        return (Convert.ToBoolean(retVal));
    }
    /// <summary>
    /// bRequired receives the API's answer and is logged as True or False. The return value reports
    /// only whether the query itself succeeded, so false does not mean a run-in is not required.
    /// </summary>
    public Boolean GetSpindleRunInRequirement(ref Boolean bRequired)
    {
        Byte retVal = 0;
        switch (m_controllerType)
        {
            case machineTypeEnum.DWX52D:
                retVal = IDWX52DController.GetSpindleRunInRequirement(out bRequired, m_controllerArrayRefIndex);
                break;

            case machineTypeEnum.DWX52DC:
                retVal = IDWX52DCController.GetSpindleRunInRequirement(out bRequired, m_controllerArrayRefIndex);
                break;

            case machineTypeEnum.DWX52DCi:
                retVal = IDWX52DCiController.GetSpindleRunInRequirement(out bRequired, m_controllerArrayRefIndex);
                break;
        }

        List<string> paramPassed = new List<string>
        {
            String.Format("{0}", bRequired),
        };

        WriteLogFileSync("GetSpindleRunInRequirement", paramPassed, String.Format("{0}", retVal));
        return (Convert.ToBoolean(retVal));
    }
    /// <summary>
    /// bOn is forwarded as given, true to switch on and false to switch off, and logged as True or
    /// False.
    /// </summary>
    public Boolean TurnOnDustCollector(Boolean bOn)
    {
        Byte retVal = 0;
        switch (m_controllerType)
        {
            case machineTypeEnum.DWX52D:
                retVal = IDWX52DController.TurnOnDustCollector(bOn, m_controllerArrayRefIndex);
                break;

            case machineTypeEnum.DWX52DC:
                retVal = IDWX52DCController.TurnOnDustCollector(bOn, m_controllerArrayRefIndex);
                break;

            case machineTypeEnum.DWX52DCi:
                retVal = IDWX52DCiController.TurnOnDustCollector(bOn, m_controllerArrayRefIndex);
                break;
        }

        List<string> paramPassed = new List<string>
        {
            String.Format("{0}", bOn),
        };

        WriteLogFileSync("TurnOnDustCollector", paramPassed, String.Format("{0}", retVal));
        return (Convert.ToBoolean(retVal));
    }
    /// <summary>
    /// bOn receives the collector state from the API. With UNKNOWN the caller's value stays and
    /// false is returned.
    /// </summary>
    public Boolean GetDustCollectorState(ref Boolean bOn) 
    {
        Byte retVal = 0;
        switch (m_controllerType)
        {
            case machineTypeEnum.DWX52D:
                retVal = IDWX52DController.GetDustCollectorState(out bOn, m_controllerArrayRefIndex);
                break;

            case machineTypeEnum.DWX52DC:
                retVal = IDWX52DCController.GetDustCollectorState(out bOn, m_controllerArrayRefIndex);
                break;

            case machineTypeEnum.DWX52DCi:
                retVal = IDWX52DCiController.GetDustCollectorState(out bOn, m_controllerArrayRefIndex);
                break;
        }

        List<string> paramPassed = new List<string>
        {
            String.Format("{0}", bOn),
        };

        WriteLogFileSync("GetDustCollectorState", paramPassed, String.Format("{0}", retVal));
        return (Convert.ToBoolean(retVal));
    }
    /// <summary>
    /// typeNumber selects the tool type. The name goes to the API as a char array whose length is
    /// the string length, with no terminating null added here. A null name throws at ToCharArray.
    /// The log shows the name as sent, rebuilt from that array.
    /// </summary>
    public Boolean SetToolName(UInt32 typeNumber, String name)
    {
        Byte retVal = 0;
        Char[] buffer = new char[256];
        GCHandle gcHan = GCHandle.Alloc(buffer, GCHandleType.Pinned);

        buffer = name.ToCharArray();

        switch (m_controllerType)
        {
            case machineTypeEnum.DWX52D:
                retVal = IDWX52DController.SetToolName(typeNumber, buffer, m_controllerArrayRefIndex);
                break;

            case machineTypeEnum.DWX52DC:
                retVal = IDWX52DCController.SetToolName(typeNumber, buffer, m_controllerArrayRefIndex);
                break;

            case machineTypeEnum.DWX52DCi:
                retVal = IDWX52DCiController.SetToolName(typeNumber, buffer, m_controllerArrayRefIndex);
                break;
        }

        gcHan.Free();

        List<string> paramPassed = new List<string>
        {
            String.Format("{0}", typeNumber),
            String.Format("{0}", new String(buffer)),
        };

        WriteLogFileSync("SetToolName", paramPassed, String.Format("{0}", retVal));
        return (Convert.ToBoolean(retVal));
    }
    /// <summary>
    /// Reads the tool-type name into a 256-character buffer and returns the characters the API
    /// reports. The log lists the whole buffer, including its unused null characters, while the
    /// returned string is cut to the reported length.
    /// </summary>
    public String GetToolName(UInt32 typeNumber)
    {
        UInt32 maxLength = 256;
        UInt32 strLengthReturned = 0;
        String retVal = "NOT_SET";

        var buffer = new char[maxLength];
        GCHandle gcHan = GCHandle.Alloc(buffer, GCHandleType.Pinned);

        switch (m_controllerType)
        {
            case machineTypeEnum.DWX52D:
                strLengthReturned = IDWX52DController.GetToolName(typeNumber, buffer, maxLength, m_controllerArrayRefIndex);
                retVal = new String(buffer, 0, Convert.ToInt32(strLengthReturned));
                break;

            case machineTypeEnum.DWX52DC:
                strLengthReturned = IDWX52DCController.GetToolName(typeNumber, buffer, maxLength, m_controllerArrayRefIndex);
                retVal = new String(buffer, 0, Convert.ToInt32(strLengthReturned));
                break;

            case machineTypeEnum.DWX52DCi:
                strLengthReturned = IDWX52DCiController.GetToolName(typeNumber, buffer, maxLength, m_controllerArrayRefIndex);
                retVal = new String(buffer, 0, Convert.ToInt32(strLengthReturned));
                break;
        }

        gcHan.Free();

        List<string> paramPassed = new List<string>
        {
            String.Format("{0}", typeNumber),
            String.Format("{0}", new String(buffer)),
            String.Format("{0}", maxLength)
        };

        WriteLogFileSync("GetToolName", paramPassed, String.Format("{0}", retVal));
        return (retVal);
    }
    /// <summary>
    /// workTime is forwarded together with the current model's GENERIC.SAME_TOOL_TYPE_SIZE as its
    /// count, rather than workTime.Length. lifeTime is passed as given.
    /// </summary>
    public Boolean SetToolWorkTime(UInt32 typeNumber, Int32 lifeTime, Int32[] workTime)
    {
        Byte retVal = 0;
        switch (m_controllerType)
        {
            case machineTypeEnum.DWX52D:
                retVal = IDWX52DController.SetToolWorkTime(typeNumber, lifeTime, workTime, Convert.ToUInt32(IDWX52DController.GENERIC.SAME_TOOL_TYPE_SIZE), m_controllerArrayRefIndex);
                break;

            case machineTypeEnum.DWX52DC:
                retVal = IDWX52DCController.SetToolWorkTime(typeNumber, lifeTime, workTime, Convert.ToUInt32(IDWX52DCController.GENERIC.SAME_TOOL_TYPE_SIZE), m_controllerArrayRefIndex);
                break;

            case machineTypeEnum.DWX52DCi:
                retVal = IDWX52DCiController.SetToolWorkTime(typeNumber, lifeTime, workTime, Convert.ToUInt32(IDWX52DCiController.GENERIC.SAME_TOOL_TYPE_SIZE), m_controllerArrayRefIndex);
                break;
        }

        List<string> paramPassed = new List<string>
        {
            String.Format("{0}", typeNumber),
            String.Format("{0}", lifeTime),
            String.Format("{0}", workTime),
            String.Format("{0}", IDWX52DController.GENERIC.SAME_TOOL_TYPE_SIZE)
        };

        WriteLogFileSync("SetToolWorkTime", paramPassed, String.Format("{0}", retVal));
        return (Convert.ToBoolean(retVal));
    }
    /// <summary>
    /// lifeTime is replaced through the API's out argument. workTime is the caller's array, passed
    /// on with the model's SAME_TOOL_TYPE_SIZE as its count. The log lists lifeTime after the call.
    /// </summary>
    public Boolean GetToolWorkTime(UInt32 typeNumber, ref Int32 lifeTime, Int32[] workTime, UInt32 sameTypeSize) 
    {

        Byte retVal = 0;
        switch (m_controllerType)
        {
            case machineTypeEnum.DWX52D:
                retVal = IDWX52DController.GetToolWorkTime(typeNumber,out lifeTime, workTime, Convert.ToUInt32(IDWX52DController.GENERIC.SAME_TOOL_TYPE_SIZE), m_controllerArrayRefIndex);
                break;

            case machineTypeEnum.DWX52DC:
                retVal = IDWX52DCController.GetToolWorkTime(typeNumber, out lifeTime, workTime, Convert.ToUInt32(IDWX52DCController.GENERIC.SAME_TOOL_TYPE_SIZE), m_controllerArrayRefIndex);
                break;

            case machineTypeEnum.DWX52DCi:
                retVal = IDWX52DCiController.GetToolWorkTime(typeNumber, out lifeTime, workTime, Convert.ToUInt32(IDWX52DCiController.GENERIC.SAME_TOOL_TYPE_SIZE), m_controllerArrayRefIndex);
                break;
        }

        List<string> paramPassed = new List<string>
        {
            String.Format("{0}", typeNumber),
            String.Format("{0}", lifeTime),
            String.Format("{0}", workTime),
            String.Format("{0}", IDWX52DController.GENERIC.SAME_TOOL_TYPE_SIZE)
        };

        WriteLogFileSync("GetToolWorkTime", paramPassed, String.Format("{0}", retVal));
        return (Convert.ToBoolean(retVal));
    }
    /// <summary>
    /// ppbOver is an IntPtr passed by ref in both directions. The log records the pointer value,
    /// not the data it points to. typeSize and sameTypeSize are forwarded as given.
    /// </summary>
    public Boolean GetOverToolLifeTime(ref IntPtr ppbOver, UInt32 typeSize, UInt32 sameTypeSize) 
    {
        Byte retVal = 0;

        switch (m_controllerType)
        {
            case machineTypeEnum.DWX52D:
                retVal = IDWX52DController.GetOverToolLifeTime(ref ppbOver, typeSize, sameTypeSize, m_controllerArrayRefIndex);
                break;

            case machineTypeEnum.DWX52DC:
                retVal = IDWX52DCController.GetOverToolLifeTime(ref ppbOver, typeSize, sameTypeSize, m_controllerArrayRefIndex);
                break;

            case machineTypeEnum.DWX52DCi:
                retVal = IDWX52DCiController.GetOverToolLifeTime(ref ppbOver, typeSize, sameTypeSize, m_controllerArrayRefIndex);
                break;
        }
        List<string> paramPassed = new List<string>
        {
            String.Format("{0}", ppbOver),
            String.Format("{0}", typeSize),
            String.Format("{0}", sameTypeSize),
        };

        WriteLogFileSync("GetOverToolLifeTime", paramPassed, String.Format("{0}", retVal));
        return (Convert.ToBoolean(retVal));
    }
    /// <summary>
    /// Same shape as GetOverToolLifeTime: ppbNear goes both ways by ref, and the log shows only the
    /// pointer value and the two sizes.
    /// </summary>
    public Boolean GetNearToolLifeTime(ref IntPtr ppbNear, UInt32 typeSize, UInt32 sameTypeSize) 
    {

        Byte retVal = 0;

        switch (m_controllerType)
        {
            case machineTypeEnum.DWX52D:
                retVal = IDWX52DController.GetNearToolLifeTime(ref ppbNear, typeSize, sameTypeSize, m_controllerArrayRefIndex);
                break;

            case machineTypeEnum.DWX52DC:
                retVal = IDWX52DCController.GetNearToolLifeTime(ref ppbNear, typeSize, sameTypeSize, m_controllerArrayRefIndex);
                break;

            case machineTypeEnum.DWX52DCi:
                retVal = IDWX52DCiController.GetNearToolLifeTime(ref ppbNear, typeSize, sameTypeSize, m_controllerArrayRefIndex);
                break;
        }

        List<string> paramPassed = new List<string>
        {
            String.Format("{0}", ppbNear),
            String.Format("{0}", typeSize),
            String.Format("{0}", sameTypeSize),
        };

        WriteLogFileSync("GetNearToolLifeTime", paramPassed, String.Format("{0}", retVal));
        return (Convert.ToBoolean(retVal));
    }
    /// <summary>
    /// Records that the tool of typeNumber and subIndex is in stocker stockerNumber. All three
    /// inputs are logged.
    /// </summary>
    public Boolean SetInsertedTool(UInt32 stockerNumber,UInt32 typeNumber, UInt32 subIndex)
    {
        Byte retVal = 0;

        switch (m_controllerType)
        {
            case machineTypeEnum.DWX52D:
                retVal = IDWX52DController.SetInsertedTool(stockerNumber, typeNumber, subIndex, m_controllerArrayRefIndex);
                break;

            case machineTypeEnum.DWX52DC:
                retVal = IDWX52DCController.SetInsertedTool(stockerNumber, typeNumber, subIndex, m_controllerArrayRefIndex);
                break;

            case machineTypeEnum.DWX52DCi:
                retVal = IDWX52DCiController.SetInsertedTool(stockerNumber, typeNumber, subIndex, m_controllerArrayRefIndex);
                break;
        }

        List<string> paramPassed = new List<string>
        {
            String.Format("{0}", stockerNumber),
            String.Format("{0}", typeNumber),
            String.Format("{0}", subIndex),
        };

        WriteLogFileSync("SetInsertedTool", paramPassed, String.Format("{0}", retVal));
        return (Convert.ToBoolean(retVal));
    }
    /// <summary>
    /// typeNumber and subIndex are replaced by the API's values for stockerNumber. With UNKNOWN
    /// they keep the caller's values.
    /// </summary>
    public Boolean GetInsertedTool(UInt32 stockerNumber, ref UInt32 typeNumber, ref UInt32 subIndex)
    {        
        Byte retVal = 0;

        switch (m_controllerType)
        {
            case machineTypeEnum.DWX52D:
                retVal = IDWX52DController.GetInsertedTool(stockerNumber, out typeNumber, out subIndex, m_controllerArrayRefIndex);
                break;

            case machineTypeEnum.DWX52DC:
                retVal = IDWX52DCController.GetInsertedTool(stockerNumber, out typeNumber, out subIndex, m_controllerArrayRefIndex);
                break;

            case machineTypeEnum.DWX52DCi:
                retVal = IDWX52DCiController.GetInsertedTool(stockerNumber, out typeNumber, out subIndex, m_controllerArrayRefIndex);
                break;
        }

        List<string> paramPassed = new List<string>
        {
            String.Format("{0}", stockerNumber),
            String.Format("{0}", typeNumber),
            String.Format("{0}", subIndex),
        };

        WriteLogFileSync("GetInsertedTool", paramPassed, String.Format("{0}", retVal));
        return (Convert.ToBoolean(retVal));
    }
    /// <summary>
    /// Assigns toolNumber to stocker stockerNumber; both are inputs and are logged as passed.
    /// </summary>
    public Boolean SetStockerToolNumber(UInt32 stockerNumber, UInt32 toolNumber) 
    {
        Byte retVal = 0;

        switch (m_controllerType)
        {
            case machineTypeEnum.DWX52D:
                retVal = IDWX52DController.SetStockerToolNumber(stockerNumber, toolNumber, m_controllerArrayRefIndex);
                break;

            case machineTypeEnum.DWX52DC:
                retVal = IDWX52DCController.SetStockerToolNumber(stockerNumber, toolNumber, m_controllerArrayRefIndex);
                break;

            case machineTypeEnum.DWX52DCi:
                retVal = IDWX52DCiController.SetStockerToolNumber(stockerNumber, toolNumber, m_controllerArrayRefIndex);
                break;
        }

        List<string> paramPassed = new List<string>
        {            
            String.Format("{0}", stockerNumber),
            String.Format("{0}", toolNumber),
        };

        WriteLogFileSync("SetStockerToolNumber", paramPassed, String.Format("{0}", retVal));
        return (Convert.ToBoolean(retVal));
    }
    /// <summary>
    /// toolNumber receives the number assigned to stockerNumber, logged after the call.
    /// </summary>
    public Boolean GetStockerToolNumber(UInt32 stockerNumber, ref UInt32 toolNumber) 
    {
        Byte retVal = 0;

        switch (m_controllerType)
        {
            case machineTypeEnum.DWX52D:
                retVal = IDWX52DController.GetStockerToolNumber(stockerNumber, out toolNumber, m_controllerArrayRefIndex);
                break;

            case machineTypeEnum.DWX52DC:
                retVal = IDWX52DCController.GetStockerToolNumber(stockerNumber, out toolNumber, m_controllerArrayRefIndex);
                break;

            case machineTypeEnum.DWX52DCi:
                retVal = IDWX52DCiController.GetStockerToolNumber(stockerNumber, out toolNumber, m_controllerArrayRefIndex);
                break;
        }

        List<string> paramPassed = new List<string>
        {
            String.Format("{0}", stockerNumber),
            String.Format("{0}", toolNumber),
        };

        WriteLogFileSync("GetStockerToolNumber", paramPassed, String.Format("{0}", retVal));
        return (Convert.ToBoolean(retVal));

    }
    /// <summary>
    /// priority is passed by ref, not out, so the API starts from the caller's value, and maxCount
    /// is forwarded unchanged. Both are logged after the call.
    /// </summary>
    public Boolean GetStockerToolPriority(ref UInt32 priority, UInt32 maxCount) 
    {
        Byte retVal = 0;

        switch (m_controllerType)
        {
            case machineTypeEnum.DWX52D:
                retVal = IDWX52DController.GetStockerToolPriority(ref priority, maxCount, m_controllerArrayRefIndex);
                break;

            case machineTypeEnum.DWX52DC:
                retVal = IDWX52DCController.GetStockerToolPriority(ref priority, maxCount, m_controllerArrayRefIndex);
                break;

            case machineTypeEnum.DWX52DCi:
                retVal = IDWX52DCiController.GetStockerToolPriority(ref priority, maxCount, m_controllerArrayRefIndex);
                break;
        }

        List<string> paramPassed = new List<string>
        {
            String.Format("{0}", priority),
            String.Format("{0}", maxCount),
        };

        WriteLogFileSync("GetStockerToolPriority", paramPassed, String.Format("{0}", retVal));
        return (Convert.ToBoolean(retVal));
    }
    /// <summary>
    /// type is forwarded unchanged as the decimal-point setting for NC code; only acceptance is
    /// returned.
    /// </summary>
    public Boolean SetNCCodeDecimalPointSetting(UInt32 type) 
    {
        Byte retVal = 0;
        switch (m_controllerType)
        {
            case machineTypeEnum.DWX52D:
                retVal = IDWX52DController.SetNCCodeDecimalPointSetting(type, m_controllerArrayRefIndex);
                break;

            case machineTypeEnum.DWX52DC:
                retVal = IDWX52DCController.SetNCCodeDecimalPointSetting(type, m_controllerArrayRefIndex);
                break;

            case machineTypeEnum.DWX52DCi:
                retVal = IDWX52DCiController.SetNCCodeDecimalPointSetting(type, m_controllerArrayRefIndex);
                break;
        }

        List<string> paramPassed = new List<string>
        {
            String.Format("{0}", type),
        };

        WriteLogFileSync("SetNCCodeDecimalPointSetting", paramPassed, String.Format("{0}", retVal));
        return (Convert.ToBoolean(retVal));

    }
    /// <summary>
    /// type receives the current decimal-point setting and is logged after the call.
    /// </summary>
    public Boolean GetNCCodeDecimalPointSetting(ref UInt32 type) 
    {
        Byte retVal = 0;
        switch (m_controllerType)
        {
            case machineTypeEnum.DWX52D:
                retVal = IDWX52DController.GetNCCodeDecimalPointSetting(out type, m_controllerArrayRefIndex);
                break;

            case machineTypeEnum.DWX52DC:
                retVal = IDWX52DCController.GetNCCodeDecimalPointSetting(out type, m_controllerArrayRefIndex);
                break;

            case machineTypeEnum.DWX52DCi:
                retVal = IDWX52DCiController.GetNCCodeDecimalPointSetting(out type, m_controllerArrayRefIndex);
                break;
        }

        List<string> paramPassed = new List<string>
        {
            String.Format("{0}", type),
        };

        WriteLogFileSync("GetNCCodeDecimalPointSetting", paramPassed, String.Format("{0}", retVal));
        return (Convert.ToBoolean(retVal));
    }
    /// <summary>
    /// percent is forwarded unchanged; no range is checked here, so the API decides which values it
    /// accepts.
    /// </summary>
    public Boolean SetMoveOverrideSpeed(UInt32 percent) 
    {
        Byte retVal = 0;
        switch (m_controllerType)
        {
            case machineTypeEnum.DWX52D:
                retVal = IDWX52DController.SetMoveOverrideSpeed(percent, m_controllerArrayRefIndex);
                break;

            case machineTypeEnum.DWX52DC:
                retVal = IDWX52DCController.SetMoveOverrideSpeed(percent, m_controllerArrayRefIndex);
                break;

            case machineTypeEnum.DWX52DCi:
                retVal = IDWX52DCiController.SetMoveOverrideSpeed(percent, m_controllerArrayRefIndex);
                break;
        }

        List<string> paramPassed = new List<string>
        {
            String.Format("{0}", percent),
        };

        WriteLogFileSync("SetMoveOverrideSpeed", paramPassed, String.Format("{0}", retVal));
        return (Convert.ToBoolean(retVal));
    }
    /// <summary>
    /// percent receives the current move override from the API and is logged after the call.
    /// </summary>
    public Boolean GetMoveOverrideSpeed(ref UInt32 percent) 
    {
        Byte retVal = 0;
        switch (m_controllerType)
        {
            case machineTypeEnum.DWX52D:
                retVal = IDWX52DController.GetMoveOverrideSpeed(out percent, m_controllerArrayRefIndex);
                break;

            case machineTypeEnum.DWX52DC:
                retVal = IDWX52DCController.GetMoveOverrideSpeed(out percent, m_controllerArrayRefIndex);
                break;

            case machineTypeEnum.DWX52DCi:
                retVal = IDWX52DCiController.GetMoveOverrideSpeed(out percent, m_controllerArrayRefIndex);
                break;
        }

        List<string> paramPassed = new List<string>
        {
            String.Format("{0}", percent),
        };

        WriteLogFileSync("GetMoveOverrideSpeed", paramPassed, String.Format("{0}", retVal));
        return (Convert.ToBoolean(retVal));
    }
    /// <summary>
    /// percent is forwarded unchanged as the spindle override; the API decides what range it
    /// accepts.
    /// </summary>
    public Boolean SetSpindleOverrideSpeed(UInt32 percent) 
    {
        Byte retVal = 0;
        switch (m_controllerType)
        {
            case machineTypeEnum.DWX52D:
                retVal = IDWX52DController.SetSpindleOverrideSpeed(percent, m_controllerArrayRefIndex);
                break;

            case machineTypeEnum.DWX52DC:
                retVal = IDWX52DCController.SetSpindleOverrideSpeed(percent, m_controllerArrayRefIndex);
                break;

            case machineTypeEnum.DWX52DCi:
                retVal = IDWX52DCiController.SetSpindleOverrideSpeed(percent, m_controllerArrayRefIndex);
                break;
        }

        List<string> paramPassed = new List<string>
        {
            String.Format("{0}", percent),
        };

        WriteLogFileSync("SetSpindleOverrideSpeed", paramPassed, String.Format("{0}", retVal));
        return (Convert.ToBoolean(retVal));
    }
    /// <summary>
    /// percent receives the current spindle override from the API.
    /// </summary>
    public Boolean GetSpindleOverrideSpeed(ref UInt32 percent) 
    {
        Byte retVal = 0;
        switch (m_controllerType)
        {
            case machineTypeEnum.DWX52D:
                retVal = IDWX52DController.GetSpindleOverrideSpeed(out percent, m_controllerArrayRefIndex);
                break;

            case machineTypeEnum.DWX52DC:
                retVal = IDWX52DCController.GetSpindleOverrideSpeed(out percent, m_controllerArrayRefIndex);
                break;

            case machineTypeEnum.DWX52DCi:
                retVal = IDWX52DCiController.GetSpindleOverrideSpeed(out percent, m_controllerArrayRefIndex);
                break;
        }

        List<string> paramPassed = new List<string>
        {
            String.Format("{0}", percent),
        };

        WriteLogFileSync("GetSpindleOverrideSpeed", paramPassed, String.Format("{0}", retVal));
        return (Convert.ToBoolean(retVal));
    }
    /// <summary>
    /// Passes id as a char array of its own length. A null id throws at ToCharArray. The log shows
    /// the text as sent.
    /// </summary>
    public Boolean SetPortIDString(String id) 
    {
        Byte retVal = 0;
        Char[] buffer = new char[256];
        GCHandle gcHan = GCHandle.Alloc(buffer, GCHandleType.Pinned);

        buffer = id.ToCharArray();

        switch (m_controllerType)
        {
            case machineTypeEnum.DWX52D:
                retVal = IDWX52DController.SetPortIDString(buffer, m_controllerArrayRefIndex);
                break;

            case machineTypeEnum.DWX52DC:
                retVal = IDWX52DCController.SetPortIDString(buffer, m_controllerArrayRefIndex);
                break;

            case machineTypeEnum.DWX52DCi:
                retVal = IDWX52DCiController.SetPortIDString(buffer, m_controllerArrayRefIndex);
                break;
        }

        gcHan.Free();

        List<string> paramPassed = new List<string>
        {
            String.Format("{0}", new String(buffer)),
        }; 
        
        WriteLogFileSync("SetPortIDString", paramPassed, String.Format("{0}", retVal));
        return (Convert.ToBoolean(retVal));
    }
    /// <summary>
    /// The caller sizes the buffer through maxLength, and maxLength 0 gives an empty array. The
    /// result keeps the characters the API reports, and a reported length beyond maxLength makes
    /// the String constructor throw.
    /// </summary>
    public String GetPortIDString(UInt32 maxLength)
    {
        String retVal = "NOT_SET";
        UInt32 strLengthReturned = 0;
        char[] buffer = new char[maxLength];
        GCHandle gcHan = GCHandle.Alloc(buffer, GCHandleType.Pinned);

        switch (m_controllerType)
        {
            case machineTypeEnum.DWX52D:
                strLengthReturned = IDWX52DController.GetPortIDString(buffer, maxLength, m_controllerArrayRefIndex);
                retVal = new String(buffer, 0, Convert.ToInt32(strLengthReturned));
                break;

            case machineTypeEnum.DWX52DC:
                strLengthReturned = IDWX52DCController.GetPortIDString(buffer, maxLength, m_controllerArrayRefIndex);
                retVal = new String(buffer, 0, Convert.ToInt32(strLengthReturned));
                break;

            case machineTypeEnum.DWX52DCi:
                strLengthReturned = IDWX52DCiController.GetPortIDString(buffer, maxLength, m_controllerArrayRefIndex);
                retVal = new String(buffer, 0, Convert.ToInt32(strLengthReturned));
                break;
        }

        gcHan.Free();

        List<string> paramPassed = new List<string>
        {
            String.Format("{0}", new String(buffer), String.Format("{0}", maxLength)),
        };

        WriteLogFileSync("GetPortIDString", paramPassed, String.Format("{0}", retVal));
        return (retVal);
    }
    /// <summary>
    /// Only DWX52DC has a call. The DWX52D and DWX52DCi cases are empty, so those models always
    /// return false and send nothing.
    /// </summary>
    public Boolean SetEnableDataBuffering(Boolean bEnable) 
    {
        Byte retVal = 0;

        switch (m_controllerType)
        {
            case machineTypeEnum.DWX52DC:
                retVal = IDWX52DCController.SetEnableDataBuffering(bEnable, m_controllerArrayRefIndex);
                break;

            case machineTypeEnum.DWX52D:
                break;

            case machineTypeEnum.DWX52DCi:
                break;
        }

        List<string> paramPassed = new List<string>
        {
            String.Format("{0}", bEnable),
        };

        WriteLogFileSync("SetEnableDataBuffering", paramPassed, String.Format("{0}", retVal));
        return (Convert.ToBoolean(retVal));
    }
    /// <summary>
    /// The DWX52DC API reports the state as UInt32 here, unlike GetDataBufferingState's Boolean.
    /// The other models leave state as passed and return false.
    /// </summary>
    public Boolean GetEnableDataBuffering(ref UInt32 state) 
    {
        Byte retVal = 0;

        switch (m_controllerType)
        {
            case machineTypeEnum.DWX52DC:
                retVal = IDWX52DCController.GetEnableDataBuffering(out state, m_controllerArrayRefIndex);
                break;

            case machineTypeEnum.DWX52D:
                break;

            case machineTypeEnum.DWX52DCi:
                break;
        }

        List<string> paramPassed = new List<string>
        {
            String.Format("{0}", state),
        };

        WriteLogFileSync("GetEnableDataBuffering", paramPassed, String.Format("{0}", retVal));
        return (Convert.ToBoolean(retVal));
    }
    /// <summary>
    /// x, y and z are signed Int32 values forwarded unchanged; negative corrections are therefore
    /// representable.
    /// </summary>
    public Boolean SetUserLengthCorrection(Int32 x, Int32 y, Int32 z) 
    {
        Byte retVal = 0;
        switch (m_controllerType)
        {
            case machineTypeEnum.DWX52D:
                retVal = IDWX52DController.SetUserLengthCorrection(x ,y ,z,m_controllerArrayRefIndex);
                break;

            case machineTypeEnum.DWX52DC:
                retVal = IDWX52DCController.SetUserLengthCorrection(x, y, z, m_controllerArrayRefIndex);
                break;

            case machineTypeEnum.DWX52DCi: 
                retVal = IDWX52DCiController.SetUserLengthCorrection(x, y, z, m_controllerArrayRefIndex);
                break;
        }

        List<string> paramPassed = new List<string>
        {
            String.Format("{0}", x),
            String.Format("{0}", y),
            String.Format("{0}", z)
        };

        WriteLogFileSync("SetUserLengthCorrection", paramPassed, String.Format("{0}", retVal));
        return (Convert.ToBoolean(retVal));
    }
    /// <summary>
    /// x, y and z are each replaced through out arguments and then logged in order.
    /// </summary>
    public Boolean GetUserLengthCorrection(ref Int32 x, ref Int32 y, ref Int32 z) 
    {
        Byte retVal = 0;

        switch (m_controllerType)
        {
            case machineTypeEnum.DWX52D:
                retVal = IDWX52DController.GetUserLengthCorrection(out x, out y, out z, m_controllerArrayRefIndex);
                break;

            case machineTypeEnum.DWX52DC:
                retVal = IDWX52DCController.GetUserLengthCorrection(out x, out y, out z, m_controllerArrayRefIndex);
                break;

            case machineTypeEnum.DWX52DCi:
                retVal = IDWX52DCiController.GetUserLengthCorrection(out x, out y, out z, m_controllerArrayRefIndex);
                break;
        }

        List<string> paramPassed = new List<string>
        {
            String.Format("{0}", x),
            String.Format("{0}", y),
            String.Format("{0}", z),
        };

        WriteLogFileSync("GetUserLengthCorrection", paramPassed, String.Format("{0}", retVal));
        return (Convert.ToBoolean(retVal));
    }
    /// <summary>
    /// Forwards signed x, y and z unchanged as the user origin correction.
    /// </summary>
    public Boolean SetUserOriginCorrection(Int32 x ,Int32 y, Int32 z) 
    {
        Byte retVal = 0;
        switch (m_controllerType)
        {
            case machineTypeEnum.DWX52D:
                retVal = IDWX52DController.SetUserOriginCorrection(x, y, z, m_controllerArrayRefIndex);
                break;

            case machineTypeEnum.DWX52DC:
                retVal = IDWX52DCController.SetUserOriginCorrection(x, y, z, m_controllerArrayRefIndex);
                break;

            case machineTypeEnum.DWX52DCi:
                retVal = IDWX52DCiController.SetUserOriginCorrection(x, y, z, m_controllerArrayRefIndex);
                break;
        }

        List<string> paramPassed = new List<string>
        {
            String.Format("{0}", x),
            String.Format("{0}", y),
            String.Format("{0}", z)
        };

        WriteLogFileSync("SetUserOriginCorrection", paramPassed, String.Format("{0}", retVal));
        return (Convert.ToBoolean(retVal));
    }
    /// <summary>
    /// x, y and z receive the stored origin correction; with UNKNOWN all three keep the caller's
    /// values.
    /// </summary>
    public Boolean GetUserOriginCorrection(ref Int32 x, ref Int32 y, ref Int32 z) 
    {
        Byte retVal = 0;
        switch (m_controllerType)
        {
            case machineTypeEnum.DWX52D:
                retVal = IDWX52DController.GetUserOriginCorrection(out x, out y, out z, m_controllerArrayRefIndex);
                break;

            case machineTypeEnum.DWX52DC:
                retVal = IDWX52DCController.GetUserOriginCorrection(out x, out y, out z, m_controllerArrayRefIndex);
                break;

            case machineTypeEnum.DWX52DCi:
                retVal = IDWX52DCiController.GetUserOriginCorrection(out x, out y, out z, m_controllerArrayRefIndex);
                break;
        }

        List<string> paramPassed = new List<string>
        {
            String.Format("{0}", x),
            String.Format("{0}", y),
            String.Format("{0}", z),
        };

        WriteLogFileSync("GetUserOriginCorrection", paramPassed, String.Format("{0}", retVal));
        return (Convert.ToBoolean(retVal));
    }
    /// <summary>
    /// a is a single signed value forwarded unchanged as the rotary backside correction.
    /// </summary>
    public Boolean SetUserRotaryBacksideCorrection(Int32 a) 
    {
        Byte retVal = 0;
        switch (m_controllerType)
        {
            case machineTypeEnum.DWX52D:
                retVal = IDWX52DController.SetUserRotaryBacksideCorrection(a, m_controllerArrayRefIndex);
                break;

            case machineTypeEnum.DWX52DC:
                retVal = IDWX52DCController.SetUserRotaryBacksideCorrection(a, m_controllerArrayRefIndex);
                break;

            case machineTypeEnum.DWX52DCi:
                 retVal = IDWX52DCiController.SetUserRotaryBacksideCorrection(a, m_controllerArrayRefIndex);
                break;
        }

        List<string> paramPassed = new List<string>
        {
            String.Format("{0}", a),
        };

        WriteLogFileSync("SetUserRotaryBacksideCorrection", paramPassed, String.Format("{0}", retVal));
        return (Convert.ToBoolean(retVal));
    }
    /// <summary>
    /// a receives the stored rotary backside correction and is logged after the call.
    /// </summary>
    public Boolean GetUserRotaryBacksideCorrection(ref Int32 a) 
    {
        Byte retVal = 0;
        switch (m_controllerType)
        {
            case machineTypeEnum.DWX52D:
                retVal = IDWX52DController.GetUserRotaryBacksideCorrection(out a,m_controllerArrayRefIndex);
                break;

            case machineTypeEnum.DWX52DC:
                 retVal = IDWX52DCController.GetUserRotaryBacksideCorrection(out a, m_controllerArrayRefIndex);
                break;

            case machineTypeEnum.DWX52DCi:
                 retVal = IDWX52DCiController.GetUserRotaryBacksideCorrection(out a, m_controllerArrayRefIndex);
                break;
        }
        
        List<string> paramPassed = new List<string>
        {
            String.Format("{0}", a),
        };

        WriteLogFileSync("GetUserRotaryBacksideCorrection", paramPassed, String.Format("{0}", retVal));
        return (Convert.ToBoolean(retVal));
    }
    /// <summary>
    /// a receives the spindle unit's work time as a UInt32 from the API.
    /// </summary>
    public Boolean GetSpindleUnitWorkTime(ref UInt32 a) 
    {
        Byte retVal = 0;
        switch (m_controllerType)
        {
            case machineTypeEnum.DWX52D:
                retVal = IDWX52DController.GetSpindleUnitWorkTime(out a, m_controllerArrayRefIndex);
                break;

            case machineTypeEnum.DWX52DC:
                retVal = IDWX52DCController.GetSpindleUnitWorkTime(out a, m_controllerArrayRefIndex);
                break;

            case machineTypeEnum.DWX52DCi:
                retVal = IDWX52DCiController.GetSpindleUnitWorkTime(out a, m_controllerArrayRefIndex);
                break;
        }

        List<string> paramPassed = new List<string>
        {
            String.Format("{0}", a),
        };

        WriteLogFileSync("GetSpindleUnitWorkTime", paramPassed, String.Format("{0}", retVal));
        return (Convert.ToBoolean(retVal));            
    }
    /// <summary>
    /// Clears the stored spindle work time for this handle and returns only the API's acceptance.
    /// </summary>
    public Boolean ClearSpindleUnitWorkTime() 
    {
        Byte retVal = 0;
        switch (m_controllerType)
        {
            case machineTypeEnum.DWX52D:
                retVal = IDWX52DController.ClearSpindleUnitWorkTime(m_controllerArrayRefIndex);
                break;

            case machineTypeEnum.DWX52DC:
                retVal = IDWX52DCController.ClearSpindleUnitWorkTime(m_controllerArrayRefIndex);
                break;

            case machineTypeEnum.DWX52DCi:
                retVal = IDWX52DCiController.ClearSpindleUnitWorkTime(m_controllerArrayRefIndex);
                break;
        }

        WriteLogFileSync("ClearSpindleUnitWorkTime", null, String.Format("{0}", retVal));
        return (Convert.ToBoolean(retVal));
    }
    /// <summary>
    /// Reads the serial number into a caller-sized buffer and returns the reported number of
    /// characters. A maxLength too small for the serial can only yield what fits, and a reported
    /// length above maxLength throws in the String constructor.
    /// </summary>
    public String GetProductSerialNumber(UInt32 maxLength)
    {
        UInt32 strLengthReturned = 0;
        String retVal = "NOT_SET";
        char[] buffer = new char[maxLength];
        GCHandle gcHan = GCHandle.Alloc(buffer, GCHandleType.Pinned);

        switch (m_controllerType)
        {
            case machineTypeEnum.DWX52D:
                strLengthReturned = IDWX52DController.GetProductSerialNumber(buffer, maxLength, m_controllerArrayRefIndex);
                retVal = new String(buffer, 0, Convert.ToInt32(strLengthReturned));
                break;

            case machineTypeEnum.DWX52DC:
                strLengthReturned = IDWX52DCController.GetProductSerialNumber(buffer, maxLength, m_controllerArrayRefIndex);
                retVal = new String(buffer, 0, Convert.ToInt32(strLengthReturned));
                break;

            case machineTypeEnum.DWX52DCi:
                strLengthReturned = IDWX52DCiController.GetProductSerialNumber(buffer, maxLength, m_controllerArrayRefIndex);
                retVal = new String(buffer, 0, Convert.ToInt32(strLengthReturned));
                break;
        }

        gcHan.Free();

        List<string> paramPassed = new List<string>
        {
            String.Format("{0}", new String(buffer)),
            String.Format("{0}", maxLength),
        };

        WriteLogFileSync("GetProductSerialNumber", paramPassed, String.Format("{0}", retVal));
        return (retVal);
    }
    /// <summary>
    /// target is forwarded only for DWX52DC and DWX52DCi; the DWX52D API overload takes no target,
    /// so that argument does not reach the DWX52D API. The buffer length and the result handling
    /// are the same as in GetProductSerialNumber.
    /// </summary>
    public String GetFirmwareVersion(UInt32 target, UInt32 maxLength)
    {
        UInt32 strLengthReturned = 0;
        String retVal = "NOT_SET";
        char[] buffer = new char[maxLength];
        GCHandle gcHan = GCHandle.Alloc(buffer, GCHandleType.Pinned);

        switch (m_controllerType)
        {
            case machineTypeEnum.DWX52D:
                strLengthReturned = IDWX52DController.GetFirmwareVersion(buffer, maxLength, m_controllerArrayRefIndex);
                retVal = new String(buffer, 0, Convert.ToInt32(strLengthReturned));
                break;

            case machineTypeEnum.DWX52DC:
                strLengthReturned = IDWX52DCController.GetFirmwareVersion(target ,buffer, maxLength, m_controllerArrayRefIndex);
                retVal = new String(buffer, 0, Convert.ToInt32(strLengthReturned));
                break;

            case machineTypeEnum.DWX52DCi:
                strLengthReturned = IDWX52DCiController.GetFirmwareVersion(target, buffer, maxLength, m_controllerArrayRefIndex);
                retVal = new String(buffer, 0, Convert.ToInt32(strLengthReturned));
                break;
        }

        gcHan.Free();

        List<string> paramPassed = new List<string>
        {
            String.Format("{0}", target),
            String.Format("{0}", new String(buffer)),
            String.Format("{0}", maxLength),
        };

        WriteLogFileSync("GetFirmwareVersion", paramPassed, String.Format("{0}", retVal));
        return (retVal);
    }
    /// <summary>
    /// The caller sets the buffer size. getGenericEnum(SYSTEM_REPORT_MAX_LENGTH) returns the
    /// current model's constant for this limit. The report is cut to the length the API returns.
    /// </summary>
    public String GetSystemReport(UInt32 maxLength)
    {
        String retVal = "NOT_SET";
        UInt32 strLengthReturned = 0;
        char[] buffer = new char[maxLength];
        GCHandle gcHan = GCHandle.Alloc(buffer, GCHandleType.Pinned);

        switch (m_controllerType)
        {
            case machineTypeEnum.DWX52D:
                strLengthReturned = IDWX52DController.GetSystemReport(buffer, maxLength, m_controllerArrayRefIndex);
                retVal = new String(buffer, 0, Convert.ToInt32(strLengthReturned));
                break;

            case machineTypeEnum.DWX52DC:
                strLengthReturned = IDWX52DCController.GetSystemReport(buffer, maxLength, m_controllerArrayRefIndex);
                retVal = new String(buffer, 0, Convert.ToInt32(strLengthReturned));
                break;

            case machineTypeEnum.DWX52DCi:
                strLengthReturned = IDWX52DCiController.GetSystemReport(buffer, maxLength, m_controllerArrayRefIndex);
                retVal = new String(buffer, 0, Convert.ToInt32(strLengthReturned));
                break;
        }

        gcHan.Free();

        List<string> paramPassed = new List<string>
        {
            String.Format("{0}", new String(buffer)),
            String.Format("{0}", maxLength),
        };

        WriteLogFileSync("GetSystemReport", paramPassed, String.Format("{0}", retVal));
        return (retVal);
    }
    /// <summary>
    /// For the entry at index, time receives a Double and id and param receive UInt16 values. All
    /// four are logged after the call.
    /// </summary>
    public Boolean GetErrorLog(UInt32 index, ref Double time, ref UInt16 id, ref UInt16 param) 
    {
        Byte retVal = 0;
        switch (m_controllerType)
        {
            case machineTypeEnum.DWX52D:
                retVal = IDWX52DController.GetErrorLog(index, out time, out id, out param, m_controllerArrayRefIndex);
                break;

            case machineTypeEnum.DWX52DC:
                retVal = IDWX52DCController.GetErrorLog(index, out time, out id, out param, m_controllerArrayRefIndex);
                break;

            case machineTypeEnum.DWX52DCi:
                retVal = IDWX52DCiController.GetErrorLog(index, out time, out id, out param, m_controllerArrayRefIndex);
                break;
        }

        List<string> paramPassed = new List<string>
        {
            String.Format("{0}", index),
            String.Format("{0}", time),
            String.Format("{0}", id),
            String.Format("{0}", param),
        };

        WriteLogFileSync("GetErrorLog", paramPassed, String.Format("{0}", retVal));
        return (Convert.ToBoolean(retVal));
    }
    /// <summary>
    /// count receives the number of error-log entries, which GetErrorLog then reads by index.
    /// </summary>
    public Boolean GetErrorLogCount(ref UInt32 count)
    {
        Byte retVal = 0;
        switch (m_controllerType)
        {
            case machineTypeEnum.DWX52D:
                retVal = IDWX52DController.GetErrorLogCount(out count, m_controllerArrayRefIndex);
                break;

            case machineTypeEnum.DWX52DC:
                retVal = IDWX52DCController.GetErrorLogCount(out count, m_controllerArrayRefIndex);
                break;

            case machineTypeEnum.DWX52DCi:
                retVal = IDWX52DCiController.GetErrorLogCount(out count, m_controllerArrayRefIndex);
                break;
        }

        List<string> paramPassed = new List<string>
        {
            String.Format("{0}", count),
        };

        WriteLogFileSync("GetErrorLogCount", paramPassed, String.Format("{0}", retVal));
        return (Convert.ToBoolean(retVal));
    }
    /// <summary>
    /// Starts the beacon for this handle and logs only the API's Byte result.
    /// </summary>
    public Boolean StartBeacon()
    {
        Byte retVal = 0;
        switch (m_controllerType)
        {
            case machineTypeEnum.DWX52D:
                retVal = IDWX52DController.StartBeacon(m_controllerArrayRefIndex);
                break;

            case machineTypeEnum.DWX52DC:
                retVal = IDWX52DCController.StartBeacon(m_controllerArrayRefIndex);
                break;

            case machineTypeEnum.DWX52DCi:
                retVal = IDWX52DCiController.StartBeacon(m_controllerArrayRefIndex);
                break;
        }
        WriteLogFileSync("StartBeacon", null, String.Format("{0}", retVal));
        return (Convert.ToBoolean(retVal));
    }
    /// <summary>
    /// No case exists for DWX52DC, so that model sends nothing and returns false.
    /// </summary>
    public Boolean SetEnableCleaningDiscAdapter(Boolean bEnable) // DWX-52D and DWX-52DCi only functions
    {
        Byte retVal = 0;
        switch (m_controllerType)
        {
            case machineTypeEnum.DWX52D:
                retVal = IDWX52DController.SetEnableCleaningDiscAdapter(bEnable, m_controllerArrayRefIndex);
                break;

            case machineTypeEnum.DWX52DCi:
                retVal = IDWX52DCiController.SetEnableCleaningDiscAdapter(bEnable, m_controllerArrayRefIndex);
                break;
        }

        List<string> paramPassed = new List<string>
        {
            String.Format("{0}", bEnable),
        };

        WriteLogFileSync("SetEnableCleaningDiscAdapter", paramPassed, String.Format("{0}", retVal));
        return (Convert.ToBoolean(retVal));
    }
    /// <summary>
    /// For DWX52DC and UNKNOWN, bEnable keeps the caller's value and false is returned.
    /// </summary>
    public Boolean GetEnableCleaningDiscAdapter(ref Boolean bEnable) // DWX-52D and DWX-52DCi only functions
    {
        Byte retVal = 0;
        switch (m_controllerType)
        {
            case machineTypeEnum.DWX52D:
                retVal = IDWX52DController.GetEnableCleaningDiscAdapter(out bEnable, m_controllerArrayRefIndex);
                break;

            case machineTypeEnum.DWX52DCi:
                retVal = IDWX52DCiController.GetEnableCleaningDiscAdapter(out bEnable, m_controllerArrayRefIndex);
                break;
        }

        List<string> paramPassed = new List<string>
        {
            String.Format("{0}", bEnable),
        };

        WriteLogFileSync("GetEnableCleaningDiscAdapter", paramPassed, String.Format("{0}", retVal));
        return (Convert.ToBoolean(retVal));
    }
    /// <summary>
    /// Only DWX52DC and DWX52DCi call the API. For DWX52D, number is left as passed and false is
    /// returned.
    /// </summary>
    public Boolean GetCurrentDiscAdapterStockerNumber(ref UInt32 number) // DWX-52DC and DWX-52DCi only functions
    {
        Byte retVal = 0;
        switch (m_controllerType)
        {
            case machineTypeEnum.DWX52DC:
                retVal = IDWX52DCController.GetCurrentDiscAdapterStockerNumber(out number, m_controllerArrayRefIndex);
                break;

            case machineTypeEnum.DWX52DCi:
                retVal = IDWX52DCiController.GetCurrentDiscAdapterStockerNumber(out number, m_controllerArrayRefIndex);
                break;

            case machineTypeEnum.DWX52D:
                break;
        }

        List<string> paramPassed = new List<string>
        {
            String.Format("{0}", number),
        };

        WriteLogFileSync("GetCurrentDiscAdapterStockerNumber", paramPassed, String.Format("{0}", retVal));
        return (Convert.ToBoolean(retVal));
    }
    /// <summary>
    /// id is the caller's byte array and maxCount its count. Both are forwarded to the API, and the
    /// DWX52D case sends nothing.
    /// </summary>
    public Boolean GetDiscAdapterMagazineStatus(Byte [] id, UInt32 maxCount) // DWX-52DC and DWX-52DCi only functions
    {
        Byte retVal = 0;
        switch (m_controllerType)
        {
            case machineTypeEnum.DWX52DC:
                retVal = IDWX52DCController.GetDiscAdapterMagazineStatus(id, maxCount, m_controllerArrayRefIndex);
                break;

            case machineTypeEnum.DWX52DCi:
                retVal = IDWX52DCiController.GetDiscAdapterMagazineStatus(id, maxCount, m_controllerArrayRefIndex);
                break;

            case machineTypeEnum.DWX52D:
                break;
        }

        List<string> paramPassed = new List<string>
        {
            String.Format("{0}", id),
            String.Format("{0}", maxCount),
        };

        WriteLogFileSync("GetDiscAdapterMagazineStatus", paramPassed, String.Format("{0}", retVal));
        return (Convert.ToBoolean(retVal));
    }
    /// <summary>
    /// Passes name as a char array for adapter id. A null name throws at ToCharArray, and the
    /// DWX52D case sends nothing and returns false.
    /// </summary>
    public Boolean SetDiscAdapterName(Byte id, String name) // DWX-52DC and DWX-52DCi only functions
    {
        Byte retVal = 0;
        Char[] buffer = new char[256];
        GCHandle gcHan = GCHandle.Alloc(buffer, GCHandleType.Pinned);

        buffer = name.ToCharArray();

        switch (m_controllerType)
        {
            case machineTypeEnum.DWX52DC:
                retVal = IDWX52DCController.SetDiscAdapterName(id, buffer, m_controllerArrayRefIndex);
                break;

            case machineTypeEnum.DWX52DCi:
                retVal = IDWX52DCiController.SetDiscAdapterName(id, buffer, m_controllerArrayRefIndex);
                break;

            case machineTypeEnum.DWX52D:
                break;
        }

        gcHan.Free();

        List<string> paramPassed = new List<string>
        {
            String.Format("{0}", id),
            String.Format("{0}", new String(buffer)),
        };

        WriteLogFileSync("SetDiscAdapterName", paramPassed, String.Format("{0}", retVal));
        return (Convert.ToBoolean(retVal));
    }
    /// <summary>
    /// Reads the adapter name into a caller-sized buffer, cut to the reported length. For DWX52D
    /// and UNKNOWN no call is made and "NOT_SET" is returned.
    /// </summary>
    public String GetDiscAdapterName(Byte id, UInt32 maxLength)
    {
        UInt32 strLengthReturned = 0;
        String retVal = "NOT_SET";
        char[] buffer = new char[maxLength];
        GCHandle gcHan = GCHandle.Alloc(buffer, GCHandleType.Pinned);

        switch (m_controllerType)
        {
            case machineTypeEnum.DWX52DC:
                strLengthReturned = IDWX52DCController.GetDiscAdapterName(id ,buffer, maxLength, m_controllerArrayRefIndex);
                retVal = new String(buffer, 0, Convert.ToInt32(strLengthReturned));
                break;

            case machineTypeEnum.DWX52DCi:
                strLengthReturned = IDWX52DCiController.GetDiscAdapterName(id, buffer, maxLength, m_controllerArrayRefIndex);
                retVal = new String(buffer, 0, Convert.ToInt32(strLengthReturned));
                break;

            case machineTypeEnum.DWX52D:
                break;
        }

        gcHan.Free();

        List<string> paramPassed = new List<string>
        {
            String.Format("{0}", id),
            String.Format("{0}", new String(buffer)),
            String.Format("{0}", maxLength),
        };

        WriteLogFileSync("GetDiscAdapterName", paramPassed, String.Format("{0}", retVal));
        return (retVal);
    }
    /// <summary>
    /// id is passed by ref, so the API may both read and change it. The value logged is the one
    /// after the call.
    /// </summary>
    public Boolean BeginCheckDiscAdapter(ref Byte id) // DWX-52DC and DWX-52DCi only functions
    {
        Byte retVal = 0;
        switch (m_controllerType)
        {
            case machineTypeEnum.DWX52DC:
                retVal =  IDWX52DCController.BeginCheckDiscAdapter(ref id, m_controllerArrayRefIndex);
                break;

            case machineTypeEnum.DWX52DCi:
                retVal = IDWX52DCiController.BeginCheckDiscAdapter(ref id, m_controllerArrayRefIndex);
                break;

            case machineTypeEnum.DWX52D:
                break;
        }

        List<string> paramPassed = new List<string>
        {
            String.Format("{0}", id),
        };

        WriteLogFileSync("BeginCheckDiscAdapter", paramPassed, String.Format("{0}", retVal));
        return (Convert.ToBoolean(retVal));
    }
    /// <summary>
    /// result receives the outcome code of the last disc adapter check on DWX52DC and DWX52DCi;
    /// DWX52D returns false.
    /// </summary>
    public Boolean GetLastCheckDiscAdapterResult(ref UInt32 result) // DWX-52DC and DWX-52DCi only functions
    {
        Byte retVal = 0;
        switch (m_controllerType)
        {
            case machineTypeEnum.DWX52DC:
                retVal =  IDWX52DCController.GetLastCheckDiscAdapterResult(out result, m_controllerArrayRefIndex);
                break;

            case machineTypeEnum.DWX52DCi:
                 retVal = IDWX52DCiController.GetLastCheckDiscAdapterResult(out result, m_controllerArrayRefIndex);
                break;

            case machineTypeEnum.DWX52D:
                break;
        }

        List<string> paramPassed = new List<string>
        {
            String.Format("{0}", result),
        };

        WriteLogFileSync("GetLastCheckDiscAdapterResult", paramPassed, String.Format("{0}", retVal));
        return (Convert.ToBoolean(retVal));
    }
    /// <summary>
    /// bEnable is forwarded on DWX52DC and DWX52DCi only, and logged as True or False.
    /// </summary>
    public Boolean SetEnableDiscChanger(Boolean bEnable) // DWX-52DC and DWX-52DCi only functions
    {
        Byte retVal = 0;
        switch (m_controllerType)
        {
            case machineTypeEnum.DWX52DC:
                retVal = IDWX52DCController.SetEnableDiscChanger(bEnable,m_controllerArrayRefIndex);
                break;

            case machineTypeEnum.DWX52DCi:
                retVal = IDWX52DCiController.SetEnableDiscChanger(bEnable, m_controllerArrayRefIndex);
                break;

            case machineTypeEnum.DWX52D:
                break;
        }

        List<string> paramPassed = new List<string>
        {
            String.Format("{0}", bEnable),
        };

        WriteLogFileSync("SetEnableDiscChanger", paramPassed, String.Format("{0}", retVal));
        return (Convert.ToBoolean(retVal));
    }
    /// <summary>
    /// bEnable receives the changer state on DWX52DC and DWX52DCi; otherwise it keeps the caller's
    /// value.
    /// </summary>
    public Boolean GetEnableDiscChanger(ref Boolean bEnable) // DWX-52DC and DWX-52DCi only functions
    {
        Byte retVal = 0;
        switch (m_controllerType)
        {
            case machineTypeEnum.DWX52DC:
                retVal = IDWX52DCController.GetEnableDiscChanger(out bEnable,m_controllerArrayRefIndex);
                break;

            case machineTypeEnum.DWX52DCi:
                retVal = IDWX52DCiController.GetEnableDiscChanger(out bEnable, m_controllerArrayRefIndex);
                break;

            case machineTypeEnum.DWX52D:
                break;
        }

        List<string> paramPassed = new List<string>
        {
            String.Format("{0}", bEnable),
        };

        WriteLogFileSync("GetEnableDiscChanger", paramPassed, String.Format("{0}", retVal));
        return (Convert.ToBoolean(retVal));
    }
    /// <summary>
    /// status is the caller's UInt32 array and maxCount its count. GetAdapterJobStatusString reads
    /// six entries this way on DWX52DC.
    /// </summary>
    public Boolean GetDiscAdapterStockerJobStatus(UInt32 [] status ,UInt32 maxCount)
    {
        Byte retVal = 0;
        switch (m_controllerType)
        {
            case machineTypeEnum.DWX52DC:
                retVal = IDWX52DCController.GetDiscAdapterStockerJobStatus(status, maxCount ,m_controllerArrayRefIndex);
                break;

            case machineTypeEnum.DWX52DCi:
                retVal = IDWX52DCiController.GetDiscAdapterStockerJobStatus(status, maxCount, m_controllerArrayRefIndex);
                break;

            case machineTypeEnum.DWX52D:
                break;
        }

        List<string> paramPassed = new List<string>
        {
            String.Format("{0}", status),
            String.Format("{0}", maxCount),
        };

        WriteLogFileSync("GetDiscAdapterStockerJobStatus", paramPassed, String.Format("{0}", retVal));
        return (Convert.ToBoolean(retVal));
    }
    /// <summary>
    /// Starts the emergency adapter release on DWX52DC and DWX52DCi. DWX52D makes no call and
    /// returns false.
    /// </summary>
    public Boolean StartEmergencyAdapterRelease()
    {
        Byte retVal = 0;
        switch (m_controllerType)
        {
            case machineTypeEnum.DWX52DC:
                retVal = IDWX52DCController.StartEmergencyAdapterRelease(m_controllerArrayRefIndex);
                break;

            case machineTypeEnum.DWX52DCi:
                retVal = IDWX52DCiController.StartEmergencyAdapterRelease(m_controllerArrayRefIndex);
                break;

            case machineTypeEnum.DWX52D:
                break;
        }

        WriteLogFileSync("StartEmergencyAdapterRelease", null, String.Format("{0}", retVal));
        return (Convert.ToBoolean(retVal));
    }
    /// <summary>
    /// Moves the emergency adapter release on by one step for DWX52DC and DWX52DCi; DWX52D returns
    /// false.
    /// </summary>
    public Boolean AdvanceEmergencyAdapterRelease()
    {
        Byte retVal = 0;
        switch (m_controllerType)
        {
            case machineTypeEnum.DWX52DC:
                retVal = IDWX52DCController.AdvanceEmergencyAdapterRelease(m_controllerArrayRefIndex);
                break;

            case machineTypeEnum.DWX52DCi:
                retVal = IDWX52DCiController.AdvanceEmergencyAdapterRelease(m_controllerArrayRefIndex);
                break;

            case machineTypeEnum.DWX52D:
                break;
        }

        WriteLogFileSync("AdvanceEmergencyAdapterRelease", null, String.Format("{0}", retVal));
        return (Convert.ToBoolean(retVal));
    }
    /// <summary>
    /// This UInt32 overload calls GetEmergencyAdapterReleaseState on DWX52DC only and stores the
    /// reading in state. The entry is logged under the name GetEnableDiscChanger.
    /// </summary>
    public Boolean GetEnableDiscChanger(ref UInt32 state)
    {
        Byte retVal = 0;
        switch (m_controllerType)
        {
            case machineTypeEnum.DWX52DC:
                retVal = IDWX52DCController.GetEmergencyAdapterReleaseState(out state,m_controllerArrayRefIndex);
                break;

            case machineTypeEnum.DWX52D:
                break;

            case machineTypeEnum.DWX52DCi:
                break;
        }

        List<string> paramPassed = new List<string>
        {
            String.Format("{0}", state),
        };

        WriteLogFileSync("GetEnableDiscChanger", paramPassed, String.Format("{0}", retVal));
        return (Convert.ToBoolean(retVal));
    }
    /// <summary>
    /// Reads the preprocessing error directly from the API, without the GetJobPreprocessError
    /// wrapper, and maps its id to a short English name. The returned text starts with the numeric
    /// id, a colon and that name, followed by param. For example, an id matching FILE_OPEN with
    /// param 0 starts "&lt;id&gt;:FileOpen, 0, ".
    /// </summary>
    public String GetPreprocessErrorString()
    {
        String retVal = "";
        UInt32 id = 0, param = 0;
        UInt32 maxLength = 256;
        char[] buffer = new char[maxLength];
        GCHandle gcHan = GCHandle.Alloc(buffer, GCHandleType.Pinned);

        switch (m_controllerType)
        {
            case machineTypeEnum.DWX52D:

                // The id is translated only when the read succeeds. On failure retVal stays empty,
                // while id and param keep their initial 0, which the log then shows.
                if (IDWX52DController.GetJobPreprocessError(out id, out param, buffer, maxLength, m_controllerArrayRefIndex) != 0)
                {
                    switch (id)
                    {
                        // SUCCESS is shown as "None". The API's own UNKNOWN id becomes "Unknown",
                        // while an id with no case becomes "Unknown!", so the two stay
                        // distinguishable.
                        case ((UInt32)IDWX52DController.PREPROCESS_ERROR_ID.SUCCESS):
                            retVal = "None";
                            break;
                        case ((UInt32)IDWX52DController.PREPROCESS_ERROR_ID.UNKNOWN):
                            retVal = "Unknown";
                            break;
                        case ((UInt32)IDWX52DController.PREPROCESS_ERROR_ID.FILE_OPEN):
                            retVal = "FileOpen";
                            break;
                        case ((UInt32)IDWX52DController.PREPROCESS_ERROR_ID.OUTPUT_FILE):
                            retVal = "OutputFile";
                            break;
                        case ((UInt32)IDWX52DController.PREPROCESS_ERROR_ID.CONNECTION):
                            retVal = "Connection";
                            break;
                        default:
                            retVal = "Unknown!";
                            break;
                    }
                }

                break;
            case machineTypeEnum.DWX52DC:

                if (IDWX52DCController.GetJobPreprocessError(out id, out param, buffer, maxLength, m_controllerArrayRefIndex) != 0)
                {
                    switch (id)
                    {
                        case ((UInt32)IDWX52DCController.PREPROCESS_ERROR_ID.SUCCESS):
                            retVal = "None";
                            break;
                        case ((UInt32)IDWX52DCController.PREPROCESS_ERROR_ID.UNKNOWN):
                            retVal = "Unknown";
                            break;
                        case ((UInt32)IDWX52DCController.PREPROCESS_ERROR_ID.FILE_OPEN):
                            retVal = "FileOpen";
                            break;
                        case ((UInt32)IDWX52DCController.PREPROCESS_ERROR_ID.OUTPUT_FILE):
                            retVal = "OutputFile";
                            break;
                        case ((UInt32)IDWX52DCController.PREPROCESS_ERROR_ID.CONNECTION):
                            retVal = "Connection";
                            break;
                        // The DWX52DC and DWX52DCi tables cover three more ids than the DWX52D
                        // table: MACHINE_ERROR, ADAPTER_NOT_FOUND and COVER_OPEN.
                        case ((UInt32)IDWX52DCController.PREPROCESS_ERROR_ID.MACHINE_ERROR):
                            retVal = "MachineError";
                            break;
                        case ((UInt32)IDWX52DCController.PREPROCESS_ERROR_ID.ADAPTER_NOT_FOUND):
                            retVal = "AdapterNotFound";
                            break;
                        case ((UInt32)IDWX52DCController.PREPROCESS_ERROR_ID.COVER_OPEN):
                            retVal = "CoverOpen";
                            break;
                        default:
                            retVal = "Unknown!";
                            break;
                    }
                }

                break;
            case machineTypeEnum.DWX52DCi:

                if (IDWX52DCiController.GetJobPreprocessError(out id, out param, buffer, maxLength, m_controllerArrayRefIndex) != 0)
                {
                    switch (id)
                    {
                        case ((UInt32)IDWX52DCiController.PREPROCESS_ERROR_ID.SUCCESS):
                            retVal = "None";
                            break;
                        case ((UInt32)IDWX52DCiController.PREPROCESS_ERROR_ID.UNKNOWN):
                            retVal = "Unknown";
                            break;
                        case ((UInt32)IDWX52DCiController.PREPROCESS_ERROR_ID.FILE_OPEN):
                            retVal = "FileOpen";
                            break;
                        case ((UInt32)IDWX52DCiController.PREPROCESS_ERROR_ID.OUTPUT_FILE):
                            retVal = "OutputFile";
                            break;
                        case ((UInt32)IDWX52DCiController.PREPROCESS_ERROR_ID.CONNECTION):
                            retVal = "Connection";
                            break;
                        case ((UInt32)IDWX52DCiController.PREPROCESS_ERROR_ID.MACHINE_ERROR):
                            retVal = "MachineError";
                            break;
                        case ((UInt32)IDWX52DCiController.PREPROCESS_ERROR_ID.ADAPTER_NOT_FOUND):
                            retVal = "AdapterNotFound";
                            break;
                        case ((UInt32)IDWX52DCiController.PREPROCESS_ERROR_ID.COVER_OPEN):
                            retVal = "CoverOpen";
                            break;
                        default:
                            retVal = "Unknown!";
                            break;
                    }
                }

                break;
        }

        gcHan.Free();

        List<string> paramPassed = new List<string>
        {
            String.Format("{0}", id),
            String.Format("{0}", param),
            String.Format("{0}", new string(buffer)),
            String.Format("{0}", maxLength),
        };
        // Logged under the name GetJobPreprocessError with the mapped name as the result, so these
        // entries appear next to those from the GetJobPreprocessError wrapper.
        WriteLogFileSync("GetJobPreprocessError", paramPassed, String.Format("{0}", retVal));

        return ( String.Format("{0}:{1}, {2}, {3}", id, retVal, param, buffer));
    }
    /// <summary>
    /// Formats the preprocessing status as its number, a colon and a label: Idle, Busy, Error, or
    /// Unknown for a value with no case. A failed read, or the UNKNOWN model, returns an empty
    /// string.
    /// </summary>
    public String GetPreprocessStatusString()
    {
        String retVal = "";
        // 0xFFFFFFFF is the starting value, so an UNKNOWN model, whose case makes no call, logs
        // 4294967295 rather than a real status.
        UInt32 status = 0xFFFFFFFF;

        switch (m_controllerType)
        {
            case machineTypeEnum.DWX52D:
                if (IDWX52DController.GetJobPreprocessStatus(out status, m_controllerArrayRefIndex) != 0)
                {
                    // The switch runs only when the API reports success, so the label always
                    // describes a status the API actually returned.
                    switch (status)
                    {
                        case ((UInt32)IDWX52DController.PREPROCESS_STATUS.IDLE): 
                            retVal =  String.Format("{0}: {1}", status, "Idle");
                            break;
                        case ((UInt32)IDWX52DController.PREPROCESS_STATUS.BUSY):
                            retVal = String.Format("{0}: {1}", status, "Busy");
                            break;
                        case ((UInt32)IDWX52DController.PREPROCESS_STATUS.ERROR):
                            retVal = String.Format("{0}: {1}", status, "Error");
                            break;
                        default:
                            retVal =  String.Format("{0}: {1}", status, "Unknown");
                            break;
                    }
                }
                break;

            case machineTypeEnum.DWX52DC:

                if (IDWX52DCController.GetJobPreprocessStatus(out status, m_controllerArrayRefIndex) != 0)
                {
                    switch (status)
                    {
                        case ((UInt32)IDWX52DCController.PREPROCESS_STATUS.IDLE):
                            retVal = String.Format("{0}: {1}", status, "Idle");
                            break;
                        case ((UInt32)IDWX52DCController.PREPROCESS_STATUS.BUSY):
                            retVal = String.Format("{0}: {1}", status, "Busy");
                            break;
                        case ((UInt32)IDWX52DCController.PREPROCESS_STATUS.ERROR):
                            retVal = String.Format("{0}: {1}", status, "Error");
                            break;
                        default:
                            retVal = String.Format("{0}: {1}", status, "Unknown");
                            break;
                    }
                }
                break;
            case machineTypeEnum.DWX52DCi:

                if (IDWX52DCiController.GetJobPreprocessStatus(out status, m_controllerArrayRefIndex) != 0)
                {
                    switch (status)
                    {
                        case ((UInt32)IDWX52DCiController.PREPROCESS_STATUS.IDLE):
                            retVal = String.Format("{0}: {1}", status, "Idle");
                            break;
                        case ((UInt32)IDWX52DCiController.PREPROCESS_STATUS.BUSY):
                            retVal = String.Format("{0}: {1}", status, "Busy");
                            break;
                        case ((UInt32)IDWX52DCiController.PREPROCESS_STATUS.ERROR):
                            retVal = String.Format("{0}: {1}", status, "Error");
                            break;
                        default:
                            retVal = String.Format("{0}: {1}", status, "Unknown");
                            break;
                    }
                }
                break;
        }

        List<string> paramPassed = new List<string>
        {
            String.Format("{0}", status),
        };

        WriteLogFileSync("GetJobPreprocessStatus", paramPassed, String.Format("{0}", retVal));

        return (retVal);
    }
    /// <summary>
    /// Reads the disc adapter magazine status on DWX52DC and DWX52DCi and returns it as text. For
    /// DWX52D, UNKNOWN or a failed read it returns "UNKNOWN".
    /// </summary>
    public String GetMagazineStatusString()
    {
        UInt32 maxLength = 0;
        Byte[] id = new Byte[maxLength];
        String retVal = "UNKNOWN";

        switch (m_controllerType)
        {
            case machineTypeEnum.DWX52D:
                break;

            case machineTypeEnum.DWX52DC:

                // A fixed seven-byte buffer is requested, and the same count goes to the API as
                // maxLength.
                maxLength = 7;
                id = new Byte[maxLength];

                // Only a result of exactly 1 counts as success here, stricter than the nonzero
                // test the Boolean wrappers use.
                if (IDWX52DCController.GetDiscAdapterMagazineStatus(id, maxLength, m_controllerArrayRefIndex) == 1)
                {
                    // Each status byte is decoded with Encoding.Default; for byte values below
                    // 0x80 each byte becomes one character, so the string has seven characters.
                    retVal = System.Text.Encoding.Default.GetString(id);
                }

                break;
            case machineTypeEnum.DWX52DCi:
                maxLength = 7;
                id = new Byte[maxLength];

                if (IDWX52DCiController.GetDiscAdapterMagazineStatus(id, maxLength, m_controllerArrayRefIndex) == 1)
                {
                    retVal = System.Text.Encoding.Default.GetString(id);
                }

                break;
        }

        List<string> paramPassed = new List<string>{
            String.Format("{0}", id),
            String.Format("{0}", maxLength),
        };

        // Logged with no parameter list; only the resulting text is recorded.
        WriteLogFileSync("GetMagazineStatusString", null, String.Format("{0}", retVal));
        return (retVal);
    }
    /// <summary>
    /// Turns the six disc adapter stocker job statuses into short letter codes. Only DWX52DC reads
    /// them; the DWX52D and DWX52DCi cases are empty and return "UNKNOWN".
    /// </summary>
    public String GetAdapterJobStatusString()
    {
        String retVal = "UNKNOWN";
        UInt32 maxLength = 0;
        UInt32[] id = new UInt32[maxLength];
 
        switch (m_controllerType)
        {
            case machineTypeEnum.DWX52D:
                break;

            case machineTypeEnum.DWX52DC:

                // Six status slots are requested, and the same number is passed to the API and
                // bounds the loop below.
                maxLength = 6;
                id = new UInt32[maxLength];

                // As in GetMagazineStatusString, only an API result of exactly 1 lets the slots be
                // read.
                if (IDWX52DCController.GetDiscAdapterStockerJobStatus(id, maxLength, m_controllerArrayRefIndex) == 1)
                {

                    // Each slot adds one letter and ", ": N for NONE, Y for RUNNING, C for
                    // CANCELING, M for MISS_ADAPTER and ? for any other value. Slots RUNNING
                    // followed by five NONE add "Y, N, N, N, N, N, ".
                    for (uint i = 0; i < maxLength; i++)
                    {
                        switch (id[i])
                        {
                            case ((UInt32)IDWX52DCController.ADAPTER_JOB_STATUS.NONE):
                                retVal += "N, ";
                                break;
                            case ((UInt32)IDWX52DCController.ADAPTER_JOB_STATUS.RUNNING):
                                retVal += "Y, ";
                                break;
                            case ((UInt32)IDWX52DCController.ADAPTER_JOB_STATUS.CANCELING):
                                retVal += "C, ";
                                break;
                            case ((UInt32)IDWX52DCController.ADAPTER_JOB_STATUS.MISS_ADAPTER):
                                retVal += "M, ";
                                break;
                            default:
                                retVal += "?, ";
                                break;
                        }
                    }
                }
                break;
            case machineTypeEnum.DWX52DCi:
                break;
        }

        List<string> paramPassed = new List<string>
        {
            String.Format("{0}", id),
            String.Format("{0}", maxLength),
        };

        WriteLogFileSync("GetAdapterJobStatusString", null, String.Format("{0}", retVal));
        return (retVal);
    }
    /// <summary>
    /// Maps a SEQUENCE_RESULT code to an English name without calling the API or logging. The
    /// UNKNOWN model returns "UNKNOWN", a code with no case returns "Unknown!", and the API's own
    /// UNKNOWN code returns "Unknown", so the three are distinguishable.
    /// </summary>
    public String GetSequenceResultString(UInt32 result)
    {
        String retVal = "UNKNOWN";

        switch (m_controllerType)
        {
            case machineTypeEnum.DWX52D:
                switch (result)
                {
                    case ((UInt32)IDWX52DController.SEQUENCE_RESULT.NOT_COMPLETED):
                        retVal = "NotCompleted";
                        break;
                    case ((UInt32)IDWX52DController.SEQUENCE_RESULT.SUCCESS):
                        retVal = "Success";
                        break;
                    case ((UInt32)IDWX52DController.SEQUENCE_RESULT.UNKNOWN):
                        retVal = "Unknown";
                        break;
                    case ((UInt32)IDWX52DController.SEQUENCE_RESULT.CANCELED):
                        retVal = "Canceled";
                        break;
                    case ((UInt32)IDWX52DController.SEQUENCE_RESULT.ABORTED):
                        retVal = "Aborted";
                        break;
                    case ((UInt32)IDWX52DController.SEQUENCE_RESULT.DISCONNECTED):
                        retVal = "Disconnected";
                        break;
                    case ((UInt32)IDWX52DController.SEQUENCE_RESULT.FATAL_ERROR):
                        retVal = "FatalError";
                        break;
                    case ((UInt32)IDWX52DController.SEQUENCE_RESULT.SYSTEM_ERROR):
                        retVal = "SystemError";
                        break;
                    case ((UInt32)IDWX52DController.SEQUENCE_RESULT.COVER_OPEN):
                        retVal = "CoverOpen";
                        break;
                    case ((UInt32)IDWX52DController.SEQUENCE_RESULT.CORRECTION_NOT_FOUND):
                        // CORRECTION_NOT_FOUND is spelled out as "CorrectionJIGNotFound", the same
                        // in all three model tables.
                        retVal = "CorrectionJIGNotFound";
                        break;
                    case ((UInt32)IDWX52DController.SEQUENCE_RESULT.INVALID_VALUE):
                        retVal = "InvalidValue";
                        break;
                    case ((UInt32)IDWX52DController.SEQUENCE_RESULT.DETECTION_PIN_UNDETECTED):
                        retVal = "DetectionPinUndetected";
                        break;
                    case ((UInt32)IDWX52DController.SEQUENCE_RESULT.DETECTION_PIN_ERROR):
                        retVal = "DetectionPinError";
                        break;
                    case ((UInt32)IDWX52DController.SEQUENCE_RESULT.SCAN_HIT_FIRST):
                        retVal = "ScanHitFirst";
                        break;
                    case ((UInt32)IDWX52DController.SEQUENCE_RESULT.SCAN_RELEASE_FAILURE):
                        retVal = "ScanReleaseFailure";
                        break;
                    case ((UInt32)IDWX52DController.SEQUENCE_RESULT.SCAN_HIT_FAILURE):
                        retVal = "ScanHitFailure";
                        break;
                    case ((UInt32)IDWX52DController.SEQUENCE_RESULT.BUTTON_PRESSED):
                        retVal = "ButtonPressed";
                        break;
                    case ((UInt32)IDWX52DController.SEQUENCE_RESULT.USB_COMM_FAILURE):
                        retVal = "USBCommFailure";
                        break;
                    default:
                        retVal = "Unknown!";
                        break;
                }
                break;
            case machineTypeEnum.DWX52DC:
                switch (result)
                {
                    case ((UInt32)IDWX52DCController.SEQUENCE_RESULT.NOT_COMPLETED):
                        retVal = "NotCompleted";
                        break;
                    case ((UInt32)IDWX52DCController.SEQUENCE_RESULT.SUCCESS):
                        retVal = "Success";
                        break;
                    case ((UInt32)IDWX52DCController.SEQUENCE_RESULT.UNKNOWN):
                        retVal = "Unknown";
                        break;
                    case ((UInt32)IDWX52DCController.SEQUENCE_RESULT.CANCELED):
                        retVal = "Canceled";
                        break;
                    case ((UInt32)IDWX52DCController.SEQUENCE_RESULT.ABORTED):
                        retVal = "Aborted";
                        break;
                    case ((UInt32)IDWX52DCController.SEQUENCE_RESULT.DISCONNECTED):
                        retVal = "Disconnected";
                        break;
                    case ((UInt32)IDWX52DCController.SEQUENCE_RESULT.FATAL_ERROR):
                        retVal = "FatalError";
                        break;
                    case ((UInt32)IDWX52DCController.SEQUENCE_RESULT.SYSTEM_ERROR):
                        retVal = "SystemError";
                        break;
                    case ((UInt32)IDWX52DCController.SEQUENCE_RESULT.COVER_OPEN):
                        retVal = "CoverOpen";
                        break;
                    // The DWX52DC and DWX52DCi tables add ADAPTER_NOT_FOUND, shown as
                    // "DiscNotFound"; the DWX52D table has no such case.
                    case ((UInt32)IDWX52DCController.SEQUENCE_RESULT.ADAPTER_NOT_FOUND):
                        retVal = "DiscNotFound";
                        break;
                    case ((UInt32)IDWX52DCController.SEQUENCE_RESULT.CORRECTION_NOT_FOUND):
                        retVal = "CorrectionJIGNotFound";
                        break;
                    case ((UInt32)IDWX52DCController.SEQUENCE_RESULT.INVALID_VALUE):
                        retVal = "InvalidValue";
                        break;
                    case ((UInt32)IDWX52DCController.SEQUENCE_RESULT.DETECTION_PIN_UNDETECTED):
                        retVal = "DetectionPinUndetected";
                        break;
                    case ((UInt32)IDWX52DCController.SEQUENCE_RESULT.DETECTION_PIN_ERROR):
                        retVal = "DetectionPinError";
                        break;
                    case ((UInt32)IDWX52DCController.SEQUENCE_RESULT.SCAN_HIT_FIRST):
                        retVal = "ScanHitFirst";
                        break;
                    case ((UInt32)IDWX52DCController.SEQUENCE_RESULT.SCAN_RELEASE_FAILURE):
                        retVal = "ScanReleaseFailure";
                        break;
                    case ((UInt32)IDWX52DCController.SEQUENCE_RESULT.SCAN_HIT_FAILURE):
                        retVal = "ScanHitFailure";
                        break;
                    case ((UInt32)IDWX52DCController.SEQUENCE_RESULT.BUTTON_PRESSED):
                        retVal = "ButtonPressed";
                        break;
                    case ((UInt32)IDWX52DCController.SEQUENCE_RESULT.USB_COMM_FAILURE):
                        retVal = "USBCommFailure";
                        break;
                    default:
                        retVal = "Unknown!";
                        break;
                }
                break;
            case machineTypeEnum.DWX52DCi:
                switch (result)
                {
                    case ((UInt32)IDWX52DCiController.SEQUENCE_RESULT.NOT_COMPLETED):
                        retVal = "NotCompleted";
                        break;
                    case ((UInt32)IDWX52DCiController.SEQUENCE_RESULT.SUCCESS):
                        retVal = "Success";
                        break;
                    case ((UInt32)IDWX52DCiController.SEQUENCE_RESULT.UNKNOWN):
                        retVal = "Unknown";
                        break;
                    case ((UInt32)IDWX52DCiController.SEQUENCE_RESULT.CANCELED):
                        retVal = "Canceled";
                        break;
                    case ((UInt32)IDWX52DCiController.SEQUENCE_RESULT.ABORTED):
                        retVal = "Aborted";
                        break;
                    case ((UInt32)IDWX52DCiController.SEQUENCE_RESULT.DISCONNECTED):
                        retVal = "Disconnected";
                        break;
                    case ((UInt32)IDWX52DCiController.SEQUENCE_RESULT.FATAL_ERROR):
                        retVal = "FatalError";
                        break;
                    case ((UInt32)IDWX52DCiController.SEQUENCE_RESULT.SYSTEM_ERROR):
                        retVal = "SystemError";
                        break;
                    case ((UInt32)IDWX52DCiController.SEQUENCE_RESULT.COVER_OPEN):
                        retVal = "CoverOpen";
                        break;
                    case ((UInt32)IDWX52DCiController.SEQUENCE_RESULT.ADAPTER_NOT_FOUND):
                        retVal = "DiscNotFound";
                        break;
                    case ((UInt32)IDWX52DCiController.SEQUENCE_RESULT.CORRECTION_NOT_FOUND):
                        retVal = "CorrectionJIGNotFound";
                        break;
                    case ((UInt32)IDWX52DCiController.SEQUENCE_RESULT.INVALID_VALUE):
                        retVal = "InvalidValue";
                        break;
                    case ((UInt32)IDWX52DCiController.SEQUENCE_RESULT.DETECTION_PIN_UNDETECTED):
                        retVal = "DetectionPinUndetected";
                        break;
                    case ((UInt32)IDWX52DCiController.SEQUENCE_RESULT.DETECTION_PIN_ERROR):
                        retVal = "DetectionPinError";
                        break;
                    case ((UInt32)IDWX52DCiController.SEQUENCE_RESULT.SCAN_HIT_FIRST):
                        retVal = "ScanHitFirst";
                        break;
                    case ((UInt32)IDWX52DCiController.SEQUENCE_RESULT.SCAN_RELEASE_FAILURE):
                        retVal = "ScanReleaseFailure";
                        break;
                    case ((UInt32)IDWX52DCiController.SEQUENCE_RESULT.SCAN_HIT_FAILURE):
                        retVal = "ScanHitFailure";
                        break;
                    case ((UInt32)IDWX52DCiController.SEQUENCE_RESULT.BUTTON_PRESSED):
                        retVal = "ButtonPressed";
                        break;
                    case ((UInt32)IDWX52DCiController.SEQUENCE_RESULT.USB_COMM_FAILURE):
                        retVal = "USBCommFailure";
                        break;
                    default:
                        retVal = "Unknown!";
                        break;
                }
                break;
        }

        return (retVal);
    }
    /// <summary>
    /// Maps a SEQUENCE_STATE value to text, with no API call or log entry. The UNKNOWN model and an
    /// unmatched state both give "UNKNOWN!", so the two cases cannot be told apart from the result.
    /// </summary>
    public String GetSequenceStateString(UInt32 state)
    {
        String retVal = "UNKNOWN!";

        switch (m_controllerType)
        {
            case machineTypeEnum.DWX52D:
                switch (state)
                {
                    case ((UInt32)IDWX52DController.SEQUENCE_STATE.NOT_STARTED):
                        retVal = "NotStarted";
                        break;
                    case ((UInt32)IDWX52DController.SEQUENCE_STATE.RUNNING):
                        retVal = "Running";
                        break;
                    // The API member is named CANCELLING, but the returned text is spelled
                    // "Canceling" for all three models.
                    case ((UInt32)IDWX52DController.SEQUENCE_STATE.CANCELLING):
                        retVal = "Canceling";
                        break;
                    case ((UInt32)IDWX52DController.SEQUENCE_STATE.ABORTING):
                        retVal = "Aborting";
                        break;
                    case ((UInt32)IDWX52DController.SEQUENCE_STATE.COMPLETED):
                        retVal = "Completed";
                        break;
                    default:
                        retVal = "UNKNOWN!";
                        break;
                }

                break;
            case machineTypeEnum.DWX52DC:
                switch (state)
                {
                    case ((UInt32)IDWX52DCController.SEQUENCE_STATE.NOT_STARTED):
                        retVal = "NotStarted";
                        break;
                    case ((UInt32)IDWX52DCController.SEQUENCE_STATE.RUNNING):
                        retVal = "Running";
                        break;
                    case ((UInt32)IDWX52DCController.SEQUENCE_STATE.CANCELLING):
                        retVal = "Canceling";
                        break;
                    case ((UInt32)IDWX52DCController.SEQUENCE_STATE.ABORTING):
                        retVal = "Aborting";
                        break;
                    case ((UInt32)IDWX52DCController.SEQUENCE_STATE.COMPLETED):
                        retVal = "Completed";
                        break;
                    default:
                        retVal = "UNKNOWN!";
                        break;
                }
                break;
            case machineTypeEnum.DWX52DCi:
                switch (state)
                {
                    case ((UInt32)IDWX52DCiController.SEQUENCE_STATE.NOT_STARTED):
                        retVal = "NotStarted";
                        break;
                    case ((UInt32)IDWX52DCiController.SEQUENCE_STATE.RUNNING):
                        retVal = "Running";
                        break;
                    case ((UInt32)IDWX52DCiController.SEQUENCE_STATE.CANCELLING):
                        retVal = "Canceling";
                        break;
                    case ((UInt32)IDWX52DCiController.SEQUENCE_STATE.ABORTING):
                        retVal = "Aborting";
                        break;
                    case ((UInt32)IDWX52DCiController.SEQUENCE_STATE.COMPLETED):
                        retVal = "Completed";
                        break;
                    default:
                        retVal = "UNKNOWN!";
                        break;
                }
                break;
        }

        return (retVal);
    }
    /// <summary>
    /// Maps a SEQUENCE_ID value to a short English name, with no API call or log entry. The UNKNOWN
    /// model returns "UNKNOWN", while an id with no case returns "UNKNOWN!".
    /// </summary>
    public String GetSequenceStringByID(UInt32 ID)
    {
        String retVal = "UNKNOWN";

        switch (m_controllerType)
        {
            case machineTypeEnum.DWX52D:

                switch (ID)
                {
                    case ((UInt32)IDWX52DController.SEQUENCE_ID.NONE):
                        retVal = "None";
                        break;
                    case ((UInt32)IDWX52DController.SEQUENCE_ID.AUTOMATIC_CORRECTION):
                        retVal = "AutomaticCorrection";
                        break;
                    case ((UInt32)IDWX52DController.SEQUENCE_ID.SPINDLE_RUN_IN):
                        retVal = "SpindleRunIn";
                        break;
                    case ((UInt32)IDWX52DController.SEQUENCE_ID.MOVE_TO_SPINDLE_REPLACEMENT_POSITION):
                        retVal = "MoveToSpindleRepPos";
                        break;
                    case ((UInt32)IDWX52DController.SEQUENCE_ID.TOOL_CHANGE_TEST):
                        retVal = "ToolChangeTest";
                        break;
                    case ((UInt32)IDWX52DController.SEQUENCE_ID.OPEN_COLLET):
                        retVal = "OpenCollet";
                        break;
                    case ((UInt32)IDWX52DController.SEQUENCE_ID.CLOSE_COLLET):
                        retVal = "CloseCollet";
                        break;
                    case ((UInt32)IDWX52DController.SEQUENCE_ID.MOVE_TO_CLEANING_POSITION):
                        retVal = "MoveToCleaningPos";
                        break;
                    case ((UInt32)IDWX52DController.SEQUENCE_ID.EMERGENCY_TOOL_RELEASE):
                        retVal = "EmergencyToolRelease";
                        break;
                    case ((UInt32)IDWX52DController.SEQUENCE_ID.MOVE_TO_VIEWING_POSITION):
                        retVal = "MoveToView";
                        break;
                    default:
                        retVal = "UNKNOWN!";
                        break;
                }

                break;
            case machineTypeEnum.DWX52DC:

                switch (ID)
                {
                    case ((UInt32)IDWX52DCController.SEQUENCE_ID.NONE):
                        retVal = "None";
                        break;
                    case ((UInt32)IDWX52DCController.SEQUENCE_ID.AUTOMATIC_CORRECTION):
                        retVal = "AutomaticCorrection";
                        break;
                    case ((UInt32)IDWX52DCController.SEQUENCE_ID.SPINDLE_RUN_IN):
                        retVal = "SpindleRunIn";
                        break;
                    case ((UInt32)IDWX52DCController.SEQUENCE_ID.MOVE_TO_SPINDLE_REPLACEMENT_POSITION):
                        retVal = "MoveToSpindleRepPos";
                        break;
                    case ((UInt32)IDWX52DCController.SEQUENCE_ID.TOOL_CHANGE_TEST):
                        retVal = "ToolChangeTest";
                        break;
                    case ((UInt32)IDWX52DCController.SEQUENCE_ID.OPEN_COLLET):
                        retVal = "OpenCollet";
                        break;
                    case ((UInt32)IDWX52DCController.SEQUENCE_ID.CLOSE_COLLET):
                        retVal = "CloseCollet";
                        break;
                    case ((UInt32)IDWX52DCController.SEQUENCE_ID.MOVE_TO_CLEANING_POSITION):
                        retVal = "MoveToCleaningPos";
                        break;
                    case ((UInt32)IDWX52DCController.SEQUENCE_ID.EMERGENCY_TOOL_RELEASE):
                        retVal = "EmergencyToolRelease";
                        break;
                    case ((UInt32)IDWX52DCController.SEQUENCE_ID.MOVE_TO_VIEWING_POSITION):
                        retVal = "MoveToView";
                        break;
                    // CHECK_DISC_ADAPTER appears only in the DWX52DC and DWX52DCi tables; on
                    // DWX52D that number falls to "UNKNOWN!".
                    case ((UInt32)IDWX52DCController.SEQUENCE_ID.CHECK_DISC_ADAPTER):
                        retVal = "CheckDiscAdapter";
                        break;
                    default:
                        retVal = "UNKNOWN!";
                        break;
                }
                break;
            case machineTypeEnum.DWX52DCi:

                switch (ID)
                {
                    case ((UInt32)IDWX52DCiController.SEQUENCE_ID.NONE):
                        retVal = "None";
                        break;
                    case ((UInt32)IDWX52DCiController.SEQUENCE_ID.AUTOMATIC_CORRECTION):
                        retVal = "AutomaticCorrection";
                        break;
                    case ((UInt32)IDWX52DCiController.SEQUENCE_ID.SPINDLE_RUN_IN):
                        retVal = "SpindleRunIn";
                        break;
                    case ((UInt32)IDWX52DCiController.SEQUENCE_ID.MOVE_TO_SPINDLE_REPLACEMENT_POSITION):
                        retVal = "MoveToSpindleRepPos";
                        break;
                    case ((UInt32)IDWX52DCiController.SEQUENCE_ID.TOOL_CHANGE_TEST):
                        retVal = "ToolChangeTest";
                        break;
                    case ((UInt32)IDWX52DCiController.SEQUENCE_ID.OPEN_COLLET):
                        retVal = "OpenCollet";
                        break;
                    case ((UInt32)IDWX52DCiController.SEQUENCE_ID.CLOSE_COLLET):
                        retVal = "CloseCollet";
                        break;
                    case ((UInt32)IDWX52DCiController.SEQUENCE_ID.MOVE_TO_CLEANING_POSITION):
                        retVal = "MoveToCleaningPos";
                        break;
                    case ((UInt32)IDWX52DCiController.SEQUENCE_ID.EMERGENCY_TOOL_RELEASE):
                        retVal = "EmergencyToolRelease";
                        break;
                    case ((UInt32)IDWX52DCiController.SEQUENCE_ID.MOVE_TO_VIEWING_POSITION):
                        retVal = "MoveToView";
                        break;
                    case ((UInt32)IDWX52DCiController.SEQUENCE_ID.CHECK_DISC_ADAPTER):
                        retVal = "CheckDiscAdapter";
                        break;
                    default:
                        retVal = "UNKNOWN!";
                        break;
                }
                break;
        }

        return (retVal);
    }

    /// <summary>
    /// Turns a raw SIMPLESTATUS value into three outputs: a type code, localized text from
    /// ToolAdministrator.Languages.StringTables, and a color. Green marks READY and FINISH,
    /// OrangeRed BUSY, Orange PAUSE and COVER_OPEN, and Red OFFLINE, ERROR, NOT_CONNECTED and
    /// unmatched values. For the UNKNOWN model no case runs, and all three ref arguments keep the
    /// caller's values.
    /// </summary>
    public void GetMachineStatusString(int status, ref int machineStatusType, ref String machineStatusString, ref Color colorString)
    {
        switch (m_controllerType)
        {
            case machineTypeEnum.DWX52D:
                switch (status)
                {
                    case ((int)IDWX52DController.SIMPLESTATUS.OFFLINE):
                        machineStatusType = (int)machineSimpleStatusEnum.SIMPLESTATUS_OFFLINE;
                        colorString = Color.Red;
                        machineStatusString = ToolAdministrator.Languages.StringTables.MachineStatusEvent_Offline;
                        break;

                    case ((int)IDWX52DController.SIMPLESTATUS.READY):
                        machineStatusType = (int)machineSimpleStatusEnum.SIMPLESTATUS_READY;
                        colorString = Color.Green;
                        machineStatusString = ToolAdministrator.Languages.StringTables.MachineStatusEvent_Ready;
                        break;

                    case ((int)IDWX52DController.SIMPLESTATUS.BUSY):
                        machineStatusType = (int)machineSimpleStatusEnum.SIMPLESTATUS_BUSY;
                        colorString = Color.OrangeRed;
                        machineStatusString = ToolAdministrator.Languages.StringTables.MachineStatusEvent_Busy;
                        break;

                    case ((int)IDWX52DController.SIMPLESTATUS.PAUSE):
                        machineStatusType = (int)machineSimpleStatusEnum.SIMPLESTATUS_PAUSE;
                        colorString = Color.Orange;
                        machineStatusString = ToolAdministrator.Languages.StringTables.MachineStatusEvent_Pause;
                        break;

                    case ((int)IDWX52DController.SIMPLESTATUS.FINISH):
                        machineStatusType = (int)machineSimpleStatusEnum.SIMPLESTATUS_FINISH;
                        colorString = Color.Green;
                        machineStatusString = ToolAdministrator.Languages.StringTables.MachineStatusEvent_Finish;
                        break;

                    case ((int)IDWX52DController.SIMPLESTATUS.ERROR):
                        machineStatusType = (int)machineSimpleStatusEnum.SIMPLESTATUS_ERROR;
                        colorString = Color.Red;
                        machineStatusString = ToolAdministrator.Languages.StringTables.MachineStatusEvent_Error;
                        break;
                    case ((int)IDWX52DController.SIMPLESTATUS.COVER_OPEN):
                        machineStatusType = (int)machineSimpleStatusEnum.SIMPLESTATUS_COVEROPEN;
                        colorString = Color.Orange;
                        machineStatusString = ToolAdministrator.Languages.StringTables.MachineStatusEvent_CoverOpen;
                        break;
                    // NOT_CONNECTED has no machineSimpleStatusEnum member, so the model's own
                    // number is written to machineStatusType. Callers receive the API's
                    // NOT_CONNECTED value rather than a local code.
                    case ((int)IDWX52DController.SIMPLESTATUS.NOT_CONNECTED):
                        machineStatusType = (int)IDWX52DController.SIMPLESTATUS.NOT_CONNECTED;
                        colorString = Color.Red;
                        machineStatusString = ToolAdministrator.Languages.StringTables.MachineStatusEvent_NotConnected;
                        break;

                    // Any other status gives type -1, red and the localized "unknown" text.
                    default:
                        machineStatusType = -1;
                        colorString = Color.Red;
                        machineStatusString = ToolAdministrator.Languages.StringTables.MachineStatusEvent_Unknown;
                        break;
                }

                break;
            case machineTypeEnum.DWX52DC:
                switch (status)
                {
                    case ((int)IDWX52DCController.SIMPLESTATUS.OFFLINE):
                        machineStatusType = (int)machineSimpleStatusEnum.SIMPLESTATUS_OFFLINE;
                        colorString = Color.Red;
                        machineStatusString = ToolAdministrator.Languages.StringTables.MachineStatusEvent_Offline;
                        break;

                    case ((int)IDWX52DCController.SIMPLESTATUS.READY):
                        machineStatusType = (int)machineSimpleStatusEnum.SIMPLESTATUS_READY;
                        colorString = Color.Green;
                        machineStatusString = ToolAdministrator.Languages.StringTables.MachineStatusEvent_Ready;
                        break;

                    case ((int)IDWX52DCController.SIMPLESTATUS.BUSY):
                        machineStatusType = (int)machineSimpleStatusEnum.SIMPLESTATUS_BUSY;
                        colorString = Color.OrangeRed;
                        machineStatusString = ToolAdministrator.Languages.StringTables.MachineStatusEvent_Busy;
                        break;

                    case ((int)IDWX52DCController.SIMPLESTATUS.PAUSE):
                        machineStatusType = (int)machineSimpleStatusEnum.SIMPLESTATUS_PAUSE;
                        colorString = Color.Orange;
                        machineStatusString = ToolAdministrator.Languages.StringTables.MachineStatusEvent_Pause;
                        break;

                    case ((int)IDWX52DCController.SIMPLESTATUS.FINISH):
                        machineStatusType = (int)machineSimpleStatusEnum.SIMPLESTATUS_FINISH;
                        colorString = Color.Green;
                        machineStatusString = ToolAdministrator.Languages.StringTables.MachineStatusEvent_Finish;
                        break;

                    case ((int)IDWX52DCController.SIMPLESTATUS.ERROR):
                        machineStatusType = (int)machineSimpleStatusEnum.SIMPLESTATUS_ERROR;
                        colorString = Color.Red;
                        machineStatusString = ToolAdministrator.Languages.StringTables.MachineStatusEvent_Error;
                        break;
                    case ((int)IDWX52DCController.SIMPLESTATUS.COVER_OPEN):
                        machineStatusType = (int)machineSimpleStatusEnum.SIMPLESTATUS_COVEROPEN;
                        colorString = Color.Orange;
                        machineStatusString = ToolAdministrator.Languages.StringTables.MachineStatusEvent_CoverOpen;
                        break;
                    case ((int)IDWX52DCController.SIMPLESTATUS.NOT_CONNECTED):
                        machineStatusType = (int)IDWX52DCController.SIMPLESTATUS.NOT_CONNECTED;
                        colorString = Color.Red;
                        machineStatusString = ToolAdministrator.Languages.StringTables.MachineStatusEvent_NotConnected;
                        break;

                    default:
                        machineStatusType = -1;
                        colorString = Color.Red;
                        machineStatusString = ToolAdministrator.Languages.StringTables.MachineStatusEvent_Unknown;
                        break;
                }

                break;
            case machineTypeEnum.DWX52DCi:
                switch (status)
                {
                    case ((int)IDWX52DCiController.SIMPLESTATUS.OFFLINE):
                        machineStatusType = (int)machineSimpleStatusEnum.SIMPLESTATUS_OFFLINE;
                        colorString = Color.Red;
                        machineStatusString = ToolAdministrator.Languages.StringTables.MachineStatusEvent_Offline;
                        break;

                    case ((int)IDWX52DCiController.SIMPLESTATUS.READY):
                        machineStatusType = (int)machineSimpleStatusEnum.SIMPLESTATUS_READY;
                        colorString = Color.Green;
                        machineStatusString = ToolAdministrator.Languages.StringTables.MachineStatusEvent_Ready;
                        break;

                    case ((int)IDWX52DCiController.SIMPLESTATUS.BUSY):
                        machineStatusType = (int)machineSimpleStatusEnum.SIMPLESTATUS_BUSY;
                        colorString = Color.OrangeRed;
                        machineStatusString = ToolAdministrator.Languages.StringTables.MachineStatusEvent_Busy;
                        break;

                    case ((int)IDWX52DCiController.SIMPLESTATUS.PAUSE):
                        machineStatusType = (int)machineSimpleStatusEnum.SIMPLESTATUS_PAUSE;
                        colorString = Color.Orange;
                        machineStatusString = ToolAdministrator.Languages.StringTables.MachineStatusEvent_Pause;
                        break;

                    case ((int)IDWX52DCiController.SIMPLESTATUS.FINISH):
                        machineStatusType = (int)machineSimpleStatusEnum.SIMPLESTATUS_FINISH;
                        colorString = Color.Green;
                        machineStatusString = ToolAdministrator.Languages.StringTables.MachineStatusEvent_Finish;
                        break;

                    case ((int)IDWX52DCiController.SIMPLESTATUS.ERROR):
                        machineStatusType = (int)machineSimpleStatusEnum.SIMPLESTATUS_ERROR;
                        colorString = Color.Red;
                        machineStatusString = ToolAdministrator.Languages.StringTables.MachineStatusEvent_Error;
                        break;
                    case ((int)IDWX52DCiController.SIMPLESTATUS.COVER_OPEN):
                        machineStatusType = (int)machineSimpleStatusEnum.SIMPLESTATUS_COVEROPEN;
                        colorString = Color.Orange;
                        machineStatusString = ToolAdministrator.Languages.StringTables.MachineStatusEvent_CoverOpen;
                        break;
                    case ((int)IDWX52DCiController.SIMPLESTATUS.NOT_CONNECTED):
                        machineStatusType = (int)IDWX52DCiController.SIMPLESTATUS.NOT_CONNECTED;
                        colorString = Color.Red;
                        machineStatusString = ToolAdministrator.Languages.StringTables.MachineStatusEvent_NotConnected;
                        break;

                    default:
                        machineStatusType = -1;
                        colorString = Color.Red;
                        machineStatusString = ToolAdministrator.Languages.StringTables.MachineStatusEvent_Unknown;
                        break;
                }

                break;
        }
    }
    /// <summary>
    /// Works like GetMachineStatusString, but for OPERATIONSTATUS values. MILLING is blue, FINISH
    /// YellowGreen and READY green; INITIAL, PAUSE, CANCELING and MAINTENANCE are orange; OFFLINE,
    /// ERROR, NOT_CONNECTED and unmatched values are red. For the UNKNOWN model the ref arguments
    /// are left untouched.
    /// </summary>
    public void GetOperationStatusString(int status, ref int operationStatusType, ref String operationStatusString, ref Color colorString)
    {
        switch (m_controllerType)
        {
            case machineTypeEnum.DWX52D:
                switch (status)
                {
                    case ((int)IDWX52DController.OPERATIONSTATUS.OFFLINE):
                        operationStatusType = (int)machineOperationStatusEnum.OPERATIONSTATUS_OFFLINE;
                        colorString = Color.Red;
                        operationStatusString = ToolAdministrator.Languages.StringTables.MachineOperationStatusEvent_Offline;
                        break;

                    case ((int)IDWX52DController.OPERATIONSTATUS.INITIAL):
                        operationStatusType = (int)machineOperationStatusEnum.OPERATIONSTATUS_INITIAL;
                        colorString = Color.Orange;
                        operationStatusString = ToolAdministrator.Languages.StringTables.MachineOperationStatusEvent_Initializing;
                        break;

                    case ((int)IDWX52DController.OPERATIONSTATUS.READY):
                        operationStatusType = (int)machineOperationStatusEnum.OPERATIONSTATUS_READY;
                        colorString = Color.Green;
                        operationStatusString = ToolAdministrator.Languages.StringTables.MachineOperationStatusEvent_Ready;
                        break;

                    case ((int)IDWX52DController.OPERATIONSTATUS.ERROR):
                        operationStatusType = (int)machineOperationStatusEnum.OPERATIONSTATUS_ERROR;
                        colorString = Color.Red;
                        operationStatusString = ToolAdministrator.Languages.StringTables.MachineOperationStatusEvent_Error;
                        break;

                    case ((int)IDWX52DController.OPERATIONSTATUS.MILLING):
                        operationStatusType = (int)machineOperationStatusEnum.OPERATIONSTATUS_MILLING;
                        colorString = Color.Blue;
                        operationStatusString = ToolAdministrator.Languages.StringTables.MachineOperationStatusEvent_Milling;
                        break;

                    case ((int)IDWX52DController.OPERATIONSTATUS.PAUSE):
                        operationStatusType = (int)machineOperationStatusEnum.OPERATIONSTATUS_PAUSE;
                        colorString = Color.Orange;
                        operationStatusString = ToolAdministrator.Languages.StringTables.MachineOperationStatusEvent_Pause;
                        break;

                    case ((int)IDWX52DController.OPERATIONSTATUS.CANCELING):
                        operationStatusType = (int)machineOperationStatusEnum.OPERATIONSTATUS_CANCELING;
                        colorString = Color.Orange;
                        operationStatusString = ToolAdministrator.Languages.StringTables.MachineOperationStatusEvent_Canceling;
                        break;

                    case ((int)IDWX52DController.OPERATIONSTATUS.FINISH):
                        operationStatusType = (int)machineOperationStatusEnum.OPERATIONSTATUS_FINISH;
                        colorString = Color.YellowGreen;
                        operationStatusString = ToolAdministrator.Languages.StringTables.MachineOperationStatusEvent_Finish;
                        break;

                    case ((int)IDWX52DController.OPERATIONSTATUS.MAINTENANCE):
                        operationStatusType = (int)machineOperationStatusEnum.OPERATIONSTATUS_MAINTENANCE;
                        colorString = Color.Orange;
                        operationStatusString = ToolAdministrator.Languages.StringTables.MachineOperationStatusEvent_Maintenance;
                        break;
                    // As in the simple-status mapping, NOT_CONNECTED has no local member, so the
                    // API's own number is passed out as the type.
                    case ((int)IDWX52DController.OPERATIONSTATUS.NOT_CONNECTED):
                        operationStatusType = (int)IDWX52DController.OPERATIONSTATUS.NOT_CONNECTED;
                        colorString = Color.Red;
                        operationStatusString = ToolAdministrator.Languages.StringTables.MachineOperationStatusEvent_NotConnected;
                        break;
                    // Unmatched statuses give type -1, red and the localized unknown operation
                    // text.
                    default:
                        operationStatusType = -1;
                        colorString = Color.Red;
                        operationStatusString = ToolAdministrator.Languages.StringTables.MachineOperationStatusEvent_Unknown;
                        break;
                }

                break;
            case machineTypeEnum.DWX52DC:
                switch (status)
                {
                    case ((int)IDWX52DCController.OPERATIONSTATUS.OFFLINE):
                        operationStatusType = (int)machineOperationStatusEnum.OPERATIONSTATUS_OFFLINE;
                        colorString = Color.Red;
                        operationStatusString = ToolAdministrator.Languages.StringTables.MachineOperationStatusEvent_Offline;
                        break;

                    case ((int)IDWX52DCController.OPERATIONSTATUS.INITIAL):
                        operationStatusType = (int)machineOperationStatusEnum.OPERATIONSTATUS_INITIAL;
                        colorString = Color.Orange;
                        operationStatusString = ToolAdministrator.Languages.StringTables.MachineOperationStatusEvent_Initializing;
                        break;

                    case ((int)IDWX52DCController.OPERATIONSTATUS.READY):
                        operationStatusType = (int)machineOperationStatusEnum.OPERATIONSTATUS_READY;
                        colorString = Color.Green;
                        operationStatusString = ToolAdministrator.Languages.StringTables.MachineOperationStatusEvent_Ready;
                        break;

                    case ((int)IDWX52DCController.OPERATIONSTATUS.ERROR):
                        operationStatusType = (int)machineOperationStatusEnum.OPERATIONSTATUS_ERROR;
                        colorString = Color.Red;
                        operationStatusString = ToolAdministrator.Languages.StringTables.MachineOperationStatusEvent_Error;
                        break;

                    case ((int)IDWX52DCController.OPERATIONSTATUS.MILLING):
                        operationStatusType = (int)machineOperationStatusEnum.OPERATIONSTATUS_MILLING;
                        colorString = Color.Blue;
                        operationStatusString = ToolAdministrator.Languages.StringTables.MachineOperationStatusEvent_Milling;
                        break;

                    case ((int)IDWX52DCController.OPERATIONSTATUS.PAUSE):
                        operationStatusType = (int)machineOperationStatusEnum.OPERATIONSTATUS_PAUSE;
                        colorString = Color.Orange;
                        operationStatusString = ToolAdministrator.Languages.StringTables.MachineOperationStatusEvent_Pause;
                        break;

                    case ((int)IDWX52DCController.OPERATIONSTATUS.CANCELING):
                        operationStatusType = (int)machineOperationStatusEnum.OPERATIONSTATUS_CANCELING;
                        colorString = Color.Orange;
                        operationStatusString = ToolAdministrator.Languages.StringTables.MachineOperationStatusEvent_Canceling;
                        break;

                    case ((int)IDWX52DCController.OPERATIONSTATUS.FINISH):
                        operationStatusType = (int)machineOperationStatusEnum.OPERATIONSTATUS_FINISH;
                        colorString = Color.YellowGreen;
                        operationStatusString = ToolAdministrator.Languages.StringTables.MachineOperationStatusEvent_Finish;
                        break;

                    case ((int)IDWX52DCController.OPERATIONSTATUS.MAINTENANCE):
                        operationStatusType = (int)machineOperationStatusEnum.OPERATIONSTATUS_MAINTENANCE;
                        colorString = Color.Orange;
                        operationStatusString = ToolAdministrator.Languages.StringTables.MachineOperationStatusEvent_Maintenance;
                        break;
                    case ((int)IDWX52DCController.OPERATIONSTATUS.NOT_CONNECTED):
                        operationStatusType = (int)IDWX52DCController.OPERATIONSTATUS.NOT_CONNECTED;
                        colorString = Color.Red;
                        operationStatusString = ToolAdministrator.Languages.StringTables.MachineOperationStatusEvent_NotConnected;
                        break;
                    default:
                        operationStatusType = -1;
                        colorString = Color.Red;
                        operationStatusString = ToolAdministrator.Languages.StringTables.MachineOperationStatusEvent_Unknown;
                        break;
                }

                break;
            case machineTypeEnum.DWX52DCi:
                switch (status)
                {
                    case ((int)IDWX52DCiController.OPERATIONSTATUS.OFFLINE):
                        operationStatusType = (int)machineOperationStatusEnum.OPERATIONSTATUS_OFFLINE;
                        colorString = Color.Red;
                        operationStatusString = ToolAdministrator.Languages.StringTables.MachineOperationStatusEvent_Offline;
                        break;

                    case ((int)IDWX52DCiController.OPERATIONSTATUS.INITIAL):
                        operationStatusType = (int)machineOperationStatusEnum.OPERATIONSTATUS_INITIAL;
                        colorString = Color.Orange;
                        operationStatusString = ToolAdministrator.Languages.StringTables.MachineOperationStatusEvent_Initializing;
                        break;

                    case ((int)IDWX52DCiController.OPERATIONSTATUS.READY):
                        operationStatusType = (int)machineOperationStatusEnum.OPERATIONSTATUS_READY;
                        colorString = Color.Green;
                        operationStatusString = ToolAdministrator.Languages.StringTables.MachineOperationStatusEvent_Ready;
                        break;

                    case ((int)IDWX52DCiController.OPERATIONSTATUS.ERROR):
                        operationStatusType = (int)machineOperationStatusEnum.OPERATIONSTATUS_ERROR;
                        colorString = Color.Red;
                        operationStatusString = ToolAdministrator.Languages.StringTables.MachineOperationStatusEvent_Error;
                        break;

                    case ((int)IDWX52DCiController.OPERATIONSTATUS.MILLING):
                        operationStatusType = (int)machineOperationStatusEnum.OPERATIONSTATUS_MILLING;
                        colorString = Color.Blue;
                        operationStatusString = ToolAdministrator.Languages.StringTables.MachineOperationStatusEvent_Milling;
                        break;

                    case ((int)IDWX52DCiController.OPERATIONSTATUS.PAUSE):
                        operationStatusType = (int)machineOperationStatusEnum.OPERATIONSTATUS_PAUSE;
                        colorString = Color.Orange;
                        operationStatusString = ToolAdministrator.Languages.StringTables.MachineOperationStatusEvent_Pause;
                        break;

                    case ((int)IDWX52DCiController.OPERATIONSTATUS.CANCELING):
                        operationStatusType = (int)machineOperationStatusEnum.OPERATIONSTATUS_CANCELING;
                        colorString = Color.Orange;
                        operationStatusString = ToolAdministrator.Languages.StringTables.MachineOperationStatusEvent_Canceling;
                        break;

                    case ((int)IDWX52DCiController.OPERATIONSTATUS.FINISH):
                        operationStatusType = (int)machineOperationStatusEnum.OPERATIONSTATUS_FINISH;
                        colorString = Color.YellowGreen;
                        operationStatusString = ToolAdministrator.Languages.StringTables.MachineOperationStatusEvent_Finish;
                        break;

                    case ((int)IDWX52DCiController.OPERATIONSTATUS.MAINTENANCE):
                        operationStatusType = (int)machineOperationStatusEnum.OPERATIONSTATUS_MAINTENANCE;
                        colorString = Color.Orange;
                        operationStatusString = ToolAdministrator.Languages.StringTables.MachineOperationStatusEvent_Maintenance;
                        break;
                    case ((int)IDWX52DCiController.OPERATIONSTATUS.NOT_CONNECTED):
                        operationStatusType = (int)IDWX52DCiController.OPERATIONSTATUS.NOT_CONNECTED;
                        colorString = Color.Red;
                        operationStatusString = ToolAdministrator.Languages.StringTables.MachineOperationStatusEvent_NotConnected;
                        break;
                    default:
                        operationStatusType = -1;
                        colorString = Color.Red;
                        operationStatusString = ToolAdministrator.Languages.StringTables.MachineOperationStatusEvent_Unknown;
                        break;
                }

                break;
        }
    }

    /// <summary>
    /// Starts from the default localized message, which covers READY, FINISH, COVER_OPEN,
    /// NOT_CONNECTED, unmatched values and the UNKNOWN model. Only OFFLINE, BUSY, PAUSE and ERROR
    /// get their own messages.
    /// </summary>
    public String GetMachineStatusMessageString(int status)
    {
        String retVal = ToolAdministrator.Languages.StringTables.MachineStatusMessage_Default;
        switch (m_controllerType)
        {
            case machineTypeEnum.DWX52D:
                switch (status)
                {
                    case ((int)IDWX52DController.SIMPLESTATUS.OFFLINE):
                        retVal = ToolAdministrator.Languages.StringTables.MachineStatusMessage_Offline;
                        break;
                    case ((int)IDWX52DController.SIMPLESTATUS.BUSY):
                        retVal = ToolAdministrator.Languages.StringTables.MachineStatusMessage_Busy;
                        break;
                    case ((int)IDWX52DController.SIMPLESTATUS.PAUSE):
                        retVal = ToolAdministrator.Languages.StringTables.MachineStatusMessage_Paused;
                        break;
                    case ((int)IDWX52DController.SIMPLESTATUS.ERROR):
                        retVal = ToolAdministrator.Languages.StringTables.MachineStatusMessage_Error;
                        break;
                    default:
                        retVal = ToolAdministrator.Languages.StringTables.MachineStatusMessage_Default;
                        break;
                }
                break;
            case machineTypeEnum.DWX52DC:
                switch (status)
                {
                    case ((int)IDWX52DCController.SIMPLESTATUS.OFFLINE):
                        retVal = ToolAdministrator.Languages.StringTables.MachineStatusMessage_Offline;
                        break;
                    case ((int)IDWX52DCController.SIMPLESTATUS.BUSY):
                        retVal = ToolAdministrator.Languages.StringTables.MachineStatusMessage_Busy;
                        break;
                    case ((int)IDWX52DCController.SIMPLESTATUS.PAUSE):
                        retVal = ToolAdministrator.Languages.StringTables.MachineStatusMessage_Paused;
                        break;
                    case ((int)IDWX52DCController.SIMPLESTATUS.ERROR):
                        retVal = ToolAdministrator.Languages.StringTables.MachineStatusMessage_Error;
                        break;
                    default:
                        retVal = ToolAdministrator.Languages.StringTables.MachineStatusMessage_Default;
                        break;
                }
                break;
            case machineTypeEnum.DWX52DCi:
                switch (status)
                {
                    case ((int)IDWX52DCiController.SIMPLESTATUS.OFFLINE):
                        retVal = ToolAdministrator.Languages.StringTables.MachineStatusMessage_Offline;
                        break;
                    case ((int)IDWX52DCiController.SIMPLESTATUS.BUSY):
                        retVal = ToolAdministrator.Languages.StringTables.MachineStatusMessage_Busy;
                        break;
                    case ((int)IDWX52DCiController.SIMPLESTATUS.PAUSE):
                        retVal = ToolAdministrator.Languages.StringTables.MachineStatusMessage_Paused;
                        break;
                    case ((int)IDWX52DCiController.SIMPLESTATUS.ERROR):
                        retVal = ToolAdministrator.Languages.StringTables.MachineStatusMessage_Error;
                        break;
                    default:
                        retVal = ToolAdministrator.Languages.StringTables.MachineStatusMessage_Default;
                        break;
                }
                break;
        }

        return retVal;
    }

    /// <summary>
    /// Returns the current model's GENERIC constant for the key, or -1 where the model has none.
    /// JOB_NAME_MAX_LENGTH exists only for DWX52DC. The two disc adapter constants exist only for
    /// DWX52DC and DWX52DCi, and the two necessary-time constants only for DWX52D and DWX52DCi. The
    /// UNKNOWN model returns -1 for every key.
    /// </summary>
    public Int32 getGenericEnum(machineGenericEnum machineEnum)
    {
        Int32 retVal = -1;
        switch (m_controllerType)
        {
            case machineTypeEnum.DWX52D:
                switch(machineEnum)
                {
                    case machineGenericEnum.TOOL_STOCK_SIZE:
                        retVal = ((int)IDWX52DController.GENERIC.TOOL_STOCK_SIZE);
                        break;
                    case machineGenericEnum.TOOL_TYPE_SIZE:
                        retVal = ((int)IDWX52DController.GENERIC.TOOL_TYPE_SIZE);
                        break;
                    case machineGenericEnum.SAME_TOOL_TYPE_SIZE:
                        retVal = ((int)IDWX52DController.GENERIC.SAME_TOOL_TYPE_SIZE);
                        break;
                    case machineGenericEnum.TOOL_NAME_MAX_LENGTH:
                        retVal = ((int)IDWX52DController.GENERIC.TOOL_NAME_MAX_LENGTH);
                        break;
                    case machineGenericEnum.JOB_NAME_MAX_LENGTH:
                        // DWX52D defines no job name limit, so -1 is returned for this key.
                        retVal = (-1);
                        break;
                    case machineGenericEnum.CLEANING_TOOL_NUMBER:
                        retVal = ((int)IDWX52DController.GENERIC.CLEANING_TOOL_NUMBER);
                        break;
                    case machineGenericEnum.CLEANING_TOOL_STOCKER_NUMBER:
                        retVal = ((int)IDWX52DController.GENERIC.CLEANING_TOOL_STOCKER_NUMBER);
                        break;
                    case machineGenericEnum.DISC_ADAPTER_STOCK_SIZE:
                        retVal = (-1);
                        break;
                    case machineGenericEnum.DISC_ADAPTER_NAME_MAX_LENGTH:
                        retVal = (-1);
                        break;
                    case machineGenericEnum.SYSTEM_REPORT_MAX_LENGTH:
                        retVal = ((int)IDWX52DController.GENERIC.SYSTEM_REPORT_MAX_LENGTH);
                        break;
                    case machineGenericEnum.AUTOMATIC_CORRECTION_NECESSARY_TIME:
                        retVal = ((int)IDWX52DController.GENERIC.AUTOMATIC_CORRECTION_NECESSARY_TIME);
                        break;
                    case machineGenericEnum.SPINDLE_RUN_IN_NECESSARY_TIME:
                        retVal = ((int)IDWX52DController.GENERIC.SPINDLE_RUN_IN_NECESSARY_TIME);
                        break;
                    default:
                        retVal = (-1);
                        break;
                }
                break;
            case machineTypeEnum.DWX52DC:
                switch(machineEnum)
                {
                    case machineGenericEnum.TOOL_STOCK_SIZE:
                        retVal = ((int)IDWX52DCController.GENERIC.TOOL_STOCK_SIZE);
                        break;
                    case machineGenericEnum.TOOL_TYPE_SIZE:
                        retVal = ((int)IDWX52DCController.GENERIC.TOOL_TYPE_SIZE);
                        break;
                    case machineGenericEnum.SAME_TOOL_TYPE_SIZE:
                        retVal = ((int)IDWX52DCController.GENERIC.SAME_TOOL_TYPE_SIZE);
                        break;
                    case machineGenericEnum.TOOL_NAME_MAX_LENGTH:
                        retVal = ((int)IDWX52DCController.GENERIC.TOOL_NAME_MAX_LENGTH);
                        break;
                    case machineGenericEnum.JOB_NAME_MAX_LENGTH:
                        retVal = ((int)IDWX52DCController.GENERIC.JOB_NAME_MAX_LENGTH);
                        break;
                    case machineGenericEnum.CLEANING_TOOL_NUMBER:
                        retVal = ((int)IDWX52DCController.GENERIC.CLEANING_TOOL_NUMBER);
                        break;
                    case machineGenericEnum.CLEANING_TOOL_STOCKER_NUMBER:
                        retVal = ((int)IDWX52DCController.GENERIC.CLEANING_TOOL_STOCKER_NUMBER);
                        break;
                    case machineGenericEnum.DISC_ADAPTER_STOCK_SIZE:
                        retVal = ((int)IDWX52DCController.GENERIC.DISC_ADAPTER_STOCK_SIZE);
                        break;
                    case machineGenericEnum.DISC_ADAPTER_NAME_MAX_LENGTH:
                        retVal = ((int)IDWX52DCController.GENERIC.DISC_ADAPTER_NAME_MAX_LENGTH);
                        break;
                    case machineGenericEnum.SYSTEM_REPORT_MAX_LENGTH:
                        retVal = ((int)IDWX52DCController.GENERIC.SYSTEM_REPORT_MAX_LENGTH);
                        break;
                    case machineGenericEnum.AUTOMATIC_CORRECTION_NECESSARY_TIME:
                        // DWX52DC has no automatic-correction or run-in time constants, so both
                        // keys return -1 here.
                        retVal = (-1);
                        break;
                    case machineGenericEnum.SPINDLE_RUN_IN_NECESSARY_TIME:
                        retVal = (-1);
                        break;
                    default:
                        retVal = (-1);
                        break;
                }
                break;
            case machineTypeEnum.DWX52DCi:
                switch(machineEnum)
                {
                    case machineGenericEnum.TOOL_STOCK_SIZE:
                        retVal = ((int)IDWX52DCiController.GENERIC.TOOL_STOCK_SIZE);
                        break;
                    case machineGenericEnum.TOOL_TYPE_SIZE:
                        retVal = ((int)IDWX52DCiController.GENERIC.TOOL_TYPE_SIZE);
                        break;
                    case machineGenericEnum.SAME_TOOL_TYPE_SIZE:
                        retVal = ((int)IDWX52DCiController.GENERIC.SAME_TOOL_TYPE_SIZE);
                        break;
                    case machineGenericEnum.TOOL_NAME_MAX_LENGTH:
                        retVal = ((int)IDWX52DCiController.GENERIC.TOOL_NAME_MAX_LENGTH);
                        break;
                    case machineGenericEnum.JOB_NAME_MAX_LENGTH:
                        retVal = (-1);
                        break;
                    case machineGenericEnum.CLEANING_TOOL_NUMBER:
                        retVal = ((int)IDWX52DCiController.GENERIC.CLEANING_TOOL_NUMBER);
                        break;
                    case machineGenericEnum.CLEANING_TOOL_STOCKER_NUMBER:
                        retVal = ((int)IDWX52DCiController.GENERIC.CLEANING_TOOL_STOCKER_NUMBER);
                        break;
                    case machineGenericEnum.DISC_ADAPTER_STOCK_SIZE:
                        retVal = ((int)IDWX52DCiController.GENERIC.DISC_ADAPTER_STOCK_SIZE);
                        break;
                    case machineGenericEnum.DISC_ADAPTER_NAME_MAX_LENGTH:
                        retVal = ((int)IDWX52DCiController.GENERIC.DISC_ADAPTER_NAME_MAX_LENGTH);
                        break;
                    case machineGenericEnum.SYSTEM_REPORT_MAX_LENGTH:
                        retVal = ((int)IDWX52DCiController.GENERIC.SYSTEM_REPORT_MAX_LENGTH);
                        break;
                    case machineGenericEnum.AUTOMATIC_CORRECTION_NECESSARY_TIME:
                        retVal = ((int)IDWX52DCiController.GENERIC.AUTOMATIC_CORRECTION_NECESSARY_TIME);
                        break;
                    case machineGenericEnum.SPINDLE_RUN_IN_NECESSARY_TIME:
                        retVal = ((int)IDWX52DCiController.GENERIC.SPINDLE_RUN_IN_NECESSARY_TIME);
                        break;
                    default:
                        retVal = (-1);
                        break;
                }
                break;
        }
        return retVal;
    }
    /// <summary>
    /// Inverse of the type mapping in GetMachineStatusString for the seven local statuses. A local
    /// value with no case falls back to the model's OFFLINE, while the UNKNOWN model returns -1.
    /// </summary>
    public Int32 getSimpleStatusEnum(machineSimpleStatusEnum simpleStatusEnum)
    {
        Int32 retVal = -1;
        switch (m_controllerType)
        {
            case machineTypeEnum.DWX52D:
                switch (simpleStatusEnum)
                {
                    case machineSimpleStatusEnum.SIMPLESTATUS_OFFLINE:
                        retVal = ((int)IDWX52DController.SIMPLESTATUS.OFFLINE);
                        break;
                    case machineSimpleStatusEnum.SIMPLESTATUS_READY:
                        retVal = ((int)IDWX52DController.SIMPLESTATUS.READY);
                        break;
                    case machineSimpleStatusEnum.SIMPLESTATUS_BUSY:
                        retVal = ((int)IDWX52DController.SIMPLESTATUS.BUSY);
                        break;
                    case machineSimpleStatusEnum.SIMPLESTATUS_PAUSE:
                        retVal = ((int)IDWX52DController.SIMPLESTATUS.PAUSE);
                        break;
                    case machineSimpleStatusEnum.SIMPLESTATUS_FINISH:
                        retVal = ((int)IDWX52DController.SIMPLESTATUS.FINISH);
                        break;
                    case machineSimpleStatusEnum.SIMPLESTATUS_ERROR:
                        retVal = ((int)IDWX52DController.SIMPLESTATUS.ERROR);
                        break;
                    case machineSimpleStatusEnum.SIMPLESTATUS_COVEROPEN:
                        retVal = ((int)IDWX52DController.SIMPLESTATUS.COVER_OPEN);
                        break;
                    default:
                        retVal = ((int)IDWX52DController.SIMPLESTATUS.OFFLINE);
                        break;
                }
                break;
            case machineTypeEnum.DWX52DC:
                switch (simpleStatusEnum)
                {
                    case machineSimpleStatusEnum.SIMPLESTATUS_OFFLINE:
                        retVal = ((int)IDWX52DCController.SIMPLESTATUS.OFFLINE);
                        break;
                    case machineSimpleStatusEnum.SIMPLESTATUS_READY:
                        retVal = ((int)IDWX52DCController.SIMPLESTATUS.READY);
                        break;
                    case machineSimpleStatusEnum.SIMPLESTATUS_BUSY:
                        retVal = ((int)IDWX52DCController.SIMPLESTATUS.BUSY);
                        break;
                    case machineSimpleStatusEnum.SIMPLESTATUS_PAUSE:
                        retVal = ((int)IDWX52DCController.SIMPLESTATUS.PAUSE);
                        break;
                    case machineSimpleStatusEnum.SIMPLESTATUS_FINISH:
                        retVal = ((int)IDWX52DCController.SIMPLESTATUS.FINISH);
                        break;
                    case machineSimpleStatusEnum.SIMPLESTATUS_ERROR:
                        retVal = ((int)IDWX52DCController.SIMPLESTATUS.ERROR);
                        break;
                    case machineSimpleStatusEnum.SIMPLESTATUS_COVEROPEN:
                        retVal = ((int)IDWX52DCController.SIMPLESTATUS.COVER_OPEN);
                        break;
                    default:
                        retVal = ((int)IDWX52DCController.SIMPLESTATUS.OFFLINE);
                        break;
                }
                break;
            case machineTypeEnum.DWX52DCi:
                switch (simpleStatusEnum)
                {
                    case machineSimpleStatusEnum.SIMPLESTATUS_OFFLINE:
                        retVal = ((int)IDWX52DCiController.SIMPLESTATUS.OFFLINE);
                        break;
                    case machineSimpleStatusEnum.SIMPLESTATUS_READY:
                        retVal = ((int)IDWX52DCiController.SIMPLESTATUS.READY);
                        break;
                    case machineSimpleStatusEnum.SIMPLESTATUS_BUSY:
                        retVal = ((int)IDWX52DCiController.SIMPLESTATUS.BUSY);
                        break;
                    case machineSimpleStatusEnum.SIMPLESTATUS_PAUSE:
                        retVal = ((int)IDWX52DCiController.SIMPLESTATUS.PAUSE);
                        break;
                    case machineSimpleStatusEnum.SIMPLESTATUS_FINISH:
                        retVal = ((int)IDWX52DCiController.SIMPLESTATUS.FINISH);
                        break;
                    case machineSimpleStatusEnum.SIMPLESTATUS_ERROR:
                        retVal = ((int)IDWX52DCiController.SIMPLESTATUS.ERROR);
                        break;
                    case machineSimpleStatusEnum.SIMPLESTATUS_COVEROPEN:
                        retVal = ((int)IDWX52DCiController.SIMPLESTATUS.COVER_OPEN);
                        break;
                    default:
                        retVal = ((int)IDWX52DCiController.SIMPLESTATUS.OFFLINE);
                        break;
                }
                break;
        }
        return retVal;
    }

    /// <summary>
    /// Converts a local operation status into the model's OPERATIONSTATUS number. A local value
    /// with no case, and the UNKNOWN model, return -1, because there is no default branch and
    /// retVal starts at -1.
    /// </summary>
    public Int32 getOperationStatusEnum(machineOperationStatusEnum operationStatusEnum)
    {
        Int32 retVal = -1;
        switch (m_controllerType)
        {
            case machineTypeEnum.DWX52D:
                switch (operationStatusEnum)
                {
                    case machineOperationStatusEnum.OPERATIONSTATUS_OFFLINE:
                        retVal = ((int)IDWX52DController.OPERATIONSTATUS.OFFLINE);
                        break;
                    case machineOperationStatusEnum.OPERATIONSTATUS_INITIAL:
                        retVal = ((int)IDWX52DController.OPERATIONSTATUS.INITIAL);
                        break;
                    case machineOperationStatusEnum.OPERATIONSTATUS_READY:
                        retVal = ((int)IDWX52DController.OPERATIONSTATUS.READY);
                        break;
                    case machineOperationStatusEnum.OPERATIONSTATUS_ERROR:
                        retVal = ((int)IDWX52DController.OPERATIONSTATUS.ERROR);
                        break;
                    case machineOperationStatusEnum.OPERATIONSTATUS_MILLING:
                        retVal = ((int)IDWX52DController.OPERATIONSTATUS.MILLING);
                        break;
                    case machineOperationStatusEnum.OPERATIONSTATUS_PAUSE:
                        retVal = ((int)IDWX52DController.OPERATIONSTATUS.PAUSE);
                        break;
                    case machineOperationStatusEnum.OPERATIONSTATUS_FINISH:
                        retVal = ((int)IDWX52DController.OPERATIONSTATUS.FINISH);
                        break;
                    case machineOperationStatusEnum.OPERATIONSTATUS_MAINTENANCE:
                        retVal = ((int)IDWX52DController.OPERATIONSTATUS.MAINTENANCE);
                        break;
                }
                break;
            case machineTypeEnum.DWX52DC:
                switch (operationStatusEnum)
                {
                    case machineOperationStatusEnum.OPERATIONSTATUS_OFFLINE:
                        retVal = ((int)IDWX52DCController.OPERATIONSTATUS.OFFLINE);
                        break;
                    case machineOperationStatusEnum.OPERATIONSTATUS_INITIAL:
                        retVal = ((int)IDWX52DCController.OPERATIONSTATUS.INITIAL);
                        break;
                    case machineOperationStatusEnum.OPERATIONSTATUS_READY:
                        retVal = ((int)IDWX52DCController.OPERATIONSTATUS.READY);
                        break;
                    case machineOperationStatusEnum.OPERATIONSTATUS_ERROR:
                        retVal = ((int)IDWX52DCController.OPERATIONSTATUS.ERROR);
                        break;
                    case machineOperationStatusEnum.OPERATIONSTATUS_MILLING:
                        retVal = ((int)IDWX52DCController.OPERATIONSTATUS.MILLING);
                        break;
                    case machineOperationStatusEnum.OPERATIONSTATUS_PAUSE:
                        retVal = ((int)IDWX52DCController.OPERATIONSTATUS.PAUSE);
                        break;
                    case machineOperationStatusEnum.OPERATIONSTATUS_FINISH:
                        retVal = ((int)IDWX52DCController.OPERATIONSTATUS.FINISH);
                        break;
                    case machineOperationStatusEnum.OPERATIONSTATUS_MAINTENANCE:
                        retVal = ((int)IDWX52DCController.OPERATIONSTATUS.MAINTENANCE);
                        break;
                }
                break;
            case machineTypeEnum.DWX52DCi:
                switch (operationStatusEnum)
                {
                    case machineOperationStatusEnum.OPERATIONSTATUS_OFFLINE:
                        retVal = ((int)IDWX52DCiController.OPERATIONSTATUS.OFFLINE);
                        break;
                    case machineOperationStatusEnum.OPERATIONSTATUS_INITIAL:
                        retVal = ((int)IDWX52DCiController.OPERATIONSTATUS.INITIAL);
                        break;
                    case machineOperationStatusEnum.OPERATIONSTATUS_READY:
                        retVal = ((int)IDWX52DCiController.OPERATIONSTATUS.READY);
                        break;
                    case machineOperationStatusEnum.OPERATIONSTATUS_ERROR:
                        retVal = ((int)IDWX52DCiController.OPERATIONSTATUS.ERROR);
                        break;
                    case machineOperationStatusEnum.OPERATIONSTATUS_MILLING:
                        retVal = ((int)IDWX52DCiController.OPERATIONSTATUS.MILLING);
                        break;
                    case machineOperationStatusEnum.OPERATIONSTATUS_PAUSE:
                        retVal = ((int)IDWX52DCiController.OPERATIONSTATUS.PAUSE);
                        break;
                    case machineOperationStatusEnum.OPERATIONSTATUS_FINISH:
                        retVal = ((int)IDWX52DCiController.OPERATIONSTATUS.FINISH);
                        break;
                    case machineOperationStatusEnum.OPERATIONSTATUS_MAINTENANCE:
                        retVal = ((int)IDWX52DCiController.OPERATIONSTATUS.MAINTENANCE);
                        break;
                }
                break;
        }
        return retVal;
    }


    /// <summary>
    /// Converts one local correction option into the number the current model uses. A combined or
    /// unlisted value, such as 3, matches no case and returns -1, as does the UNKNOWN model.
    /// </summary>
    public Int32 getAutomaticCorrectionOptionEnum(machineAutomaticCorrectionOption automaticCorrectionOption)
    {
        Int32 retVal = -1;
        switch (m_controllerType)
        {
            case machineTypeEnum.DWX52D:

                switch (automaticCorrectionOption)
                {
                    case machineAutomaticCorrectionOption.AUTOMATIC_CORRECTION_OPTION_NONE:
                        retVal = ((int)IDWX52DController.AUTOMATIC_CORRECTION_OPTION.NONE);
                        break;
                    case machineAutomaticCorrectionOption.AUTOMATIC_CORRECTION_OPTION_CLEAR_MANUAL:
                        // CLEAR_MANUAL maps to the API's CLEAR_MANUALLY_INPUTTED_INVALID_VALUE,
                        // and CLEAR_FIRST to CLEAR_BEFORE_START. The local names are shortened
                        // forms of these.
                        retVal = ((int)IDWX52DController.AUTOMATIC_CORRECTION_OPTION.CLEAR_MANUALLY_INPUTTED_INVALID_VALUE);
                        break;
                    case machineAutomaticCorrectionOption.AUTOMATIC_CORRECTION_OPTION_CLEAR_FIRST:
                        retVal = ((int)IDWX52DController.AUTOMATIC_CORRECTION_OPTION.CLEAR_BEFORE_START);
                        break;
                    case machineAutomaticCorrectionOption.AUTOMATIC_CORRECTION_OPTION_DETAIL_PROCESS_LOG:
                        retVal = ((int)IDWX52DController.AUTOMATIC_CORRECTION_OPTION.DETAIL_PROCESS_LOG);
                        break;
                }
                break;
            case machineTypeEnum.DWX52DC:
                switch (automaticCorrectionOption)
                {
                    case machineAutomaticCorrectionOption.AUTOMATIC_CORRECTION_OPTION_NONE:
                        retVal = ((int)IDWX52DCController.AUTOMATIC_CORRECTION_OPTION.NONE);
                        break;
                    case machineAutomaticCorrectionOption.AUTOMATIC_CORRECTION_OPTION_CLEAR_MANUAL:
                        retVal = ((int)IDWX52DCController.AUTOMATIC_CORRECTION_OPTION.CLEAR_MANUALLY_INPUTTED_INVALID_VALUE);
                        break;
                    case machineAutomaticCorrectionOption.AUTOMATIC_CORRECTION_OPTION_CLEAR_FIRST:
                        retVal = ((int)IDWX52DCController.AUTOMATIC_CORRECTION_OPTION.CLEAR_BEFORE_START);
                        break;
                    case machineAutomaticCorrectionOption.AUTOMATIC_CORRECTION_OPTION_DETAIL_PROCESS_LOG:
                        retVal = ((int)IDWX52DCController.AUTOMATIC_CORRECTION_OPTION.DETAIL_PROCESS_LOG);
                        break;
                }
                break;
            case machineTypeEnum.DWX52DCi:
                switch (automaticCorrectionOption)
                {
                    case machineAutomaticCorrectionOption.AUTOMATIC_CORRECTION_OPTION_NONE:
                        retVal = ((int)IDWX52DCiController.AUTOMATIC_CORRECTION_OPTION.NONE);
                        break;
                    case machineAutomaticCorrectionOption.AUTOMATIC_CORRECTION_OPTION_CLEAR_MANUAL:
                        retVal = ((int)IDWX52DCiController.AUTOMATIC_CORRECTION_OPTION.CLEAR_MANUALLY_INPUTTED_INVALID_VALUE);
                        break;
                    case machineAutomaticCorrectionOption.AUTOMATIC_CORRECTION_OPTION_CLEAR_FIRST:
                        retVal = ((int)IDWX52DCiController.AUTOMATIC_CORRECTION_OPTION.CLEAR_BEFORE_START);
                        break;
                    case machineAutomaticCorrectionOption.AUTOMATIC_CORRECTION_OPTION_DETAIL_PROCESS_LOG:
                        retVal = ((int)IDWX52DCiController.AUTOMATIC_CORRECTION_OPTION.DETAIL_PROCESS_LOG);
                        break;
                }
                break;
        }
        return retVal;
    }
}
