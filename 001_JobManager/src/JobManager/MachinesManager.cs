/*
 * Creates and starts one worker thread per machine that the machine library enumerates for each of
 * three machine types, and hands every worker the same blocked-object list. The workers are kept
 * in enumeration order, so an index into GetMachineControllerAt counts first the DWX52D machines,
 * then the DWX52DC ones, then the DWX52DCi ones.
 */
using System.Collections.Generic;

namespace JobManager
{
    /// <summary>
    /// One MachineWorker for each machine that the machine library finds, all over one shared list of
    /// the job folders they have claimed.
    /// </summary>
    public class MachinesManager
    {
        private readonly List<string> m_blockedObjectList = new List<string>();
        private readonly List<MachineWorker> m_machineWorkers = new List<MachineWorker>();

        public MachinesManager()
        {
            foreach (MachineController.MachineTypeEnum machineType in new[] { MachineController.MachineTypeEnum.DWX52D, MachineController.MachineTypeEnum.DWX52DC, MachineController.MachineTypeEnum.DWX52DCi })
            {
                // This controller only enumerates and names the machines; each worker gets a fresh
                // controller of its own.
                MachineController machines = new MachineController(machineType);
                for (int i = 0; i < machines.EnumMachines(); i++)
                {
                    MachineController machineController = new MachineController(machineType);
                    machineController._machineName = machines.GetMachineName(i);
                    MachineWorker machineWorker = new MachineWorker(m_blockedObjectList, machineController);
                    machineWorker.StartThread();
                    m_machineWorkers.Add(machineWorker);
                }
            }
        }

        public int GetMachineWorkerCount() => m_machineWorkers.Count;

        public MachineController GetMachineControllerAt(int index) => m_machineWorkers[index]._machController;

        /// <summary>
        /// With no machines found the list is empty and this does nothing.
        /// </summary>
        public void Destroy()
        {
            foreach (MachineWorker machineWorker in m_machineWorkers)
                machineWorker.Destroy(true);
        }
    }
}
