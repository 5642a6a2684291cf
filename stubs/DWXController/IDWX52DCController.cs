// Stand-in for the milling machines' control library: the DWX-52DC model's controller class.
using System;

/// <summary>Controller calls for DWX-52DC machines; shared ones are in DWXSimulation and DWXDiscSimulation.</summary>
public abstract class IDWX52DCController : DWXDiscSimulation
{
    const string Model = "DWX-52DC";

    public enum GENERIC { TOOL_STOCK_SIZE = 16, TOOL_TYPE_SIZE = 21, SAME_TOOL_TYPE_SIZE = 3, TOOL_NAME_MAX_LENGTH = 21, JOB_NAME_MAX_LENGTH = 32, CLEANING_TOOL_NUMBER = 21, CLEANING_TOOL_STOCKER_NUMBER = 16, DISC_ADAPTER_STOCK_SIZE = 6, DISC_ADAPTER_NAME_MAX_LENGTH = 21, SYSTEM_REPORT_MAX_LENGTH = 16384 }
    public enum ADAPTER_JOB_STATUS { NONE, RUNNING, CANCELING, MISS_ADAPTER }

    /// <summary>
    /// This stub counts the DWX-52DC names listed in the DWX_MACHINES environment variable, not the
    /// machines actually connected as a real controller library does.
    /// </summary>
    public static Int32 EnumMachines() => Count(Model);
    public static UInt32 GetMachineName(Int32 i, char[] buf, UInt32 max) => NameAt(Model, i, buf, max);
    public static Byte CreateController(char[] name, out UInt32 c) => Create(Model, name, out c);
    public static Byte SetEnableDataBuffering(Boolean on, UInt32 c) => Write(c, "DataBuffering", on ? 1 : 0);
    public static Byte GetEnableDataBuffering(out UInt32 state, UInt32 c) => Get(c, "DataBuffering", out state);
    public static Byte GetDataBufferingState(out Boolean buffering, UInt32 c) => Get(c, "DataBuffering", out buffering);
    public static Byte GetEmergencyAdapterReleaseState(out UInt32 state, UInt32 c) => Get(c, "AdapterRelease", out state);
}
