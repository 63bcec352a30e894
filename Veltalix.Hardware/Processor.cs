/*
 * Reads every Win32_Processor instance from WMI and copies each one into a plain object of public
 * fields, which callers can then enumerate or print. GetWin32Processors drives the whole path: it
 * queries WMI, builds one Win32_Processor per instance, and adds each to a
 * Win32_Processor_Collection, which is a thin wrapper over a List. Any property that WMI reports
 * as null becomes a default instead: 0, an empty string, false, a fixed parsed date or a
 * one-element array. No state is kept between calls, so every call runs a fresh query.
 */
using System;
using System.Collections.Generic;
using System.Management;

namespace Veltalix.Hardware
{
    /// <summary>
    /// Holds no state of its own, only the static query method and the two nested types it fills.
    /// </summary>
    public class Processor
    {
        /// <summary>
        /// Returns a new collection on each call, with one entry per WMI instance in the order the
        /// enumerator yields them; any WMI or cast error propagates to the caller because nothing
        /// here catches it.
        /// </summary>
        public static Win32_Processor_Collection GetWin32Processors()
        {
            Win32_Processor_Collection processors = new Win32_Processor_Collection();

            // The class name alone gives the default scope, which is the local machine's
            // root\cimv2 namespace.
            ManagementClass mgmtClass = new ManagementClass("Win32_Processor");

            // The instances are fetched when the collection is enumerated below, so a query
            // failure can surface at the foreach rather than here.
            ManagementObjectCollection mgmtObjectCollection = mgmtClass.GetInstances();

            foreach (ManagementObject mgmtObject in mgmtObjectCollection)
            {
                Win32_Processor iWin32_Processor = new Win32_Processor();

                // Every mapping line follows the same pattern: the property is read twice, and a
                // null value is replaced with a default for its type. The cast is an unboxing
                // cast, so it succeeds only when WMI boxes the value as exactly that type; a
                // uint16 must come back as ushort, or the cast throws InvalidCastException.
                iWin32_Processor.AddressWidth = mgmtObject.Properties["AddressWidth"].Value != null ? (ushort)mgmtObject.Properties["AddressWidth"].Value : (ushort)0;
                iWin32_Processor.Architecture = mgmtObject.Properties["Architecture"].Value != null ? (ushort)mgmtObject.Properties["Architecture"].Value : (ushort)0;
                iWin32_Processor.Availability = mgmtObject.Properties["Availability"].Value != null ? (ushort)mgmtObject.Properties["Availability"].Value : (ushort)0;
                iWin32_Processor.Caption = mgmtObject.Properties["Caption"].Value != null ? (string)mgmtObject.Properties["Caption"].Value : "";
                // The literal 0 converts to uint, so both branches of the conditional share one
                // type before the outer cast is applied.
                iWin32_Processor.ConfigManagerErrorCode = (uint)(mgmtObject.Properties["ConfigManagerErrorCode"].Value != null ? (uint)mgmtObject.Properties["ConfigManagerErrorCode"].Value : 0);
                iWin32_Processor.ConfigManagerUserConfig = mgmtObject.Properties["ConfigManagerUserConfig"].Value != null ? (bool)mgmtObject.Properties["ConfigManagerUserConfig"].Value : false;
                iWin32_Processor.CpuStatus = mgmtObject.Properties["CpuStatus"].Value != null ? (ushort)mgmtObject.Properties["CpuStatus"].Value : (ushort)0;
                iWin32_Processor.CreationClassName = mgmtObject.Properties["CreationClassName"].Value != null ? (string)mgmtObject.Properties["CreationClassName"].Value : "";
                iWin32_Processor.CurrentClockSpeed = (uint)(mgmtObject.Properties["CurrentClockSpeed"].Value != null ? (uint)mgmtObject.Properties["CurrentClockSpeed"].Value : 0);
                iWin32_Processor.CurrentVoltage = mgmtObject.Properties["CurrentVoltage"].Value != null ? (ushort)mgmtObject.Properties["CurrentVoltage"].Value : (ushort)0;
                iWin32_Processor.DataWidth = mgmtObject.Properties["DataWidth"].Value != null ? (ushort)mgmtObject.Properties["DataWidth"].Value : (ushort)0;
                iWin32_Processor.Description = mgmtObject.Properties["Description"].Value != null ? (string)mgmtObject.Properties["Description"].Value : "";
                iWin32_Processor.DeviceID = mgmtObject.Properties["DeviceID"].Value != null ? (string)mgmtObject.Properties["DeviceID"].Value : "";
                iWin32_Processor.ErrorCleared = mgmtObject.Properties["ErrorCleared"].Value != null ? (bool)mgmtObject.Properties["ErrorCleared"].Value : false;
                iWin32_Processor.ErrorDescription = mgmtObject.Properties["ErrorDescription"].Value != null ? (string)mgmtObject.Properties["ErrorDescription"].Value : "";
                iWin32_Processor.ExtClock = (uint)(mgmtObject.Properties["ExtClock"].Value != null ? (uint)mgmtObject.Properties["ExtClock"].Value : 0);
                iWin32_Processor.Family = mgmtObject.Properties["Family"].Value != null ? (ushort)mgmtObject.Properties["Family"].Value : (ushort)0;
                // A non-null value is a DMTF datetime string, which ManagementDateTimeConverter
                // turns into a local DateTime. A null value gets the date parsed from the literal,
                // and that parse depends on the current culture's date rules.
                iWin32_Processor.InstallDate = mgmtObject.Properties["InstallDate"].Value != null ? ManagementDateTimeConverter.ToDateTime((string)mgmtObject.Properties["InstallDate"].Value) : DateTime.Parse("1990-01-01");
                iWin32_Processor.L2CacheSize = (uint)(mgmtObject.Properties["L2CacheSize"].Value != null ? (uint)mgmtObject.Properties["L2CacheSize"].Value : 0);
                iWin32_Processor.L2CacheSpeed = (uint)(mgmtObject.Properties["L2CacheSpeed"].Value != null ? (uint)mgmtObject.Properties["L2CacheSpeed"].Value : 0);
                iWin32_Processor.L3CacheSize = (uint)(mgmtObject.Properties["L3CacheSize"].Value != null ? (uint)mgmtObject.Properties["L3CacheSize"].Value : 0);
                iWin32_Processor.L3CacheSpeed = (uint)(mgmtObject.Properties["L3CacheSpeed"].Value != null ? (uint)mgmtObject.Properties["L3CacheSpeed"].Value : 0);
                iWin32_Processor.LastErrorCode = (uint)(mgmtObject.Properties["LastErrorCode"].Value != null ? (uint)mgmtObject.Properties["LastErrorCode"].Value : 0);
                iWin32_Processor.Level = mgmtObject.Properties["Level"].Value != null ? (ushort)mgmtObject.Properties["Level"].Value : (ushort)0;
                iWin32_Processor.LoadPercentage = mgmtObject.Properties["LoadPercentage"].Value != null ? (ushort)mgmtObject.Properties["LoadPercentage"].Value : (ushort)0;
                iWin32_Processor.Manufacturer = mgmtObject.Properties["Manufacturer"].Value != null ? (string)mgmtObject.Properties["Manufacturer"].Value : "";
                iWin32_Processor.MaxClockSpeed = (uint)(mgmtObject.Properties["MaxClockSpeed"].Value != null ? (uint)mgmtObject.Properties["MaxClockSpeed"].Value : 0);
                iWin32_Processor.Name = mgmtObject.Properties["Name"].Value != null ? (string)mgmtObject.Properties["Name"].Value : "";
                iWin32_Processor.NumberOfCores = (uint)(mgmtObject.Properties["NumberOfCores"].Value != null ? (uint)mgmtObject.Properties["NumberOfCores"].Value : 0);
                iWin32_Processor.NumberOfLogicalProcessors = (uint)(mgmtObject.Properties["NumberOfLogicalProcessors"].Value != null ? (uint)mgmtObject.Properties["NumberOfLogicalProcessors"].Value : 0);
                iWin32_Processor.OtherFamilyDescription = mgmtObject.Properties["OtherFamilyDescription"].Value != null ? (string)mgmtObject.Properties["OtherFamilyDescription"].Value : "";
                iWin32_Processor.PNPDeviceID = mgmtObject.Properties["PNPDeviceID"].Value != null ? (string)mgmtObject.Properties["PNPDeviceID"].Value : "";
                // When the value is missing, this stores a one-element array holding a single 0
                // rather than an empty array, so ToString then reports a length of 1.
                // GetWin32SoundDevices uses an empty array in the same case.
                iWin32_Processor.PowerManagementCapabilities = mgmtObject.Properties["PowerManagementCapabilities"].Value != null ? (ushort[])mgmtObject.Properties["PowerManagementCapabilities"].Value : new ushort[1];
                iWin32_Processor.PowerManagementSupported = mgmtObject.Properties["PowerManagementSupported"].Value != null ? (bool)mgmtObject.Properties["PowerManagementSupported"].Value : false;
                iWin32_Processor.ProcessorId = mgmtObject.Properties["ProcessorId"].Value != null ? (string)mgmtObject.Properties["ProcessorId"].Value : "";
                iWin32_Processor.ProcessorType = mgmtObject.Properties["ProcessorType"].Value != null ? (ushort)mgmtObject.Properties["ProcessorType"].Value : (ushort)0;
                iWin32_Processor.Revision = mgmtObject.Properties["Revision"].Value != null ? (ushort)mgmtObject.Properties["Revision"].Value : (ushort)0;
                iWin32_Processor.Role = mgmtObject.Properties["Role"].Value != null ? (string)mgmtObject.Properties["Role"].Value : "";
                iWin32_Processor.SocketDesignation = mgmtObject.Properties["SocketDesignation"].Value != null ? (string)mgmtObject.Properties["SocketDesignation"].Value : "";
                iWin32_Processor.Status = mgmtObject.Properties["Status"].Value != null ? (string)mgmtObject.Properties["Status"].Value : "";
                iWin32_Processor.StatusInfo = mgmtObject.Properties["StatusInfo"].Value != null ? (ushort)mgmtObject.Properties["StatusInfo"].Value : (ushort)0;
                iWin32_Processor.Stepping = mgmtObject.Properties["Stepping"].Value != null ? (string)mgmtObject.Properties["Stepping"].Value : "";
                iWin32_Processor.SystemCreationClassName = mgmtObject.Properties["SystemCreationClassName"].Value != null ? (string)mgmtObject.Properties["SystemCreationClassName"].Value : "";
                iWin32_Processor.SystemName = mgmtObject.Properties["SystemName"].Value != null ? (string)mgmtObject.Properties["SystemName"].Value : "";
                iWin32_Processor.UniqueId = mgmtObject.Properties["UniqueId"].Value != null ? (string)mgmtObject.Properties["UniqueId"].Value : "";
                iWin32_Processor.UpgradeMethod = mgmtObject.Properties["UpgradeMethod"].Value != null ? (ushort)mgmtObject.Properties["UpgradeMethod"].Value : (ushort)0;
                iWin32_Processor.Version = mgmtObject.Properties["Version"].Value != null ? (string)mgmtObject.Properties["Version"].Value : "";
                iWin32_Processor.VoltageCaps = (uint)(mgmtObject.Properties["VoltageCaps"].Value != null ? (uint)mgmtObject.Properties["VoltageCaps"].Value : 0);
                // Each object is added once; the loop does not filter out duplicate DeviceID
                // values.
                processors.Add(iWin32_Processor);
            }

            // The collection is empty, not null, when WMI returns no instances.
            return processors;
        }

