/*
 * Queries WMI for every Win32_SoundDevice instance and copies each one into a field-only object,
 * collected in a List-backed collection. GetWin32SoundDevices drives it, mapping each property
 * with a null-to-default rule. Missing numbers become 0, strings become "", booleans become false,
 * the date becomes a fixed parsed date, and the capability array becomes empty. Each call runs a
 * new query and shares nothing with earlier results.
 */
using System;
using System.Collections.Generic;
using System.Management;

namespace Veltalix.Hardware
{
    /// <summary>
    /// Holds no state of its own, only the static query method and its two nested types.
    /// </summary>
    public class SoundDevice
    {
        /// <summary>
        /// Returns a new collection per call, in the order WMI enumerates the instances; WMI
        /// failures and cast errors are not caught here.
        /// </summary>
        public static Win32_SoundDevice_Collection GetWin32SoundDevices()
        {
            Win32_SoundDevice_Collection soundDevices = new Win32_SoundDevice_Collection();

            // With no scope given, the query targets root\cimv2 on the local machine.
            ManagementClass mgmtClass = new ManagementClass("Win32_SoundDevice");

            ManagementObjectCollection mgmtObjectCollection = mgmtClass.GetInstances();

            foreach (ManagementObject mgmtObject in mgmtObjectCollection)
            {
                Win32_SoundDevice iWin32_SoundDevice = new Win32_SoundDevice();

                // Each value is unboxed with a cast that must match its boxed WMI type exactly;
                // only null triggers the default, and a type mismatch throws InvalidCastException.
                iWin32_SoundDevice.Availability = mgmtObject.Properties["Availability"].Value != null ? (ushort)mgmtObject.Properties["Availability"].Value : (ushort)0;
                iWin32_SoundDevice.Caption = mgmtObject.Properties["Caption"].Value != null ? (string)mgmtObject.Properties["Caption"].Value : "";
                iWin32_SoundDevice.ConfigManagerErrorCode = (uint)(mgmtObject.Properties["ConfigManagerErrorCode"].Value != null ? (uint)mgmtObject.Properties["ConfigManagerErrorCode"].Value : 0);
                iWin32_SoundDevice.ConfigManagerUserConfig = mgmtObject.Properties["ConfigManagerUserConfig"].Value != null ? (bool)mgmtObject.Properties["ConfigManagerUserConfig"].Value : false;
                iWin32_SoundDevice.CreationClassName = mgmtObject.Properties["CreationClassName"].Value != null ? (string)mgmtObject.Properties["CreationClassName"].Value : "";
                iWin32_SoundDevice.Description = mgmtObject.Properties["Description"].Value != null ? (string)mgmtObject.Properties["Description"].Value : "";
                iWin32_SoundDevice.DeviceID = mgmtObject.Properties["DeviceID"].Value != null ? (string)mgmtObject.Properties["DeviceID"].Value : "";
                iWin32_SoundDevice.DMABufferSize = mgmtObject.Properties["DMABufferSize"].Value != null ? (ushort)mgmtObject.Properties["DMABufferSize"].Value : (ushort)0;
                iWin32_SoundDevice.ErrorCleared = mgmtObject.Properties["ErrorCleared"].Value != null ? (bool)mgmtObject.Properties["ErrorCleared"].Value : false;
                iWin32_SoundDevice.ErrorDescription = mgmtObject.Properties["ErrorDescription"].Value != null ? (string)mgmtObject.Properties["ErrorDescription"].Value : "";
                // A present value is parsed from DMTF format into a local DateTime by
                // ManagementDateTimeConverter. An absent one uses the date parsed from the literal
                // under the current culture.
                iWin32_SoundDevice.InstallDate = mgmtObject.Properties["InstallDate"].Value != null ? ManagementDateTimeConverter.ToDateTime((string)mgmtObject.Properties["InstallDate"].Value) : DateTime.Parse("1990-01-01");
                iWin32_SoundDevice.LastErrorCode = (uint)(mgmtObject.Properties["LastErrorCode"].Value != null ? (uint)mgmtObject.Properties["LastErrorCode"].Value : 0);
                iWin32_SoundDevice.Manufacturer = mgmtObject.Properties["Manufacturer"].Value != null ? (string)mgmtObject.Properties["Manufacturer"].Value : "";
                iWin32_SoundDevice.MPU401Address = (uint)(mgmtObject.Properties["MPU401Address"].Value != null ? (uint)mgmtObject.Properties["MPU401Address"].Value : 0);
                iWin32_SoundDevice.Name = mgmtObject.Properties["Name"].Value != null ? (string)mgmtObject.Properties["Name"].Value : "";
                iWin32_SoundDevice.PNPDeviceID = mgmtObject.Properties["PNPDeviceID"].Value != null ? (string)mgmtObject.Properties["PNPDeviceID"].Value : "";
                // A missing value becomes an empty array, so ToString prints a length of 0 here,
                // whereas the processor mapper prints 1.
                iWin32_SoundDevice.PowerManagementCapabilities = mgmtObject.Properties["PowerManagementCapabilities"].Value != null ? (ushort[])mgmtObject.Properties["PowerManagementCapabilities"].Value : new ushort[0];
                iWin32_SoundDevice.PowerManagementSupported = mgmtObject.Properties["PowerManagementSupported"].Value != null ? (bool)mgmtObject.Properties["PowerManagementSupported"].Value : false;
                iWin32_SoundDevice.ProductName = mgmtObject.Properties["ProductName"].Value != null ? (string)mgmtObject.Properties["ProductName"].Value : "";
                iWin32_SoundDevice.Status = mgmtObject.Properties["Status"].Value != null ? (string)mgmtObject.Properties["Status"].Value : "";
                iWin32_SoundDevice.StatusInfo = mgmtObject.Properties["StatusInfo"].Value != null ? (ushort)mgmtObject.Properties["StatusInfo"].Value : (ushort)0;
                iWin32_SoundDevice.SystemCreationClassName = mgmtObject.Properties["SystemCreationClassName"].Value != null ? (string)mgmtObject.Properties["SystemCreationClassName"].Value : "";
                iWin32_SoundDevice.SystemName = mgmtObject.Properties["SystemName"].Value != null ? (string)mgmtObject.Properties["SystemName"].Value : "";
                // Every instance is added, so two devices with the same DeviceID both appear.
                soundDevices.Add(iWin32_SoundDevice);
            }

            // The collection is empty rather than null when no sound devices are found.
            return soundDevices;
        }

