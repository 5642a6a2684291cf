// Stand-in for the milling machines' control library (the machine maker's controller classes):
// machines simulated in memory, so that JobManager and ToolAdministrator run without one.
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Runtime.InteropServices;

/// <summary>
/// What the three model classes share. The machines present are named in the DWX_MACHINES
/// environment variable, separated by ';' (e.g. "DWX-52DC-1;DWX-52DCi-2"); a controller handle
/// points at one of them. Each machine keeps its job queue, which runs down in real time, its
/// status, tools, settings and maintenance sequences in memory for the life of the process.
/// </summary>
public abstract class DWXSimulation
{
    public enum SIMPLESTATUS { OFFLINE, READY, BUSY, PAUSE, FINISH, ERROR, COVER_OPEN, NOT_CONNECTED = 0x7FFFFFFF }
    public enum OPERATIONSTATUS { OFFLINE, INITIAL, READY, ERROR, MILLING, PAUSE, CANCELING, FINISH, MAINTENANCE, NOT_CONNECTED = 0x7FFFFFFF }
    [Flags]
    public enum AUTOMATIC_CORRECTION_OPTION { NONE = 0, CLEAR_MANUALLY_INPUTTED_INVALID_VALUE = 1, CLEAR_BEFORE_START = 2, DETAIL_PROCESS_LOG = 4 }
    public enum PREPROCESS_STATUS { IDLE, BUSY, ERROR }
    public enum PREPROCESS_ERROR_ID { SUCCESS, UNKNOWN, FILE_OPEN, OUTPUT_FILE, CONNECTION, MACHINE_ERROR, ADAPTER_NOT_FOUND, COVER_OPEN }
    public enum SEQUENCE_ID { NONE, AUTOMATIC_CORRECTION, SPINDLE_RUN_IN, MOVE_TO_SPINDLE_REPLACEMENT_POSITION, TOOL_CHANGE_TEST, OPEN_COLLET, CLOSE_COLLET, MOVE_TO_CLEANING_POSITION, EMERGENCY_TOOL_RELEASE, MOVE_TO_VIEWING_POSITION, CHECK_DISC_ADAPTER }
    public enum SEQUENCE_STATE { NOT_STARTED, RUNNING, CANCELLING, ABORTING, COMPLETED }
    /// <summary>The disc-adapter models' codes; the 52D has no ADAPTER_NOT_FOUND and declares its own.</summary>
    public enum SEQUENCE_RESULT { NOT_COMPLETED, SUCCESS, UNKNOWN, CANCELED, ABORTED, DISCONNECTED, FATAL_ERROR, SYSTEM_ERROR, COVER_OPEN, ADAPTER_NOT_FOUND = 100, CORRECTION_NOT_FOUND, INVALID_VALUE, DETECTION_PIN_UNDETECTED, DETECTION_PIN_ERROR, SCAN_HIT_FIRST, SCAN_RELEASE_FAILURE, SCAN_HIT_FAILURE, BUTTON_PRESSED, USB_COMM_FAILURE }

    /// <summary>Seconds that a maintenance sequence runs before it completes.</summary>
    const double SequenceSeconds = 3;

    protected class Job { public string Name; public double Estimated, Remaining; }

    protected class Machine
    {
        public List<Job> Jobs = new List<Job>();
        public bool Paused, Finished;
        public double Elapsed, SpindleSeconds;
        public DateTime Clock = DateTime.UtcNow, SequenceEnd;
        public SEQUENCE_ID Sequence;
        public SEQUENCE_STATE SequenceState;
        public Dictionary<SEQUENCE_ID, SEQUENCE_RESULT> Results = new Dictionary<SEQUENCE_ID, SEQUENCE_RESULT>();
        public PREPROCESS_ERROR_ID PreprocessError;
        public string PreprocessFile = "";
        public UInt32 Updates;
        public Dictionary<string, long> Values = new Dictionary<string, long>();
        public Dictionary<string, string> Texts = new Dictionary<string, string>();
    }

