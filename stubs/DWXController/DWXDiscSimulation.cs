// Stand-in for the milling machines' control library: what its two disc-adapter models
// (DWX-52DC, DWX-52DCi) share beyond DWXSimulation.
using System;
using System.Linq;

/// <summary>Disc adapters and the firmware query by target of the DWX-52DC and DWX-52DCi.</summary>
public abstract class DWXDiscSimulation : DWXSimulation
{
    public static UInt32 GetFirmwareVersion(UInt32 target, char[] buf, UInt32 max, UInt32 c) => Copy("", buf, max);
    public static Byte SetEnableDiscChanger(Boolean on, UInt32 c) => Write(c, "DiscChanger", on ? 1 : 0);
    public static Byte GetEnableDiscChanger(out Boolean on, UInt32 c) => Get(c, "DiscChanger", out on);
    public static Byte GetCurrentDiscAdapterStockerNumber(out UInt32 number, UInt32 c) { number = 0; return Ok(c); }
    public static Byte SetDiscAdapterName(Byte id, char[] name, UInt32 c) => PutText(c, "Adapter" + id, name);
    public static UInt32 GetDiscAdapterName(Byte id, char[] buf, UInt32 max, UInt32 c) => GetText(c, "Adapter" + id, buf, max);

    /// <summary>The ids of the named adapters, in id order, then zeros.</summary>
    public static Byte GetDiscAdapterMagazineStatus(Byte[] ids, UInt32 max, UInt32 c)
    {
        lock (Gate)
        {
            Machine m = Find(c);
            if (m == null)
                return 0;
            Byte[] named = m.Texts.Where(t => t.Key.StartsWith("Adapter") && t.Value != "").Select(t => Byte.Parse(t.Key.Substring(7))).OrderBy(id => id).ToArray();
            for (int i = 0; i < max && i < ids.Length; i++)
                ids[i] = i < named.Length ? named[i] : (Byte)0;
            return 1;
        }
    }

    /// <summary>No adapter job runs on a simulated stocker: every status is 0 (none).</summary>
    public static Byte GetDiscAdapterStockerJobStatus(UInt32[] status, UInt32 max, UInt32 c)
    {
        Array.Clear(status, 0, (int)Math.Min(max, (UInt32)status.Length));
        return Ok(c);
    }

    public static Byte BeginCheckDiscAdapter(ref Byte id, UInt32 c) => Begin(c, SEQUENCE_ID.CHECK_DISC_ADAPTER);
    public static Byte GetLastCheckDiscAdapterResult(out UInt32 r, UInt32 c) => Last(c, SEQUENCE_ID.CHECK_DISC_ADAPTER, out r);
    public static Byte StartEmergencyAdapterRelease(UInt32 c) => Write(c, "AdapterRelease", 1);
    public static Byte AdvanceEmergencyAdapterRelease(UInt32 c) => Read(c, "AdapterRelease") > 0 ? Write(c, "AdapterRelease", Read(c, "AdapterRelease") + 1) : (Byte)0;
}