        /// <summary>
        /// A mutable record whose field names match the WMI property names. Its fields carry no
        /// validation. When GetWin32Processors fills an instance, none of the string fields is
        /// null. An instance built directly keeps the CLR defaults instead, which means null
        /// strings and a null array.
        /// </summary>
        public class Win32_Processor
        {
            public ushort AddressWidth;
            public ushort Architecture;
            public ushort Availability;
            public string Caption;
            public uint ConfigManagerErrorCode;
            public bool ConfigManagerUserConfig;
            public ushort CpuStatus;
            public string CreationClassName;
            public uint CurrentClockSpeed;
            public ushort CurrentVoltage;
            public ushort DataWidth;
            public string Description;
            public string DeviceID;
            public bool ErrorCleared;
            public string ErrorDescription;
            public uint ExtClock;
            public ushort Family;
            /// <summary>
            /// Set to DateTime.Kind Local when converted from WMI; the fallback date comes from
            /// DateTime.Parse, which yields Unspecified kind.
            /// </summary>
            public DateTime InstallDate;
            public uint L2CacheSize;
            public uint L2CacheSpeed;
            public uint L3CacheSize;
            public uint L3CacheSpeed;
            public uint LastErrorCode;
            public ushort Level;
            public ushort LoadPercentage;
            public string Manufacturer;
            public uint MaxClockSpeed;
            public string Name;
            public uint NumberOfCores;
            public uint NumberOfLogicalProcessors;
            public string OtherFamilyDescription;
            public string PNPDeviceID;
            /// <summary>
            /// Must be non-null before ToString is called, because ToString reads its Length.
            /// </summary>
            public ushort[] PowerManagementCapabilities;
            public bool PowerManagementSupported;
            public string ProcessorId;
            public ushort ProcessorType;
            public ushort Revision;
            public string Role;
            public string SocketDesignation;
            public string Status;
            public ushort StatusInfo;
            public string Stepping;
            public string SystemCreationClassName;
            public string SystemName;
            public string UniqueId;
            public ushort UpgradeMethod;
            public string Version;
            public uint VoltageCaps;

