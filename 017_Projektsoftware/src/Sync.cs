/*
 * Merges measurement data between a PC copy and a stick copy of USBStick. Procedures are copied
 * from the PC to the stick, and data sets and raw data newer than the last sync are appended to
 * the PC's lists. The chosen target receives the merged lists and a new sync time.
 */
using System;
using System.Collections.Generic;
using System.Windows.Forms;
using MIT_SCAN_TX_Lib;

namespace Projektsoftware
{
    class Sync
    {
        public Sync() { }

        /// <summary>
        /// ChangePC picks the object that receives the result, and SyncFromLocal picks whose last
        /// sync time filters new records. The lists on both sides are changed either way.
        /// </summary>
        public USBStick SynchronizeUSBs(USBStick PC, USBStick USB, bool ChangePC, bool SyncFromLocal)
        {
            USBStick ToChange;
            if (ChangePC) ToChange = PC;
            else ToChange = USB;

            DateTime LastSync;
            if (SyncFromLocal) LastSync = PC.GetLastPCSync();
            else LastSync = USB.GetLastPCSync();

            ToChange.SetMeasProcs(SynchronizeMP(PC.GetMeasProcs(), USB.GetMeasProcs()));
            ToChange.SetDataSets(SynchronizeDS(PC.GetDataSets(), USB.GetDataSets(), LastSync));
            ToChange.SetRawDatas(SynchronizeRD(PC.GetRawDatas(), USB.GetRawDatas(), LastSync));
            ToChange.SetLastPCSync(DateTime.Now);
            return ToChange;
        }

        /// <summary>
        /// The PC side always wins: the stick list is emptied and refilled with the PC entries.
        /// </summary>
        public List<T3MeasProc> SynchronizeMP(List<T3MeasProc> PC, List<T3MeasProc> USB)
        {
            USB.Clear();
            for (int i = 0; i < PC.Count; i++) USB.Add(PC[i]);
            return PC;
        }

        public List<T3DataSet> SynchronizeDS(List<T3DataSet> PC, List<T3DataSet> USB, DateTime LastSync)
        {
            int cnt = USB.Count;
            for (int i = 0; i < cnt; i++)
            {
                // Only records measured strictly after LastSync are taken. A record that matches
                // an existing PC entry is skipped.
                if (USB[i].getMeasTime().CompareTo(LastSync) > 0 && !PCContains(PC, USB[i]))
                    PC.Add(USB[i]);
            }
            return PC;
        }

        private bool PCContains(List<T3DataSet> PC, T3DataSet ToProof)
        {
            for (int i = 0; i < PC.Count; i++)
            {
                T3DataSet P = PC[i];
                // Two data sets match only when all ten getters return equal values.
                if (P.getMeasTime().CompareTo(ToProof.getMeasTime()) == 0 &&
                    P.getDepth() == ToProof.getDepth() &&
                    P.getMultMeas() == ToProof.getMultMeas() &&
                    P.getErrorCode() == ToProof.getErrorCode() &&
                    P.getUnit() == ToProof.getUnit() &&
                    P.getLocationID() == ToProof.getLocationID() &&
                    P.getReflID() == ToProof.getReflID() &&
                    P.getLayerByte() == ToProof.getLayerByte() &&
                    P.getAxisByte() == ToProof.getAxisByte() &&
                    P.getGPSAsString() == ToProof.getGPSAsString())
                    return true;
            }
            return false;
        }

        public List<T3RawData> SynchronizeRD(List<T3RawData> PC, List<T3RawData> USB, DateTime LastSync)
        {
            // Raw data has no duplicate check, so a newer record is appended even if the PC list
            // already holds it.
            for (int i = 0; i < USB.Count; i++)
                if (USB[i].getMeasTime().CompareTo(LastSync) > 0)
                    PC.Add(USB[i]);
            return PC;
        }
    }
}