        /// <summary>
        /// A mutable record whose fields match the WMI property names and carry no validation.
        /// Strings stay non-null only when GetWin32SoundDevices fills them.
        /// </summary>
        public class Win32_SoundDevice
        {
            public ushort Availability;
            public string Caption;
            public uint ConfigManagerErrorCode;
            public bool ConfigManagerUserConfig;
            public string CreationClassName;
            public string Description;
            public string DeviceID;
            public ushort DMABufferSize;
            public bool ErrorCleared;
            public string ErrorDescription;
            public DateTime InstallDate;
            public uint LastErrorCode;
            public string Manufacturer;
            public uint MPU401Address;
            public string Name;
            public string PNPDeviceID;
            /// <summary>
            /// Must be non-null before ToString runs; an instance built directly leaves it null.
            /// </summary>
            public ushort[] PowerManagementCapabilities;
            public bool PowerManagementSupported;
            public string ProductName;
            public string Status;
            public ushort StatusInfo;
            public string SystemCreationClassName;
            public string SystemName;

            /// <summary>
            /// Writes one "Name:value" line per field, in declaration order, each line ended with
            /// CRLF, the last one included. Values use current-culture formatting, and for the
            /// array only its length is printed.
            /// </summary>
            public override string ToString()
            {
                string iString = "";
                iString += "Availability:" + Availability + "\r\n";
                iString += "Caption:" + Caption + "\r\n";
                iString += "ConfigManagerErrorCode:" + ConfigManagerErrorCode + "\r\n";
                iString += "ConfigManagerUserConfig:" + ConfigManagerUserConfig + "\r\n";
                iString += "CreationClassName:" + CreationClassName + "\r\n";
                iString += "Description:" + Description + "\r\n";
                iString += "DeviceID:" + DeviceID + "\r\n";
                iString += "DMABufferSize:" + DMABufferSize + "\r\n";
                iString += "ErrorCleared:" + ErrorCleared + "\r\n";
                iString += "ErrorDescription:" + ErrorDescription + "\r\n";
                iString += "InstallDate:" + InstallDate + "\r\n";
                iString += "LastErrorCode:" + LastErrorCode + "\r\n";
                iString += "Manufacturer:" + Manufacturer + "\r\n";
                iString += "MPU401Address:" + MPU401Address + "\r\n";
                iString += "Name:" + Name + "\r\n";
                iString += "PNPDeviceID:" + PNPDeviceID + "\r\n";
                iString += "PowerManagementCapabilities[]:" + PowerManagementCapabilities.Length + "\r\n";
                iString += "PowerManagementSupported:" + PowerManagementSupported + "\r\n";
                iString += "ProductName:" + ProductName + "\r\n";
                iString += "Status:" + Status + "\r\n";
                iString += "StatusInfo:" + StatusInfo + "\r\n";
                iString += "SystemCreationClassName:" + SystemCreationClassName + "\r\n";
                iString += "SystemName:" + SystemName + "\r\n";
                return iString;
            }
        }