            /// <summary>
            /// Builds one "Name:value" line per field, in declaration order, joined by CRLF.
            /// Numbers, booleans and InstallDate are formatted with the current culture. Null
            /// strings print as empty text, but a null PowerManagementCapabilities array throws
            /// NullReferenceException. Repeated += concatenation copies the growing string about
            /// fifty times.
            /// </summary>
            public override string ToString()
            {
                string iString = "";
                iString += "AddressWidth:" + AddressWidth + "\r\n";
                iString += "Architecture:" + Architecture + "\r\n";
                iString += "Availability:" + Availability + "\r\n";
                iString += "Caption:" + Caption + "\r\n";
                iString += "ConfigManagerErrorCode:" + ConfigManagerErrorCode + "\r\n";
                iString += "ConfigManagerUserConfig:" + ConfigManagerUserConfig + "\r\n";
                iString += "CpuStatus:" + CpuStatus + "\r\n";
                iString += "CreationClassName:" + CreationClassName + "\r\n";
                iString += "CurrentClockSpeed:" + CurrentClockSpeed + "\r\n";
                iString += "CurrentVoltage:" + CurrentVoltage + "\r\n";
                iString += "DataWidth:" + DataWidth + "\r\n";
                iString += "Description:" + Description + "\r\n";
                iString += "DeviceID:" + DeviceID + "\r\n";
                iString += "ErrorCleared:" + ErrorCleared + "\r\n";
                iString += "ErrorDescription:" + ErrorDescription + "\r\n";
                iString += "ExtClock:" + ExtClock + "\r\n";
                iString += "Family:" + Family + "\r\n";
                iString += "InstallDate:" + InstallDate + "\r\n";
                iString += "L2CacheSize:" + L2CacheSize + "\r\n";
                iString += "L2CacheSpeed:" + L2CacheSpeed + "\r\n";
                iString += "L3CacheSize:" + L3CacheSize + "\r\n";
                iString += "L3CacheSpeed:" + L3CacheSpeed + "\r\n";
                iString += "LastErrorCode:" + LastErrorCode + "\r\n";
                iString += "Level:" + Level + "\r\n";
                iString += "LoadPercentage:" + LoadPercentage + "\r\n";
                iString += "Manufacturer:" + Manufacturer + "\r\n";
                iString += "MaxClockSpeed:" + MaxClockSpeed + "\r\n";
                iString += "Name:" + Name + "\r\n";
                iString += "NumberOfCores:" + NumberOfCores + "\r\n";
                iString += "NumberOfLogicalProcessors:" + NumberOfLogicalProcessors + "\r\n";
                iString += "OtherFamilyDescription:" + OtherFamilyDescription + "\r\n";
                iString += "PNPDeviceID:" + PNPDeviceID + "\r\n";
                // Only the array's length is printed, not its elements; a missing value mapped by
                // GetWin32Processors prints 1.
                iString += "PowerManagementCapabilities[]:" + PowerManagementCapabilities.Length + "\r\n";
                iString += "PowerManagementSupported:" + PowerManagementSupported + "\r\n";
                iString += "ProcessorId:" + ProcessorId + "\r\n";
                iString += "ProcessorType:" + ProcessorType + "\r\n";
                iString += "Revision:" + Revision + "\r\n";
                iString += "Role:" + Role + "\r\n";
                iString += "SocketDesignation:" + SocketDesignation + "\r\n";
                iString += "Status:" + Status + "\r\n";
                iString += "StatusInfo:" + StatusInfo + "\r\n";
                iString += "Stepping:" + Stepping + "\r\n";
                iString += "SystemCreationClassName:" + SystemCreationClassName + "\r\n";
                // The last five fields are joined in one expression, and the final VoltageCaps
                // line has no trailing CRLF, unlike the output of Win32_SoundDevice.ToString.
                iString += "SystemName:" + SystemName + "\r\n" +
                       "UniqueId:" + UniqueId + "\r\n" +
                       "UpgradeMethod:" + UpgradeMethod + "\r\n" +
                       "Version:" + Version + "\r\n" +
                       "VoltageCaps:" + VoltageCaps;
                return iString;
            }
        }

