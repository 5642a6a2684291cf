// Stand-in for the milling machines' control library: the DWX-52DCi model's controller class.
using System;

/// <summary>Controller calls for DWX-52DCi machines; shared ones are in DWXSimulation and DWXDiscSimulation.</summary>
public abstract class IDWX52DCiController : DWXDiscSimulation
{
    const string Model = "DWX-52DCi";

    public enum GENERIC { TOOL_STOCK_SIZE = 16, TOOL_TYPE_SIZE = 21, SAME_TOOL_TYPE_SIZE = 3, TOOL_NAME_MAX_LENGTH = 21, CLEANING_TOOL_NUMBER = 21, CLEANING_TOOL_STOCKER_NUMBER = 16, DISC_ADAPTER_STOCK_SIZE = 6, DISC_ADAPTER_NAME_MAX_LENGTH = 21, SYSTEM_REPORT_MAX_LENGTH = 16384, AUTOMATIC_CORRECTION_NECESSARY_TIME = 900, SPINDLE_RUN_IN_NECESSARY_TIME = 3600 }

    public static Int32 EnumMachines() => Count(Model);
    public static UInt32 GetMachineName(Int32 i, char[] buf, UInt32 max) => NameAt(Model, i, buf, max);
    public static Byte IsValidMachineName(char[] name) => Valid(Model, name);
    public static Byte CreateController(char[] name, out UInt32 c) => Create(Model, name, out c);
    public static Byte SetEnableCleaningDiscAdapter(Boolean on, UInt32 c) => Write(c, "CleaningDiscAdapter", on ? 1 : 0);
    public static Byte GetEnableCleaningDiscAdapter(out Boolean on, UInt32 c) => Get(c, "CleaningDiscAdapter", out on);
}
