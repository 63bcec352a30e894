/*
 * Enumerates every instance of the WMI Win32_NetworkAdapter class on the local machine and copies
 * each into a Win32_NetworkAdapter object whose public fields carry the WMI property names.
 * GetWin32NetworkAdapters drives the whole path with one WMI query and one new object per
 * instance. Null properties are replaced by defaults, and each object is appended to a fresh
 * Win32_NetworkAdapter_Collection in enumeration order. The collection wraps a List behind
 * ICollection and adds a get-only indexer. No state survives between calls, so results reflect WMI
 * at the moment of the call, and ToString turns one adapter into labelled CRLF-separated lines.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Management;

namespace Veltalix.Hardware
{
    /// <summary>
    /// Holds no instance state; it groups the static query with the adapter type and its
    /// collection.
    /// </summary>
    public class NetworkAdapter
    {
        #region Win32

        /// <summary>
        /// 获取网卡
        /// </summary>
        public static Win32_NetworkAdapter_Collection GetWin32NetworkAdapters()
        {
            // Allocated up front so that a machine with no adapters yields an empty collection
            // rather than null.
            Win32_NetworkAdapter_Collection Win32NetworkAdapters = new Win32_NetworkAdapter_Collection();

            // Uses only the class name, so the default WMI scope of the local machine is searched.
            ManagementClass mc = new ManagementClass("Win32_NetworkAdapter");
            ManagementObjectCollection moc = mc.GetInstances();

            // No filter is applied, so every instance WMI returns is kept; callers that want a
            // subset must filter the result themselves, for example on PhysicalAdapter or
            // NetEnabled.
            foreach (ManagementObject mo in moc)
            {
                Win32_NetworkAdapter Win32NetworkAdapter = new Win32_NetworkAdapter();
                // Each assignment checks the raw value for null and otherwise unboxes it to the
                // field's declared type. Unboxing needs the exact boxed type, so changing a
                // field's type requires changing its cast on the matching line too, or the
                // assignment throws InvalidCastException.
                Win32NetworkAdapter.AdapterType = mo.Properties["AdapterType"].Value != null ? (string)mo.Properties["AdapterType"].Value : "";
                Win32NetworkAdapter.AdapterTypeId = mo.Properties["AdapterTypeId"].Value != null ? (UInt16)mo.Properties["AdapterTypeId"].Value : (UInt16)0;
                Win32NetworkAdapter.AutoSense = mo.Properties["AutoSense"].Value != null ? (bool)mo.Properties["AutoSense"].Value : false;
                Win32NetworkAdapter.Availability = mo.Properties["Availability"].Value != null ? (UInt16)mo.Properties["Availability"].Value : (UInt16)0;
                Win32NetworkAdapter.Caption = mo.Properties["Caption"].Value != null ? (string)mo.Properties["Caption"].Value : "";
                Win32NetworkAdapter.ConfigManagerErrorCode = mo.Properties["ConfigManagerErrorCode"].Value != null ? (UInt32)mo.Properties["ConfigManagerErrorCode"].Value : 0;
                Win32NetworkAdapter.ConfigManagerUserConfig = mo.Properties["ConfigManagerUserConfig"].Value != null ? (bool)mo.Properties["ConfigManagerUserConfig"].Value : false;
                Win32NetworkAdapter.CreationClassName = mo.Properties["CreationClassName"].Value != null ? (string)mo.Properties["CreationClassName"].Value : "";
                Win32NetworkAdapter.Description = mo.Properties["Description"].Value != null ? (string)mo.Properties["Description"].Value : "";
                Win32NetworkAdapter.DeviceID = mo.Properties["DeviceID"].Value != null ? (string)mo.Properties["DeviceID"].Value : "";
                Win32NetworkAdapter.ErrorCleared = mo.Properties["ErrorCleared"].Value != null ? (bool)mo.Properties["ErrorCleared"].Value : false;
                Win32NetworkAdapter.ErrorDescription = mo.Properties["ErrorDescription"].Value != null ? (string)mo.Properties["ErrorDescription"].Value : "";
                Win32NetworkAdapter.GUID = mo.Properties["GUID"].Value != null ? (string)mo.Properties["GUID"].Value : "";
                // Index and InterfaceIndex both default to 0 when absent, so a 0 alone does not
                // prove that WMI reported that index.
                Win32NetworkAdapter.Index = mo.Properties["Index"].Value != null ? (UInt32)mo.Properties["Index"].Value : 0;
                // The WMI datetime string is converted with ManagementDateTimeConverter; a null
                // value stores a fixed default date parsed with the current culture, so the field
                // is never left unset.
                Win32NetworkAdapter.InstallDate = mo.Properties["InstallDate"].Value != null ? ManagementDateTimeConverter.ToDateTime((string)mo.Properties["InstallDate"].Value) : DateTime.Parse("1990-01-01");
                Win32NetworkAdapter.Installed = mo.Properties["Installed"].Value != null ? (bool)mo.Properties["Installed"].Value : false;
                Win32NetworkAdapter.InterfaceIndex = mo.Properties["InterfaceIndex"].Value != null ? (UInt32)mo.Properties["InterfaceIndex"].Value : 0;
                Win32NetworkAdapter.LastErrorCode = mo.Properties["LastErrorCode"].Value != null ? (UInt32)mo.Properties["LastErrorCode"].Value : 0;
                // An adapter without a MAC address gets an empty string, so test for an empty
                // string, not null, to find such adapters.
                Win32NetworkAdapter.MACAddress = mo.Properties["MACAddress"].Value != null ? (string)mo.Properties["MACAddress"].Value : "";
                Win32NetworkAdapter.Manufacturer = mo.Properties["Manufacturer"].Value != null ? (string)mo.Properties["Manufacturer"].Value : "";
                Win32NetworkAdapter.MaxNumberControlled = mo.Properties["MaxNumberControlled"].Value != null ? (UInt32)mo.Properties["MaxNumberControlled"].Value : 0;
                // MaxSpeed and Speed are unboxed as UInt64 and default to 0, so 0 covers both an
                // unreported speed and a reported zero.
                Win32NetworkAdapter.MaxSpeed = mo.Properties["MaxSpeed"].Value != null ? (UInt64)mo.Properties["MaxSpeed"].Value : 0;
                Win32NetworkAdapter.Name = mo.Properties["Name"].Value != null ? (string)mo.Properties["Name"].Value : "";
                Win32NetworkAdapter.NetConnectionID = mo.Properties["NetConnectionID"].Value != null ? (string)mo.Properties["NetConnectionID"].Value : "";
                Win32NetworkAdapter.NetConnectionStatus = mo.Properties["NetConnectionStatus"].Value != null ? (UInt16)mo.Properties["NetConnectionStatus"].Value : (UInt16)0;
                Win32NetworkAdapter.NetEnabled = mo.Properties["NetEnabled"].Value != null ? (bool)mo.Properties["NetEnabled"].Value : false;
                // A missing address list becomes an empty array, which keeps the
                // NetworkAddresses.Length read in ToString from failing for objects built here.
                Win32NetworkAdapter.NetworkAddresses = mo.Properties["NetworkAddresses"].Value != null ? (string[])mo.Properties["NetworkAddresses"].Value : new string[] { };
                Win32NetworkAdapter.PermanentAddress = mo.Properties["PermanentAddress"].Value != null ? (string)mo.Properties["PermanentAddress"].Value : "";
                Win32NetworkAdapter.PhysicalAdapter = mo.Properties["PhysicalAdapter"].Value != null ? (bool)mo.Properties["PhysicalAdapter"].Value : false;
                Win32NetworkAdapter.PNPDeviceID = mo.Properties["PNPDeviceID"].Value != null ? (string)mo.Properties["PNPDeviceID"].Value : "";
                Win32NetworkAdapter.PowerManagementCapabilities = mo.Properties["PowerManagementCapabilities"].Value != null ? (UInt16[])mo.Properties["PowerManagementCapabilities"].Value : new UInt16[] { };
                Win32NetworkAdapter.PowerManagementSupported = mo.Properties["PowerManagementSupported"].Value != null ? (bool)mo.Properties["PowerManagementSupported"].Value : false;
                Win32NetworkAdapter.ProductName = mo.Properties["ProductName"].Value != null ? (string)mo.Properties["ProductName"].Value : "";
                Win32NetworkAdapter.ServiceName = mo.Properties["ServiceName"].Value != null ? (string)mo.Properties["ServiceName"].Value : "";
                Win32NetworkAdapter.Speed = mo.Properties["Speed"].Value != null ? (UInt64)mo.Properties["Speed"].Value : 0;
                Win32NetworkAdapter.Status = mo.Properties["Status"].Value != null ? (string)mo.Properties["Status"].Value : "";
                Win32NetworkAdapter.StatusInfo = mo.Properties["StatusInfo"].Value != null ? (UInt16)mo.Properties["StatusInfo"].Value : (UInt16)0;
                Win32NetworkAdapter.SystemCreationClassName = mo.Properties["SystemCreationClassName"].Value != null ? (string)mo.Properties["SystemCreationClassName"].Value : "";
                Win32NetworkAdapter.SystemName = mo.Properties["SystemName"].Value != null ? (string)mo.Properties["SystemName"].Value : "";
                // Unlike InstallDate, this is stored as the raw string WMI returns, with no
                // conversion to DateTime; an absent value becomes an empty string.
                Win32NetworkAdapter.TimeOfLastReset = mo.Properties["TimeOfLastReset"].Value != null ? (string)mo.Properties["TimeOfLastReset"].Value : "";
                Win32NetworkAdapters.Add(Win32NetworkAdapter);
            }

            // The returned collection is referenced by nothing else, so the caller may modify it
            // freely.
            return Win32NetworkAdapters;
        }



        /// <summary>
        /// Win32_NetworkAdapter(网卡)
        /// </summary>
        public class Win32_NetworkAdapter
        {
            /// <summary>
            /// Fields keep the WMI property names, and when filled by GetWin32NetworkAdapters none
            /// of the strings or arrays is null.
            /// </summary>
            public string AdapterType;
            public UInt16 AdapterTypeId;
            public bool AutoSense;
            public UInt16 Availability;
            public string Caption;
            public UInt32 ConfigManagerErrorCode;
            public bool ConfigManagerUserConfig;
            public string CreationClassName;
            public string Description;
            public string DeviceID;
            public bool ErrorCleared;
            public string ErrorDescription;
            public string GUID;
            public UInt32 Index;
            /// <summary>
            /// The only DateTime field; it holds either the converted install date or the fixed
            /// default date.
            /// </summary>
            public DateTime InstallDate;
            public bool Installed;
            public UInt32 InterfaceIndex;
            public UInt32 LastErrorCode;
            public string MACAddress;
            public string Manufacturer;
            public UInt32 MaxNumberControlled;
            public UInt64 MaxSpeed;
            public string Name;
            public string NetConnectionID;
            public UInt16 NetConnectionStatus;
            public bool NetEnabled;
            /// <summary>
            /// Can hold several entries per adapter, but ToString reports only how many there are.
            /// </summary>
            public string[] NetworkAddresses;
            public string PermanentAddress;
            public bool PhysicalAdapter;
            public string PNPDeviceID;
            public UInt16[] PowerManagementCapabilities;
            public bool PowerManagementSupported;
            public string ProductName;
            public string ServiceName;
            public UInt64 Speed;
            public string Status;
            public UInt16 StatusInfo;
            public string SystemCreationClassName;
            public string SystemName;
            /// <summary>
            /// Kept as text rather than DateTime, so any parsing into a date is left to the caller.
            /// </summary>
            public string TimeOfLastReset;

            /// <summary>
            /// Concatenates one "Name:value" line per field in declaration order, each ended by
            /// CRLF; numbers and bools use their default text, and InstallDate follows the current
            /// culture.
            /// </summary>
            public override string ToString()
            {
                string str = "";

                str = str + "AdapterType:" + AdapterType + "\r\n";
                str = str + "AdapterTypeId:" + AdapterTypeId + "\r\n";
                str = str + "AutoSense:" + AutoSense + "\r\n";
                str = str + "Availability:" + Availability + "\r\n";
                str = str + "Caption:" + Caption + "\r\n";
                str = str + "ConfigManagerErrorCode:" + ConfigManagerErrorCode + "\r\n";
                str = str + "ConfigManagerUserConfig:" + ConfigManagerUserConfig + "\r\n";
                str = str + "CreationClassName:" + CreationClassName + "\r\n";
                str = str + "Description:" + Description + "\r\n";
                str = str + "DeviceID:" + DeviceID + "\r\n";
                str = str + "ErrorCleared:" + ErrorCleared + "\r\n";
                str = str + "ErrorDescription:" + ErrorDescription + "\r\n";
                str = str + "GUID:" + GUID + "\r\n";
                str = str + "Index:" + Index + "\r\n";
                str = str + "InstallDate:" + InstallDate + "\r\n";
                str = str + "Installed:" + Installed + "\r\n";
                str = str + "InterfaceIndex:" + InterfaceIndex + "\r\n";
                str = str + "LastErrorCode:" + LastErrorCode + "\r\n";
                str = str + "MACAddress:" + MACAddress + "\r\n";
                str = str + "Manufacturer:" + Manufacturer + "\r\n";
                str = str + "MaxNumberControlled:" + MaxNumberControlled + "\r\n";
                str = str + "MaxSpeed:" + MaxSpeed + "\r\n";
                str = str + "Name:" + Name + "\r\n";
                str = str + "NetConnectionID:" + NetConnectionID + "\r\n";
                str = str + "NetConnectionStatus:" + NetConnectionStatus + "\r\n";
                str = str + "NetEnabled:" + NetEnabled + "\r\n";
                // Arrays are printed by Length only: an adapter with two network addresses shows
                // NetworkAddresses[]:2. Both arrays must be non-null here, which
                // GetWin32NetworkAdapters ensures.
                str = str + "NetworkAddresses[]:" + NetworkAddresses.Length + "\r\n";
                str = str + "PermanentAddress:" + PermanentAddress + "\r\n";
                str = str + "PhysicalAdapter:" + PhysicalAdapter + "\r\n";
                str = str + "PNPDeviceID:" + PNPDeviceID + "\r\n";
                str = str + "PowerManagementCapabilities[]:" + PowerManagementCapabilities.Length + "\r\n";
                str = str + "PowerManagementSupported:" + PowerManagementSupported + "\r\n";
                str = str + "ProductName:" + ProductName + "\r\n";
                str = str + "ServiceName:" + ServiceName + "\r\n";
                str = str + "Speed:" + Speed + "\r\n";
                str = str + "Status:" + Status + "\r\n";
                str = str + "StatusInfo:" + StatusInfo + "\r\n";
                str = str + "SystemCreationClassName:" + SystemCreationClassName + "\r\n";
                str = str + "SystemName:" + SystemName + "\r\n";
                str = str + "TimeOfLastReset:" + TimeOfLastReset + "\r\n";


                return str;
            }
        }


        /// <summary>
        /// Win32_NetworkAdapter_Collection(网卡 集合)
        /// </summary>
        public class Win32_NetworkAdapter_Collection : ICollection<Win32_NetworkAdapter>
        {
            /// <summary>
            /// Set only by the constructor and never replaced, so every member can use it without a
            /// null check.
            /// </summary>
            private List<Win32_NetworkAdapter> _Item = null;

            /// <summary>
            /// Get-only indexer passed straight to the List; an index outside 0 to Count-1 throws
            /// ArgumentOutOfRangeException.
            /// </summary>
            public Win32_NetworkAdapter this[int index]
            {
                get
                {
                    return _Item[index];
                }
            }

            public Win32_NetworkAdapter_Collection()
            {
                _Item = new List<Win32_NetworkAdapter>();
            }

            public void Add(Win32_NetworkAdapter item)
            {
                _Item.Add(item);
            }

            public void Clear()
            {
                _Item.Clear();
            }

            /// <summary>
            /// Win32_NetworkAdapter does not override Equals, so matching is by reference: a second
            /// object built from the same WMI instance is not found.
            /// </summary>
            public bool Contains(Win32_NetworkAdapter item)
            {
                return _Item.Contains(item);
            }

            /// <summary>
            /// Copies in list order starting at arrayIndex, with the List's own checks: a null
            /// array, or too little room after arrayIndex, throws.
            /// </summary>
            public void CopyTo(Win32_NetworkAdapter[] array, int arrayIndex)
            {
                _Item.CopyTo(array, arrayIndex);
            }

            public int Count
            {
                get { return _Item.Count; }
            }

            /// <summary>
            /// Always false, matching the mutating Add, Remove and Clear.
            /// </summary>
            public bool IsReadOnly
            {
                get { return false; }
            }

            /// <summary>
            /// Removes only the first reference-equal entry and returns false when none matches,
            /// leaving the list unchanged.
            /// </summary>
            public bool Remove(Win32_NetworkAdapter item)
            {
                return _Item.Remove(item);
            }

            /// <summary>
            /// Hands out the list's own enumerator, so modifying the collection inside a foreach
            /// over it throws InvalidOperationException.
            /// </summary>
            public IEnumerator<Win32_NetworkAdapter> GetEnumerator()
            {
                return _Item.GetEnumerator();
            }

            System.Collections.IEnumerator System.Collections.IEnumerable.GetEnumerator()
            {
                return _Item.GetEnumerator();
            }
        }
        #endregion
    }
}