        /// <summary>
        /// Wraps a private List with no added rules, so nulls and duplicates are allowed and
        /// callers may change it freely.
        /// </summary>
        public class Win32_SoundDevice_Collection : ICollection<Win32_SoundDevice>, IEnumerable<Win32_SoundDevice>
        {
            List<Win32_SoundDevice> _Item;

            /// <summary>
            /// Get-only indexer; an out-of-range index throws ArgumentOutOfRangeException.
            /// </summary>
            public Win32_SoundDevice this[int index]
            {
                get
                {
                    return _Item[index];
                }
            }

            public Win32_SoundDevice_Collection()
            {
                _Item = new List<Win32_SoundDevice>();
            }

            public void Add(Win32_SoundDevice item)
            {
                _Item.Add(item);
            }

            public void Clear()
            {
                _Item.Clear();
            }

            /// <summary>
            /// Matches by reference, since Win32_SoundDevice does not override Equals.
            /// </summary>
            public bool Contains(Win32_SoundDevice item)
            {
                return _Item.Contains(item);
            }

            /// <summary>
            /// Throws if the destination is null, if arrayIndex is negative, or if the destination
            /// is too short for Count items.
            /// </summary>
            public void CopyTo(Win32_SoundDevice[] array, int arrayIndex)
            {
                _Item.CopyTo(array, arrayIndex);
            }

            public int Count
            {
                get { return _Item.Count; }
            }

            public bool IsReadOnly
            {
                get { return false; }
            }

            /// <summary>
            /// Removes the first reference that matches and returns whether one was found.
            /// </summary>
            public bool Remove(Win32_SoundDevice item)
            {
                return _Item.Remove(item);
            }

            /// <summary>
            /// Modifying the collection while this enumerator is in use makes the next MoveNext
            /// throw InvalidOperationException.
            /// </summary>
            public IEnumerator<Win32_SoundDevice> GetEnumerator()
            {
                return _Item.GetEnumerator();
            }

            System.Collections.IEnumerator System.Collections.IEnumerable.GetEnumerator()
            {
                return GetEnumerator();
            }
        }
    }
}
