/*
 * Drives the program's shared machineController for the DWX-52DC-1 named in DWX_MACHINES: it loads
 * defaults, creates the controller and checks for a ready status. Slots are filled with
 * SetInsertedTool(slot, tool number, rank) and SetStockerToolNumber, while names and work times
 * are set per tool number. The read-back walks every stocker slot, skips those with tool number 0,
 * and joins each slot's tool number, name, material, life and rank work time.
 */
using System;
using System.Linq;
using System.Windows.Forms;
using Xunit;

namespace ToolAdministrator.Tests
{
    /// <summary>
    /// A tool set written to a simulated DWX-52DC through the program's machineController, as
    /// "Update machine" writes it, and read back slot by slot as the start-up reads it.
    /// </summary>
    public class MachineTests
    {
        [Fact]
        public void ToolSetWrittenToTheMachineReadsBack()
        {
            Environment.SetEnvironmentVariable("DWX_MACHINES", "DWX-52DC-1");
            machineController machine = UtilityFunctions.m_machineController;
            machine._machineName = "DWX-52DC-1";
            Assert.True(machine.LoadDefault());
            Assert.True(machine.CreateController(""));
            Assert.Equal(machine.getSimpleStatusEnum(machineController.machineSimpleStatusEnum.SIMPLESTATUS_READY), (int)machine.GetSimpleStatus());

            MachineDialogInfo_Progress progress = new MachineDialogInfo_Progress();
            progress.Show();
            progress.SetProgressBarRange(2);
            progress.SetProgressBarValue(1);
            // A twin group in slots 1 and 7 under tool number 1, a single tool in slot 2, slot 3 cleared.
            machine.SetInsertedTool(3, 0, 0);
            machine.SetStockerToolNumber(1, 1);
            machine.SetInsertedTool(1, 1, 1);
            machine.SetStockerToolNumber(7, 1);
            machine.SetInsertedTool(7, 1, 2);
            machine.SetToolName(1, "Drill-" + UtilityFunctions.GetMaterialsInitialsFromAlias(UtilityFunctions.aliasFunction.Zirconium));
            // There is one life per tool number and one work time per rank: rank 1 in slot 1 reads
            // 100, and rank 2 in slot 7 reads 40.
            machine.SetToolWorkTime(1, 36000, new[] { 100, 40, 0 });
            progress.SetProgressBarValue(3);
            machine.SetStockerToolNumber(2, 2);
            // Slot 2 holds tool number 3, so it reads back the name and time set on tool number 3.
            machine.SetInsertedTool(2, 3, 1);
            machine.SetToolName(3, "Mill-pmma");
            machine.SetToolWorkTime(3, 7200, new[] { 50, 0, 0 });
            progress.SetProgressBarValue(4);
            progress.Close();

            var slots = Enumerable.Range(1, machine.getGenericEnum(machineController.machineGenericEnum.TOOL_STOCK_SIZE)).Select(slot =>
            {
                uint toolNumber = 0, rank = 0, stockerToolNumber = 0;
                int life = 0;
                int[] work = new int[3];
                machine.GetInsertedTool((uint)slot, ref toolNumber, ref rank);
                if (toolNumber == 0) return null;
                machine.GetStockerToolNumber((uint)slot, ref stockerToolNumber);
                machine.GetToolWorkTime(toolNumber, ref life, work, 3);
                string name = UtilityFunctions.GetToolNameByGivenStockerPosition((uint)slot);
                // The name is split at its last '-': "Mill-pmma" gives Mill and the initials pmma,
                // which map back to Pmma.
                string material = UtilityFunctions.GetMaterialAliasNameFromInitials(name.Substring(name.LastIndexOf('-') + 1));
                // rank is 1-based, so work[rank - 1] picks that rank's entry.
                return $"{slot} {stockerToolNumber} {name.Substring(0, name.LastIndexOf('-'))} {material} {life} {work[rank - 1]}";
            }).Where(s => s != null);

            // The results come in slot order, so slot 7 comes last.
            Assert.Equal(new[] { "1 1 Drill Zirconium 36000 100", "2 2 Mill Pmma 7200 50", "7 1 Drill Zirconium 36000 40" }, slots);
        }
    }
}