        /// <summary>
        /// An ICollection over a private List with no extra rules: it accepts nulls and duplicates,
        /// and it can be changed after GetWin32Processors returns it.
        /// </summary>
        public class Win32_Processor_Collection : ICollection<Win32_Processor>, IEnumerable<Win32_Processor>
        {
            /// <summary>
            /// Created in the constructor and never reassigned, so every member can rely on it
            /// being non-null.
            /// </summary>
            List<Win32_Processor> _Item;

            /// <summary>
            /// Read-only by index; an index below 0 or at or above Count throws
            /// ArgumentOutOfRangeException from the List.
            /// </summary>
            public Win32_Processor this[int index]
            {
                get
                {
                    return _Item[index];
                }
            }

            public Win32_Processor_Collection()
            {
                _Item = new List<Win32_Processor>();
            }

            /// <summary>
            /// Appends the item without checks, so the same reference or a null can be added more
            /// than once.
            /// </summary>
            public void Add(Win32_Processor item)
            {
                _Item.Add(item);
            }

            public void Clear()
            {
                _Item.Clear();
            }

            /// <summary>
            /// Win32_Processor does not override Equals, so this matches by reference. Two objects
            /// with identical field values still count as different items.
            /// </summary>
            public bool Contains(Win32_Processor item)
            {
                return _Item.Contains(item);
            }