    protected static readonly object Gate = new object();
    static readonly Dictionary<string, Machine> Machines = new Dictionary<string, Machine>();
    static readonly Dictionary<UInt32, Machine> Handles = new Dictionary<UInt32, Machine>();
    static UInt32 lastHandle;
    static readonly IntPtr ApiVersion = Marshal.StringToHGlobalUni("1.0 (simulation)");

    // ---- Machines and handles ----

    /// <summary>The machines of one model named in DWX_MACHINES, in their order there; a name
    /// belongs to the most specific model it contains.</summary>
    static string[] Present(string model)
    {
        string[] models = { "DWX-52DCi", "DWX-52DC", "DWX-52D" };
        return (Environment.GetEnvironmentVariable("DWX_MACHINES") ?? "").Split(';').Select(n => n.Trim())
            .Where(n => models.FirstOrDefault(n.Contains) == model).ToArray();
    }

    protected static Int32 Count(string model) => Present(model).Length;

    protected static UInt32 NameAt(string model, Int32 i, char[] buf, UInt32 max)
    {
        string[] names = Present(model);
        return i >= 0 && i < names.Length ? Copy(names[i], buf, max) : 0;
    }

    protected static Byte Valid(string model, char[] name) => Flag(Present(model).Contains(Str(name)));

    /// <summary>A new handle on the named machine of this model ("" = the first one).</summary>
    protected static Byte Create(string model, char[] name, out UInt32 c)
    {
        lock (Gate)
        {
            string wanted = Str(name);
            string found = Present(model).FirstOrDefault(n => wanted == "" || n == wanted);
            c = 0;
            if (found == null)
                return 0;
            Machine m;
            if (!Machines.TryGetValue(found, out m))
                Machines[found] = m = new Machine();
            Handles[c = ++lastHandle] = m;
            return 1;
        }
    }

    /// <summary>The machine behind a handle, brought up to the present time (jobs and sequences
    /// run on); null for an unknown handle. Called under Gate.</summary>
    protected static Machine Find(UInt32 c)
    {
        Machine m;
        if (!Handles.TryGetValue(c, out m))
            return null;
        DateTime now = DateTime.UtcNow;
        double seconds = (now - m.Clock).TotalSeconds;
        m.Clock = now;
        while (!m.Paused && seconds > 0 && m.Jobs.Count > 0)
        {
            double spent = Math.Min(seconds, m.Jobs[0].Remaining);
            m.Jobs[0].Remaining -= spent;
            seconds -= spent;
            m.Elapsed += spent;
            m.SpindleSeconds += spent;
            if (m.Jobs[0].Remaining <= 0)
            {
                m.Jobs.RemoveAt(0);
                m.Finished = m.Jobs.Count == 0;
                m.Updates++;
            }
        }
        if (m.SequenceState == SEQUENCE_STATE.RUNNING && now >= m.SequenceEnd)
            EndSequence(m, SEQUENCE_RESULT.SUCCESS);
        return m;
    }

    // ---- Helpers: stored values and strings ----

    protected static Byte Flag(bool b) => b ? (Byte)1 : (Byte)0;

    protected static Byte Ok(UInt32 c) { lock (Gate) return Flag(Find(c) != null); }

    protected static string Str(char[] a) => a == null ? "" : new string(a).Split('\0')[0];

    /// <summary>Copies s into the caller's buffer (at most max characters) and returns the length copied.</summary>
    protected static UInt32 Copy(string s, char[] buf, UInt32 max)
    {
        int n = (int)Math.Min(Math.Min((UInt32)s.Length, max), (UInt32)buf.Length);
        s.CopyTo(0, buf, 0, n);
        if (n < buf.Length)
            buf[n] = '\0';
        return (UInt32)n;
    }

    /// <summary>Stores values under key, key.1, key.2, ... for the handle's machine.</summary>
    protected static Byte Write(UInt32 c, string key, params long[] values)
    {
        lock (Gate)
        {
            Machine m = Find(c);
            if (m == null)
                return 0;
            for (int i = 0; i < values.Length; i++)
                m.Values[i == 0 ? key : key + "." + i] = values[i];
            m.Updates++;
            return 1;
        }
    }

