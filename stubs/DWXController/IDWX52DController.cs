// Stand-in for the milling machines' control library: the DWX-52D model's controller class.
using System;

/// <summary>Controller calls for DWX-52D machines; what all models share is in DWXSimulation.</summary>
public abstract class IDWX52DController : DWXSimulation
{
    const string Model = "DWX-52D";

    public enum GENERIC { TOOL_STOCK_SIZE = 16, TOOL_TYPE_SIZE = 21, SAME_TOOL_TYPE_SIZE = 3, TOOL_NAME_MAX_LENGTH = 21, CLEANING_TOOL_NUMBER = 21, CLEANING_TOOL_STOCKER_NUMBER = 16, SYSTEM_REPORT_MAX_LENGTH = 4096, AUTOMATIC_CORRECTION_NECESSARY_TIME = 540, SPINDLE_RUN_IN_NECESSARY_TIME = 3600 }
    /// <summary>Without disc adapters, the codes from 100 on sit one lower than the other models'.</summary>
    public new enum SEQUENCE_RESULT { NOT_COMPLETED, SUCCESS, UNKNOWN, CANCELED, ABORTED, DISCONNECTED, FATAL_ERROR, SYSTEM_ERROR, COVER_OPEN, CORRECTION_NOT_FOUND = 100, INVALID_VALUE, DETECTION_PIN_UNDETECTED, DETECTION_PIN_ERROR, SCAN_HIT_FIRST, SCAN_RELEASE_FAILURE, SCAN_HIT_FAILURE, BUTTON_PRESSED, USB_COMM_FAILURE }

    public static Int32 EnumMachines() => Count(Model);
    public static UInt32 GetMachineName(Int32 i, char[] buf, UInt32 max) => NameAt(Model, i, buf, max);
    public static Byte IsValidMachineName(char[] name) => Valid(Model, name);
    public static Byte CreateController(char[] name, out UInt32 c) => Create(Model, name, out c);
    public static UInt32 GetFirmwareVersion(char[] buf, UInt32 max, UInt32 c) => Copy("", buf, max);
    public static Byte SetEnableCleaningDiscAdapter(Boolean on, UInt32 c) => Write(c, "CleaningDiscAdapter", on ? 1 : 0);
    public static Byte GetEnableCleaningDiscAdapter(out Boolean on, UInt32 c) => Get(c, "CleaningDiscAdapter", out on);
}
