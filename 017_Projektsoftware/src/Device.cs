/*
 * Holds one measuring device: its serial number, display name, a flag array, an active flag and a
 * list of measurement procedures. It also chooses which of the two names to display.
 */
using System;
using System.Collections.Generic;

using MIT_SCAN_TX_Lib;

namespace Projektsoftware
{
    public class Device
    {
        public string DeviceNo;
        public string FriendlyName;
        public bool[] Refls;
        public bool Activ;
        public List<T3MeasProc> MPs;

        public Device(string DeviceNo, string FriendlyName, bool[] Refls, bool Activ)
        {
            this.DeviceNo = DeviceNo;
            this.FriendlyName = FriendlyName;
            this.Refls = Refls;
            this.Activ = Activ;
        }

        /// <returns>Gibt den FriendlyName zurück, wenn er mit der Seriennummer unterschiedlich ist. Ansonsten returend es die Seriennummer.</returns>
        public string GetRepresentativeName()
        {
            // The names are compared after trimming, so a blank FriendlyName, or one that matches
            // DeviceNo apart from spaces, falls back to DeviceNo. Otherwise the untrimmed
            // FriendlyName is returned. Both names must be non-null, or Trim throws.
            if (FriendlyName.Trim() != DeviceNo.Trim() && FriendlyName.Trim() != "")
                return FriendlyName;
            else
                return DeviceNo;
        }
    }
}