    protected static long Read(UInt32 c, string key)
    {
        lock (Gate)
        {
            Machine m = Find(c);
            long v;
            return m != null && m.Values.TryGetValue(key, out v) ? v : 0;
        }
    }

    protected static Byte Get(UInt32 c, string key, out UInt32 v) { v = (UInt32)Read(c, key); return Ok(c); }
    protected static Byte Get(UInt32 c, string key, out Int32 v) { v = (Int32)Read(c, key); return Ok(c); }
    protected static Byte Get(UInt32 c, string key, out Boolean v) { v = Read(c, key) != 0; return Ok(c); }

    protected static Byte PutText(UInt32 c, string key, char[] text)
    {
        lock (Gate)
        {
            Machine m = Find(c);
            if (m == null)
                return 0;
            m.Texts[key] = Str(text);
            m.Updates++;
            return 1;
        }
    }

    protected static UInt32 GetText(UInt32 c, string key, char[] buf, UInt32 max)
    {
        lock (Gate)
        {
            Machine m = Find(c);
            string s;
            return Copy(m != null && m.Texts.TryGetValue(key, out s) ? s : "", buf, max);
        }
    }

    // ---- Sequences ----

    static void EndSequence(Machine m, SEQUENCE_RESULT result)
    {
        m.Results[m.Sequence] = result;
        m.SequenceState = SEQUENCE_STATE.COMPLETED;
        m.Updates++;
    }

    protected static Byte Begin(UInt32 c, SEQUENCE_ID id)
    {
        lock (Gate)
        {
            Machine m = Find(c);
            if (m == null || m.SequenceState == SEQUENCE_STATE.RUNNING)
                return 0;
            m.Sequence = id;
            m.SequenceState = SEQUENCE_STATE.RUNNING;
            m.SequenceEnd = DateTime.UtcNow.AddSeconds(SequenceSeconds);
            m.Updates++;
            return 1;
        }
    }

    static Byte Stop(UInt32 c, SEQUENCE_RESULT result)
    {
        lock (Gate)
        {
            Machine m = Find(c);
            if (m == null || m.SequenceState != SEQUENCE_STATE.RUNNING)
                return 0;
            EndSequence(m, result);
            return 1;
        }
    }

    protected static Byte Last(UInt32 c, SEQUENCE_ID id, out UInt32 result)
    {
        lock (Gate)
        {
            Machine m = Find(c);
            SEQUENCE_RESULT r = SEQUENCE_RESULT.NOT_COMPLETED;
            if (m != null)
                m.Results.TryGetValue(id, out r);
            result = (UInt32)r;
            return Flag(m != null);
        }
    }

    /// <summary>Whole seconds left of the sequence id while it runs, else 0.</summary>
    static UInt32 SequenceLeft(UInt32 c, SEQUENCE_ID id)
    {
        lock (Gate)
        {
            Machine m = Find(c);
            bool running = m != null && m.Sequence == id && m.SequenceState == SEQUENCE_STATE.RUNNING;
            return running ? (UInt32)Math.Ceiling((m.SequenceEnd - DateTime.UtcNow).TotalSeconds) : 0;
        }
    }

    // ---- Library, handles, status ----

    public static Byte LoadDefault() => 1;
    public static Byte FreeDefault() => 1;
    /// <summary>
    /// This stub always returns the fixed text "1.0 (simulation)" in unmanaged memory, whatever
    /// version a real controller library would report.
    /// </summary>
    public static IntPtr GetAPIVersion() => ApiVersion;
    public static UInt32 GetSupportFileDirectoryPath(char[] buf, UInt32 max) => Copy(AppDomain.CurrentDomain.BaseDirectory, buf, max);
    public static Byte DeleteController(UInt32 c) { lock (Gate) return Flag(Handles.Remove(c)); }
    public static Byte DeleteAllControllers() { lock (Gate) Handles.Clear(); return 1; }
    public static UInt32 GetUpdateCount(UInt32 c) { lock (Gate) { Machine m = Find(c); return m == null ? 0 : m.Updates; } }

