using System;
using System.Collections.Generic;

namespace Projektsoftware
{
    /// <summary>
    /// Liste mit den bekannten Sensoren
    /// </summary>
    public class MyDeviceList
    {
        /// <summary>
        /// Lookups stop at the first match, so each DeviceNo is expected to appear once. Adding
        /// directly to MyList skips the overwrite check.
        /// </summary>
        public List<Device> MyList;   // Liste mit den bekannten Sensoren

        /// <summary>
        /// Konstruktor
        /// </summary>
        public MyDeviceList()
        {
            MyList = new List<Device>();
        }
        /// <summary>
        /// Sensor der Liste hinzufügen
        /// wenn er existiert, wird überschrieben
        /// </summary>
        /// <param name="DeviceNo"> Device-Nummer </param>
        /// <param name="FriendlyName"> FriendlyName </param>
        /// <param name="Refls"> Rückstrahlvermögen </param>
        /// <param name="Active"> Aktiv-Status </param>
        /// <returns> Position in der Liste beim Überschreiben, sonst -1 </returns>
        public int AddKnownDevice(string DeviceNo, string FriendlyName, Boolean[] Refls, Boolean Active)
        {
            Device KnownDevice = new Device(DeviceNo, FriendlyName, Refls, Active);

            int where = ExistDevice(DeviceNo);
            if (where != -1)
                MyList[where] = KnownDevice;
            else
                MyList.Add(KnownDevice);

            // Returns -1 after an append. The new entry then sits at MyList.Count - 1.
            return where;
        }
        /// <summary>
        /// Station der Liste hinzufügen
        /// wenn sie existiert, wird überschrieben
        /// </summary>
        /// <param name="KnownDevice"> Ein Device </param>
        /// <returns> Position in der Liste beim Überschreiben, sonst -1 </returns>
        public int AddKnownDevice(Device KnownDevice)
        {
            // Matching is by DeviceNo, not by reference, so a different Device object with the
            // same number replaces the stored one.
            int where = IndexOf(KnownDevice);
            if (where != -1)
                MyList[where] = KnownDevice;
            else
                MyList.Add(KnownDevice);

            return where;
        }
        /// <summary>
        /// Gibt die Werte des übergebenen Sensors/Station zurück
        /// </summary>
        /// <param name="DevNo"> Device-Nummer </param>
        /// <returns> Eine Station </returns>
        public Device GetDevice(string DevNo)
        {
            int p = ExistDevice(DevNo);
            if (p != -1)
                return MyList[p];
            return null;
        }
        /// <summary>
        /// Gibt die Werte des übergebenen Sensors/Station zurück
        /// </summary>
        /// <param name="Idx">Position im Array</param>
        /// <returns>Eine Station</returns>
        public Device GetDevice(Int32 Idx)
        {
            // An index outside 0..Count-1 gives null instead of an exception.
            if (Idx >= 0 && Idx < MyList.Count)
                return MyList[Idx];
            return null;
        }
        /// <summary>
        /// Prüft, ob ein Device in dieser Liste bereits existiert
        /// </summary>
        /// <param name="DevNo"> Device-Nummer </param>
        /// <returns> Position oder -1 (nicht vorhanden) </returns>
        public int ExistDevice(string DevNo)
        {
            // String == compares ordinally and case-sensitively, so "a1" and "A1" are different
            // devices.
            for (int i = 0; i < MyList.Count; i++)
                if (MyList[i].DeviceNo == DevNo)
                    return i;
            return -1;
        }
        /// <summary>
        /// Device-Aktiv-Status ändern
        /// </summary>
        /// <param name="DevNo"> Device-Nummer </param>
        /// <param name="InActiv"> Active / Inactive </param>
        /// <returns> false = Nummer nicht vorhanden </returns>
        public Boolean SetKnownDeviceActiveStatus(string DevNo, Boolean InActiv)
        {
            int p = ExistDevice(DevNo);
            if (p != -1)
            {
                // Changes the stored Device in place, so every holder of that reference sees the
                // new flag.
                MyList[p].Activ = InActiv;
                return true;
            }
            return false;
        }
        /// <summary>
        /// Gibt den FriendlyName einer Sensor-Nummer zurück
        /// </summary>
        /// <param name="DevNo"> Sensor-Nummer </param>
        /// <returns> FriendlyName </returns>
        public string GetFriendlyName(string DevNo)
        {
            int p = ExistDevice(DevNo);
            if (p != -1)
                return MyList[p].FriendlyName;
            else
                return null;
        }
        /// <summary>
        /// Gibt die Sensor-Nummer des ersten gefundenen Sensors mit dem Anzeigenamen und dem Aktiv-Status zurück
        /// </summary>
        /// <param name="RepresentativeName"> Anzeigename </param>
        /// <param name="IsActiv"> Aktiv-Status </param>
        /// <returns> Sensor-Nummer, oder null wenn nicht vorhanden </returns>
        public string GetDeviceNo(string RepresentativeName, Boolean IsActiv)
        {
            // Both names are trimmed, so "Pump " matches "Pump". Only the first device matching
            // both name and active flag is returned. RepresentativeName must not be null, because
            // Trim is called on it.
            for (int i = 0; i < MyList.Count; i++)
                if ((MyList[i].GetRepresentativeName().Trim() == RepresentativeName.Trim()) && (MyList[i].Activ == IsActiv))
                        return MyList[i].DeviceNo;
            return null;
        }
        /// <summary>
        /// Prüft, ob ein Device in dieser Liste bereits existiert
        /// </summary>
        /// <param name="InDevice"> Ein Device </param>
        /// <returns> true = ja, false = nein </returns>
        public Boolean Contains(Device InDevice)
        {
            // InDevice must not be null. Only DeviceNo is compared.
            for (int i = 0; i < MyList.Count; i++)
                if (MyList[i].DeviceNo == InDevice.DeviceNo)
                    return true;
            return false;
        }
        /// <summary>
        /// Liefert den Index des übergebenen Devices, oder -1 wenn dieses nicht existiert
        /// </summary>
        /// <param name="InDevice"> Ein Device </param>
        /// <returns> Index oder -1 </returns>
        public int IndexOf(Device InDevice)
        {
            for (int i = 0; i < MyList.Count; i++)
                if (MyList[i].DeviceNo == InDevice.DeviceNo)
                    return i;
            return -1;
        }
    }
}