            /// <summary>
            /// Throws if the array is null, if arrayIndex is negative, or if the space after
            /// arrayIndex is smaller than Count.
            /// </summary>
            public void CopyTo(Win32_Processor[] array, int arrayIndex)
            {
                _Item.CopyTo(array, arrayIndex);
            }

            public int Count
            {
                get { return _Item.Count; }
            }

            /// <summary>
            /// Reports false because Add, Remove and Clear all change the underlying list.
            /// </summary>
            public bool IsReadOnly
            {
                get { return false; }
            }

            /// <summary>
            /// Removes only the first matching reference and returns false when there is none.
            /// </summary>
            public bool Remove(Win32_Processor item)
            {
                return _Item.Remove(item);
            }

            /// <summary>
            /// Returns the List's enumerator, which throws InvalidOperationException if Add, Remove
            /// or Clear runs during the foreach.
            /// </summary>
            public IEnumerator<Win32_Processor> GetEnumerator()
            {
                return _Item.GetEnumerator();
            }

            /// <summary>
            /// Forwards to the generic enumerator, so both foreach paths see the same order and the
            /// same modification checks.
            /// </summary>
            System.Collections.IEnumerator System.Collections.IEnumerable.GetEnumerator()
            {
                return GetEnumerator();
            }
        }
    }
}