    public static UInt32 GetSimpleStatus(UInt32 c)
    {
        lock (Gate)
        {
            Machine m = Find(c);
            return (UInt32)(m == null ? SIMPLESTATUS.NOT_CONNECTED : m.Jobs.Count == 0 ? (m.Finished ? SIMPLESTATUS.FINISH : SIMPLESTATUS.READY)
                : m.Paused ? SIMPLESTATUS.PAUSE : SIMPLESTATUS.BUSY);
        }
    }

    public static UInt32 GetOperationStatus(UInt32 c)
    {
        lock (Gate)
        {
            Machine m = Find(c);
            return (UInt32)(m == null ? OPERATIONSTATUS.NOT_CONNECTED : m.Jobs.Count == 0 ? (m.Finished ? OPERATIONSTATUS.FINISH : OPERATIONSTATUS.READY)
                : m.Paused ? OPERATIONSTATUS.PAUSE : OPERATIONSTATUS.MILLING);
        }
    }

    /// <summary>
    /// For a known handle this stub always reports no error, with id, parameter and type all 0,
    /// even when a job failed to queue; a real machine reports the error it currently has.
    /// </summary>
    public static Byte GetError(out UInt16 id, out UInt16 param, out UInt32 type, UInt32 c) { id = param = 0; type = 0; return Ok(c); }
    /// <summary>
    /// The error log is always empty in this stub, so the count is 0 for every known handle, unlike
    /// a real machine, which keeps a log of its errors.
    /// </summary>
    public static Byte GetErrorLogCount(out UInt32 count, UInt32 c) { count = 0; return Ok(c); }
    /// <summary>The simulated machines log no errors, so no index holds an entry.</summary>
    public static Byte GetErrorLog(UInt32 i, out Double time, out UInt16 id, out UInt16 param, UInt32 c) { time = 0; id = param = 0; return 0; }
    public static Byte StartBeacon(UInt32 c) => Ok(c);
    /// <summary>
    /// The spindle speed is always 0 here, even while a simulated job is milling; a real machine
    /// reports the speed its spindle is actually turning at.
    /// </summary>
    public static Byte GetActualSpindleSpeed(out UInt32 rpm, UInt32 c) { rpm = 0; return Ok(c); }

    // ---- Jobs ----

    /// <summary>Queues one job per path of the ';'-separated list, named by the path, with an
    /// estimated time of one second plus one per whole 100 bytes of the file. Fails, queueing
    /// nothing, when a file is missing.</summary>
    public static Byte OutputFile(char[] paths, UInt32 c)
    {
        lock (Gate)
        {
            Machine m = Find(c);
            if (m == null)
                return 0;
            string[] files = Str(paths).Split(new[] { ';' }, StringSplitOptions.RemoveEmptyEntries);
            string missing = files.FirstOrDefault(f => !File.Exists(f));
            bool ok = files.Length > 0 && missing == null;
            m.PreprocessError = ok ? PREPROCESS_ERROR_ID.SUCCESS : PREPROCESS_ERROR_ID.FILE_OPEN;
            m.PreprocessFile = missing ?? "";
            if (!ok)
                return 0;
            if (m.Jobs.Count == 0)
            {
                m.Elapsed = 0;
                m.Paused = false;
            }
            m.Finished = false;
            foreach (string f in files)
            {
                double seconds = 1 + new FileInfo(f).Length / 100;
                m.Jobs.Add(new Job { Name = f, Estimated = seconds, Remaining = seconds });
            }
            m.Updates++;
            return 1;
        }
    }

    public static Byte GetJobPreprocessStatus(out UInt32 status, UInt32 c)
    {
        lock (Gate)
        {
            Machine m = Find(c);
            status = (UInt32)(m == null || m.PreprocessError == PREPROCESS_ERROR_ID.SUCCESS ? PREPROCESS_STATUS.IDLE : PREPROCESS_STATUS.ERROR);
            return Flag(m != null);
        }
    }

    /// <summary>The error of the last OutputFile and the file that caused it.</summary>
    public static Byte GetJobPreprocessError(out UInt32 id, out UInt32 param, char[] buf, UInt32 max, UInt32 c)
    {
        lock (Gate)
        {
            Machine m = Find(c);
            id = (UInt32)(m == null ? PREPROCESS_ERROR_ID.SUCCESS : m.PreprocessError);
            param = 0;
            Copy(m == null ? "" : m.PreprocessFile, buf, max);
            return Flag(m != null);
        }
    }

    public static Byte GetProcessingJobInfo(UInt32 i, char[] buf, UInt32 max, out UInt32 est, out UInt32 rem, UInt32 c)
    {
        lock (Gate)
        {
            Machine m = Find(c);
            Job job = m != null && i < m.Jobs.Count ? m.Jobs[(int)i] : null;
            est = job == null ? 0 : (UInt32)Math.Ceiling(job.Estimated);
            rem = job == null ? 0 : (UInt32)Math.Ceiling(job.Remaining);
            if (job == null)
                return 0;
            Copy(job.Name, buf, max);
            return 1;
        }
    }

    /// <summary>Runs the change f on the handle's machine; 0 for an unknown handle or when f refuses.</summary>
    static Byte Apply(UInt32 c, Func<Machine, bool> f)
    {
        lock (Gate)
        {
            Machine m = Find(c);
            if (m == null || !f(m))
                return 0;
            m.Updates++;
            return 1;
        }
    }

    static UInt32 Sum(UInt32 c, Func<Job, double> f) { lock (Gate) { Machine m = Find(c); return m == null ? 0 : (UInt32)Math.Ceiling(m.Jobs.Sum(f)); } }

    public static Byte GetProcessingJobCount(out UInt32 count, UInt32 c) { count = Sum(c, j => 1); return Ok(c); }
    public static Byte GetTotalJobRemainingTime(out UInt32 sec, UInt32 c) { sec = Sum(c, j => j.Remaining); return Ok(c); }
    public static Byte GetTotalJobEstimatedTime(out UInt32 sec, UInt32 c) { sec = Sum(c, j => j.Estimated); return Ok(c); }
    public static Byte GetCurrentJobIndex(out Int32 index, UInt32 c) { index = Sum(c, j => 1) > 0 ? 0 : -1; return Ok(c); }
    public static Byte GetJobElapsedTime(out UInt32 sec, UInt32 c) { lock (Gate) { Machine m = Find(c); sec = m == null ? 0 : (UInt32)m.Elapsed; return Flag(m != null); } }

    public static Byte CancelJob(UInt32 c) => Apply(c, m => { m.Jobs.Clear(); m.Paused = m.Finished = false; return true; });
    public static Byte PauseJob(UInt32 c) => Apply(c, m => { m.Paused = m.Jobs.Count > 0; return m.Paused; });
    public static Byte ResumeJob(UInt32 c) => Apply(c, m => { bool paused = m.Paused; m.Paused = false; return paused; });

    public static Byte DeleteProcessingJob(UInt32 i, UInt32 c)
    {
        return Apply(c, m => { if (i >= m.Jobs.Count) return false; m.Jobs.RemoveAt((int)i); return true; });
    }

    // ---- Tools ----

    /// <summary>While a job runs, the tool in the first stocker that holds one; else 0.</summary>
    public static Byte GetCurrentToolNumber(out UInt32 number, UInt32 c)
    {
        number = Sum(c, j => 1) > 0 ? (UInt32)Enumerable.Range(1, 16).FirstOrDefault(s => Read(c, "Inserted" + s) != 0) : 0;
        return Ok(c);
    }

    public static Byte SetInsertedTool(UInt32 stocker, UInt32 type, UInt32 subIndex, UInt32 c) => Write(c, "Inserted" + stocker, type, subIndex);
    public static Byte GetInsertedTool(UInt32 stocker, out UInt32 type, out UInt32 subIndex, UInt32 c) { Get(c, "Inserted" + stocker + ".1", out subIndex); return Get(c, "Inserted" + stocker, out type); }
    public static Byte SetStockerToolNumber(UInt32 stocker, UInt32 tool, UInt32 c) => Write(c, "StockerTool" + stocker, tool);
    public static Byte GetStockerToolNumber(UInt32 stocker, out UInt32 tool, UInt32 c) => Get(c, "StockerTool" + stocker, out tool);
    public static Byte GetStockerToolPriority(ref UInt32 priority, UInt32 max, UInt32 c) { priority = 0; return Ok(c); }
    public static Byte SetToolName(UInt32 type, char[] name, UInt32 c) => PutText(c, "ToolName" + type, name);
    public static UInt32 GetToolName(UInt32 type, char[] buf, UInt32 max, UInt32 c) => GetText(c, "ToolName" + type, buf, max);

    /// <summary>Keeps the life and the work time of each tool of the type (sameTypeSize of them).</summary>
    public static Byte SetToolWorkTime(UInt32 type, Int32 lifeSec, Int32[] workSec, UInt32 sameTypeSize, UInt32 c)
    {
        return Write(c, "Work" + type, new long[] { lifeSec }.Concat(workSec.Take((int)sameTypeSize).Select(w => (long)w)).ToArray());
    }

    public static Byte GetToolWorkTime(UInt32 type, out Int32 lifeSec, Int32[] workSec, UInt32 sameTypeSize, UInt32 c)
    {
        for (int i = 0; i < sameTypeSize && i < workSec.Length; i++)
            workSec[i] = (Int32)Read(c, "Work" + type + "." + (i + 1));
        return Get(c, "Work" + type, out lifeSec);
    }

    /// <summary>Share of its type's life that a tool's work time reaches to be near the end of it.</summary>
    const double NearLifeShare = 0.9;

    /// <summary>Writes into the caller's typeSize x sameTypeSize bytes a 1 for each tool whose work
    /// time has reached its type's life.</summary>
    public static Byte GetOverToolLifeTime(ref IntPtr p, UInt32 typeSize, UInt32 sameTypeSize, UInt32 c) => ToolLifeReached(p, typeSize, sameTypeSize, c, 1);

    /// <summary>As GetOverToolLifeTime, for the tools whose work time has reached NearLifeShare of
    /// their type's life.</summary>
    public static Byte GetNearToolLifeTime(ref IntPtr p, UInt32 typeSize, UInt32 sameTypeSize, UInt32 c) => ToolLifeReached(p, typeSize, sameTypeSize, c, NearLifeShare);

    static Byte ToolLifeReached(IntPtr p, UInt32 typeSize, UInt32 sameTypeSize, UInt32 c, double share)
    {
        if (p == IntPtr.Zero || Ok(c) == 0)
            return 0;
        byte[] over = new byte[typeSize * sameTypeSize];
        for (int i = 0; i < over.Length; i++)
        {
            long life = Read(c, "Work" + (i / sameTypeSize + 1));
            over[i] = Flag(life > 0 && Read(c, "Work" + (i / sameTypeSize + 1) + "." + (i % sameTypeSize + 1)) >= life * share);
        }
        Marshal.Copy(over, 0, p, over.Length);
        return 1;
    }

    // ---- Settings ----

    public static Byte SetNCCodeDecimalPointSetting(UInt32 type, UInt32 c) => Write(c, "NCCodeDecimalPoint", type);
    public static Byte GetNCCodeDecimalPointSetting(out UInt32 type, UInt32 c) => Get(c, "NCCodeDecimalPoint", out type);
    public static Byte SetMoveOverrideSpeed(UInt32 percent, UInt32 c) => Write(c, "MoveOverride", percent);
    public static Byte GetMoveOverrideSpeed(out UInt32 percent, UInt32 c) => Get(c, "MoveOverride", out percent);
    public static Byte SetSpindleOverrideSpeed(UInt32 percent, UInt32 c) => Write(c, "SpindleOverride", percent);
    public static Byte GetSpindleOverrideSpeed(out UInt32 percent, UInt32 c) => Get(c, "SpindleOverride", out percent);
    public static Byte TurnOnDustCollector(Boolean on, UInt32 c) => Write(c, "DustCollector", on ? 1 : 0);
    public static Byte GetDustCollectorState(out Boolean on, UInt32 c) => Get(c, "DustCollector", out on);
    public static Byte SetPortIDString(char[] id, UInt32 c) => PutText(c, "PortID", id);
    public static UInt32 GetPortIDString(char[] buf, UInt32 max, UInt32 c) => GetText(c, "PortID", buf, max);
    /// <summary>
    /// The serial number and the system report are always empty here (length 0 copied, handle not
    /// even checked), unlike a real machine, which reports its own serial number and report text.
    /// </summary>
    public static UInt32 GetProductSerialNumber(char[] buf, UInt32 max, UInt32 c) => Copy("", buf, max);
    public static UInt32 GetSystemReport(char[] buf, UInt32 max, UInt32 c) => Copy("", buf, max);
    public static Byte SetUserLengthCorrection(Int32 x, Int32 y, Int32 z, UInt32 c) => Write(c, "LengthCorrection", x, y, z);
    public static Byte GetUserLengthCorrection(out Int32 x, out Int32 y, out Int32 z, UInt32 c) { Get(c, "LengthCorrection.1", out y); Get(c, "LengthCorrection.2", out z); return Get(c, "LengthCorrection", out x); }
    public static Byte SetUserOriginCorrection(Int32 x, Int32 y, Int32 z, UInt32 c) => Write(c, "OriginCorrection", x, y, z);
    public static Byte GetUserOriginCorrection(out Int32 x, out Int32 y, out Int32 z, UInt32 c) { Get(c, "OriginCorrection.1", out y); Get(c, "OriginCorrection.2", out z); return Get(c, "OriginCorrection", out x); }
    public static Byte SetUserRotaryBacksideCorrection(Int32 a, UInt32 c) => Write(c, "RotaryBacksideCorrection", a);
    public static Byte GetUserRotaryBacksideCorrection(out Int32 a, UInt32 c) => Get(c, "RotaryBacksideCorrection", out a);

    /// <summary>Seconds the spindle has milled since the last clear.</summary>
    public static Byte GetSpindleUnitWorkTime(out UInt32 sec, UInt32 c) { lock (Gate) { Machine m = Find(c); sec = m == null ? 0 : (UInt32)m.SpindleSeconds; return Flag(m != null); } }
    public static Byte ClearSpindleUnitWorkTime(UInt32 c) => Apply(c, m => { m.SpindleSeconds = 0; return true; });

    // ---- Maintenance sequences ----

    public static Byte GetCurrentSequence(out UInt32 id, out UInt32 state, UInt32 c)
    {
        lock (Gate)
        {
            Machine m = Find(c);
            id = m == null ? 0 : (UInt32)m.Sequence;
            state = m == null ? 0 : (UInt32)m.SequenceState;
            return Flag(m != null);
        }
    }

    public static Byte CancelCurrentSequence(UInt32 c) => Stop(c, SEQUENCE_RESULT.CANCELED);
    public static Byte AbortCurrentSequence(UInt32 c) => Stop(c, SEQUENCE_RESULT.ABORTED);
    public static Byte BeginAutomaticCorrection(UInt32 options, UInt32 c) => Begin(c, SEQUENCE_ID.AUTOMATIC_CORRECTION);
    public static Byte GetAutomaticCorrectionRemainingTime(out UInt32 sec, UInt32 c) { sec = SequenceLeft(c, SEQUENCE_ID.AUTOMATIC_CORRECTION); return Ok(c); }
    public static Byte GetLastAutomaticCorrectionResult(out UInt32 r, UInt32 c) => Last(c, SEQUENCE_ID.AUTOMATIC_CORRECTION, out r);
    public static Byte BeginSpindleRunIn(UInt32 c) => Begin(c, SEQUENCE_ID.SPINDLE_RUN_IN);
    /// <summary>
    /// A spindle run-in is never reported as required in this stub, however long the simulated
    /// spindle has worked; a real machine reports whether it needs one.
    /// </summary>
    public static Byte GetSpindleRunInRequirement(out Boolean required, UInt32 c) { required = false; return Ok(c); }
    public static Byte GetSpindleRunInRemainingTime(out UInt32 sec, UInt32 c) { sec = SequenceLeft(c, SEQUENCE_ID.SPINDLE_RUN_IN); return Ok(c); }
    /// <summary>One step a second while the run-in runs; 0 of 0 otherwise.</summary>
    public static Byte GetSpindleRunInStep(out UInt32 step, out UInt32 max, UInt32 c)
    {
        UInt32 left = SequenceLeft(c, SEQUENCE_ID.SPINDLE_RUN_IN);
        max = left > 0 ? (UInt32)SequenceSeconds : 0;
        step = max - left;
        return Ok(c);
    }
    public static Byte GetLastSpindleRunInResult(out UInt32 r, UInt32 c) => Last(c, SEQUENCE_ID.SPINDLE_RUN_IN, out r);
    public static Byte BeginMoveToSpindleReplacementPosition(UInt32 c) => Begin(c, SEQUENCE_ID.MOVE_TO_SPINDLE_REPLACEMENT_POSITION);
    public static Byte GetLastMoveToSpindleReplacementPositionResult(out UInt32 r, UInt32 c) => Last(c, SEQUENCE_ID.MOVE_TO_SPINDLE_REPLACEMENT_POSITION, out r);
    public static Byte BeginToolChangeTest(UInt32 stockers, UInt32 c) => Begin(c, SEQUENCE_ID.TOOL_CHANGE_TEST);
    public static Byte GetLastToolChangeTestResult(out UInt32 r, UInt32 c) => Last(c, SEQUENCE_ID.TOOL_CHANGE_TEST, out r);
    public static Byte BeginOpenCollet(UInt32 c) => Begin(c, SEQUENCE_ID.OPEN_COLLET);
    public static Byte GetLastOpenColletResult(out UInt32 r, UInt32 c) => Last(c, SEQUENCE_ID.OPEN_COLLET, out r);
    public static Byte BeginCloseCollet(UInt32 c) => Begin(c, SEQUENCE_ID.CLOSE_COLLET);
    public static Byte GetLastCloseColletResult(out UInt32 r, UInt32 c) => Last(c, SEQUENCE_ID.CLOSE_COLLET, out r);
    public static Byte BeginMoveToCleaningPosition(UInt32 position, UInt32 c) => Begin(c, SEQUENCE_ID.MOVE_TO_CLEANING_POSITION);
    public static Byte GetLastMoveToCleaningPositionResult(out UInt32 r, UInt32 c) => Last(c, SEQUENCE_ID.MOVE_TO_CLEANING_POSITION, out r);
    public static Byte BeginEmergencyToolRelease(UInt32 c) => Begin(c, SEQUENCE_ID.EMERGENCY_TOOL_RELEASE);
    /// <summary>
    /// The emergency tool release always reports step 0 here, even while that sequence runs; a real
    /// machine reports the step it has reached.
    /// </summary>
    public static Byte GetEmergencyToolReleaseStep(out UInt32 step, UInt32 c) { step = 0; return Ok(c); }
    public static Byte GetLastEmergencyToolReleaseResult(out UInt32 r, UInt32 c) => Last(c, SEQUENCE_ID.EMERGENCY_TOOL_RELEASE, out r);
    public static Byte BeginMoveToView(UInt32 c) => Begin(c, SEQUENCE_ID.MOVE_TO_VIEWING_POSITION);
    public static Byte GetLastMoveToViewResult(out UInt32 r, UInt32 c) => Last(c, SEQUENCE_ID.MOVE_TO_VIEWING_POSITION, out r);
}
