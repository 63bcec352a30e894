/*
 * Queries WMI for every Win32_DiskDrive instance and copies each one's properties into a plain
 * Win32_DiskDrive object, which it gathers in a Win32_DiskDrive_Collection. GetWin32DiskDrives is
 * the only code here that talks to System.Management. The nested classes only hold and print the
 * copied values, so callers can keep them after the query is done. Each property read follows one
 * pattern: a null WMI value is replaced by zero, false, an empty string or an empty array, so
 * items built by the query carry no null strings or arrays. The collection is a thin ICollection
 * wrapper over a List and keeps items in the order they were added.
 */
using System;
using System.Collections.Generic;
using System.Management;

namespace Veltalix.Hardware
{
    /// <summary>
    /// Holds no state of its own; it only groups the query method and the two nested types.
    /// </summary>
    public class DiskDrive
    {
        /// <summary>
        /// Builds a fresh collection on each call, with one item per instance the WMI class
        /// returns, in enumeration order. When the query returns no instances, the result is an
        /// empty collection, not null. Failures from the WMI query or from any cast propagate to
        /// the caller, and no partial collection is returned.
        /// </summary>
        public static Win32_DiskDrive_Collection GetWin32DiskDrives()
        {
            var result = new Win32_DiskDrive_Collection();
            // Uses the default WMI scope; GetInstances yields the objects that the loop below
            // walks one by one.
            var mc = new ManagementClass("Win32_DiskDrive");
            var moc = mc.GetInstances();
            foreach(var mo in moc)
            {
                // Every field of the new item is assigned below except the two inside the version
                // check, which may keep their initializers.
                var item = new Win32_DiskDrive();

                // Each cast here unboxes, so it only succeeds when the boxed WMI value has exactly
                // the target type; a boxed uint cast to ushort throws InvalidCastException rather
                // than converting. A null value selects the fallback, e.g. a missing Availability
                // yields 0.
                item.Availability = mo.Properties["Availability"].Value != null ? (ushort)mo.Properties["Availability"].Value : (ushort)0;
                item.BytesPerSector = mo.Properties["BytesPerSector"].Value != null ? (uint)mo.Properties["BytesPerSector"].Value : 0u;
                // Null arrays become new empty arrays, so callers can read Length without a null
                // check; afterwards, an empty array and a missing value look the same.
                item.Capabilities = mo.Properties["Capabilities"].Value != null ? (ushort[])mo.Properties["Capabilities"].Value : new ushort[] { };
                item.CapabilityDescriptions = mo.Properties["CapabilityDescriptions"].Value != null ? (string[])mo.Properties["CapabilityDescriptions"].Value : new string[] { };
                // Missing strings become "", so an empty Caption cannot be told apart from an
                // absent one.
                item.Caption = mo.Properties["Caption"].Value != null ? (string)mo.Properties["Caption"].Value : "";
                item.CompressionMethod = mo.Properties["CompressionMethod"].Value != null ? (string)mo.Properties["CompressionMethod"].Value : "";
                item.ConfigManagerErrorCode = mo.Properties["ConfigManagerErrorCode"].Value != null ? (uint)mo.Properties["ConfigManagerErrorCode"].Value : 0u;
                item.ConfigManagerUserConfig = mo.Properties["ConfigManagerUserConfig"].Value != null ? (bool)mo.Properties["ConfigManagerUserConfig"].Value : false;
                item.CreationClassName = mo.Properties["CreationClassName"].Value != null ? (string)mo.Properties["CreationClassName"].Value : "";
                item.DefaultBlockSize = mo.Properties["DefaultBlockSize"].Value != null ? (ulong)mo.Properties["DefaultBlockSize"].Value : 0ul;
                item.Description = mo.Properties["Description"].Value != null ? (string)mo.Properties["Description"].Value : "";
                item.DeviceID = mo.Properties["DeviceID"].Value != null ? (string)mo.Properties["DeviceID"].Value : "";
                item.ErrorCleared = mo.Properties["ErrorCleared"].Value != null ? (bool)mo.Properties["ErrorCleared"].Value : false;
                item.ErrorDescription = mo.Properties["ErrorDescription"].Value != null ? (string)mo.Properties["ErrorDescription"].Value : "";
                item.ErrorMethodology = mo.Properties["ErrorMethodology"].Value != null ? (string)mo.Properties["ErrorMethodology"].Value : "";
                item.Index = mo.Properties["Index"].Value != null ? (uint)mo.Properties["Index"].Value : 0u;
                // The WMI value is a DMTF datetime string that ManagementDateTimeConverter turns
                // into a DateTime. A null value falls back to a fixed date parsed from a literal,
                // so query results never keep the field's DateTime.Now initializer.
                item.InstallDate = mo.Properties["InstallDate"].Value != null ? ManagementDateTimeConverter.ToDateTime((string)mo.Properties["InstallDate"].Value) : DateTime.Parse("1990-01-01");
                item.InterfaceType = mo.Properties["InterfaceType"].Value != null ? (string)mo.Properties["InterfaceType"].Value : "";
                item.LastErrorCode = mo.Properties["LastErrorCode"].Value != null ? (uint)mo.Properties["LastErrorCode"].Value : 0u;
                item.Manufacturer = mo.Properties["Manufacturer"].Value != null ? (string)mo.Properties["Manufacturer"].Value : "";
                item.MaxBlockSize = mo.Properties["MaxBlockSize"].Value != null ? (ulong)mo.Properties["MaxBlockSize"].Value : 0ul;
                item.MaxMediaSize = mo.Properties["MaxMediaSize"].Value != null ? (ulong)mo.Properties["MaxMediaSize"].Value : 0ul;
                item.MediaLoaded = mo.Properties["MediaLoaded"].Value != null ? (bool)mo.Properties["MediaLoaded"].Value : false;
                item.MediaType = mo.Properties["MediaType"].Value != null ? (string)mo.Properties["MediaType"].Value : "";
                item.MinBlockSize = mo.Properties["MinBlockSize"].Value != null ? (ulong)mo.Properties["MinBlockSize"].Value : 0ul;
                item.Model = mo.Properties["Model"].Value != null ? (string)mo.Properties["Model"].Value : "";
                item.Name = mo.Properties["Name"].Value != null ? (string)mo.Properties["Name"].Value : "";
                item.NeedsCleaning = mo.Properties["NeedsCleaning"].Value != null ? (bool)mo.Properties["NeedsCleaning"].Value : false;
                item.NumberOfMediaSupported = mo.Properties["NumberOfMediaSupported"].Value != null ? (uint)mo.Properties["NumberOfMediaSupported"].Value : 0u;
                item.Partitions = mo.Properties["Partitions"].Value != null ? (uint)mo.Properties["Partitions"].Value : 0u;
                item.PNPDeviceID = mo.Properties["PNPDeviceID"].Value != null ? (string)mo.Properties["PNPDeviceID"].Value : "";
                item.PowerManagementCapabilities = mo.Properties["PowerManagementCapabilities"].Value != null ? (ushort[])mo.Properties["PowerManagementCapabilities"].Value : new ushort[] { };
                item.PowerManagementSupported = mo.Properties["PowerManagementSupported"].Value != null ? (bool)mo.Properties["PowerManagementSupported"].Value : false;
                item.SCSIBus = mo.Properties["SCSIBus"].Value != null ? (uint)mo.Properties["SCSIBus"].Value : 0u;
                item.SCSILogicalUnit = mo.Properties["SCSILogicalUnit"].Value != null ? (ushort)mo.Properties["SCSILogicalUnit"].Value : (ushort)0;
                item.SCSIPort = mo.Properties["SCSIPort"].Value != null ? (ushort)mo.Properties["SCSIPort"].Value : (ushort)0;
                item.SCSITargetId = mo.Properties["SCSITargetId"].Value != null ? (ushort)mo.Properties["SCSITargetId"].Value : (ushort)0;
                item.SectorsPerTrack = mo.Properties["SectorsPerTrack"].Value != null ? (uint)mo.Properties["SectorsPerTrack"].Value : 0u;

                // Windows Vista (OSVer >= 6) 이상인 버전의 경우
                if(Environment.OSVersion.Version.Major >= 6)
                {
                    item.FirmwareRevision = mo.Properties["FirmwareRevision"].Value != null ? (string)mo.Properties["FirmwareRevision"].Value : "";
                    // The serial text is stored exactly as WMI returns it; nothing here trims or
                    // normalizes it.
                    item.SerialNumber = mo.Properties["SerialNumber"].Value != null ? (string)mo.Properties["SerialNumber"].Value : "";
                }
                
                item.Signature = mo.Properties["Signature"].Value != null ? (uint)mo.Properties["Signature"].Value : 0u;
                // Size is stored as reported; nothing here derives it from TotalSectors and
                // BytesPerSector or checks it against them.
                item.Size = mo.Properties["Size"].Value != null ? (ulong)mo.Properties["Size"].Value : 0ul;
                item.Status = mo.Properties["Status"].Value != null ? (string)mo.Properties["Status"].Value : "";
                item.StatusInfo = mo.Properties["StatusInfo"].Value != null ? (ushort)mo.Properties["StatusInfo"].Value : (ushort)0;
                item.SystemCreationClassName = mo.Properties["SystemCreationClassName"].Value != null ? (string)mo.Properties["SystemCreationClassName"].Value : "";
                item.SystemName = mo.Properties["SystemName"].Value != null ? (string)mo.Properties["SystemName"].Value : "";
                item.TotalCylinders = mo.Properties["TotalCylinders"].Value != null ? (ulong)mo.Properties["TotalCylinders"].Value : 0ul;
                item.TotalHeads = mo.Properties["TotalHeads"].Value != null ? (uint)mo.Properties["TotalHeads"].Value : 0u;
                item.TotalSectors = mo.Properties["TotalSectors"].Value != null ? (ulong)mo.Properties["TotalSectors"].Value : 0ul;
                item.TotalTracks = mo.Properties["TotalTracks"].Value != null ? (ulong)mo.Properties["TotalTracks"].Value : 0ul;
                item.TracksPerCylinder = mo.Properties["TracksPerCylinder"].Value != null ? (uint)mo.Properties["TracksPerCylinder"].Value : 0u;

                // The item is added only after every field is set, so a cast failure partway
                // through leaves no half-filled item in the collection.
                result.Add(item);
            }
            return result;
        }

        /// <summary>
        /// Plain data holder with one public field per copied WMI property and no link back to the
        /// ManagementObject it came from. Scalar fields start at zero, false or "", but the two
        /// array fields start null, so an instance made with new and not filled by
        /// GetWin32DiskDrives can hold null arrays. It does not override Equals, so collection
        /// lookups compare references.
        /// </summary>
        public class Win32_DiskDrive
        {
            //  The Availability property specifies the availability and status of the device.
            public ushort Availability = 0;

            public uint BytesPerSector = 0;

            /// <summary>
            /// Left null by default; GetWin32DiskDrives always replaces it with an array, possibly
            /// empty.
            /// </summary>
            public ushort[] Capabilities;

            public string[] CapabilityDescriptions;

            public string Caption = "";

            public string CompressionMethod = "";

            public uint ConfigManagerErrorCode = 0;

            public bool ConfigManagerUserConfig = false;

            public string CreationClassName = "";

            public ulong DefaultBlockSize = 0;

            public string Description = "";

            public string DeviceID = "";

            public bool ErrorCleared = false;

            public string ErrorDescription = "";

            public string ErrorMethodology = "";

            /// <summary>
            /// Assigned only when the major OS version is 6 or higher; otherwise this "" stays.
            /// </summary>
            public string FirmwareRevision = "";

            public uint Index = 0;

            /// <summary>
            /// Starts at the construction time, but GetWin32DiskDrives always overwrites it, with
            /// either the converted WMI value or the fixed fallback date.
            /// </summary>
            public DateTime InstallDate = DateTime.Now;

            public string InterfaceType = "";

            public uint LastErrorCode = 0;

            public string Manufacturer = "";

            public ulong MaxBlockSize = 0;

            public ulong MaxMediaSize = 0;

            public bool MediaLoaded = false;

            public string MediaType = "";

            public ulong MinBlockSize = 0;

            public string Model = "";

            public string Name = "";

            public bool NeedsCleaning = false;

            public uint NumberOfMediaSupported = 0;

            public uint Partitions = 0;

            public string PNPDeviceID = "";

            /// <summary>
            /// Null by default, like Capabilities; ToString prints only its length, not its
            /// elements.
            /// </summary>
            public ushort[] PowerManagementCapabilities;

            public bool PowerManagementSupported = false;

            public uint SCSIBus = 0;

            public ushort SCSILogicalUnit = 0;

            public ushort SCSIPort = 0;

            public ushort SCSITargetId = 0;

            public uint SectorsPerTrack = 0;

            /// <summary>
            /// Follows the same version rule as FirmwareRevision, so it stays "" when the branch is
            /// skipped.
            /// </summary>
            public string SerialNumber = "";

            public uint Signature = 0;

            public ulong Size = 0;

            public string Status = "";

            public ushort StatusInfo = 0;

            public string SystemCreationClassName = "";

            public string SystemName = "";

            public ulong TotalCylinders = 0;

            public uint TotalHeads = 0;

            public ulong TotalSectors = 0;

            public ulong TotalTracks = 0;

            public uint TracksPerCylinder = 0;

            /// <summary>
            /// Builds one "Name:value" line per field, each ending in CRLF. Values use default
            /// formatting, so bools print as True or False and InstallDate uses the current
            /// culture's date format. The text grows by repeated +=, so each step copies everything
            /// built so far.
            /// </summary>
            public override string ToString()
            {
                var result = "";
                result += "Availability:" + Availability + "\r\n";
                result += "BytesPerSector:" + BytesPerSector + "\r\n";
                // Array fields expand to one indexed line per element. For example, Capabilities
                // {3, 4} gives Capabilities[0]:3 and Capabilities[1]:4, an empty array adds no
                // line at all, and null adds the single marker line.
                if (Capabilities != null)
                {
                    for (int i = 0; i < Capabilities.Length; i++)
                    {
                        result += "Capabilities[" + i + "]:" + Capabilities[i] + "\r\n";
                    }
                }
                else
                {
                    result += "Capabilities[]:null\r\n";
                }
                if (CapabilityDescriptions != null)
                {
                    for (int i = 0; i < CapabilityDescriptions.Length; i++)
                    {
                        result += "CapabilityDescriptions[" + i + "]:" + CapabilityDescriptions[i] + "\r\n";
                    }
                }
                else
                {
                    result += "CapabilityDescriptions[]:null\r\n";
                }
                result += "Caption:" + Caption + "\r\n";
                result += "CompressionMethod:" + CompressionMethod + "\r\n";
                result += "ConfigManagerErrorCode:" + ConfigManagerErrorCode + "\r\n";
                result += "ConfigManagerUserConfig:" + ConfigManagerUserConfig + "\r\n";
                result += "CreationClassName:" + CreationClassName + "\r\n";
                result += "DefaultBlockSize:" + DefaultBlockSize + "\r\n";
                result += "Description:" + Description + "\r\n";
                result += "DeviceID:" + DeviceID + "\r\n";
                result += "ErrorCleared:" + ErrorCleared + "\r\n";
                result += "ErrorDescription:" + ErrorDescription + "\r\n";
                result += "ErrorMethodology:" + ErrorMethodology + "\r\n";
                result += "FirmwareRevision:" + FirmwareRevision + "\r\n";
                result += "Index:" + Index + "\r\n";
                result += "InstallDate:" + InstallDate + "\r\n";
                result += "InterfaceType:" + InterfaceType + "\r\n";
                result += "LastErrorCode:" + LastErrorCode + "\r\n";
                result += "Manufacturer:" + Manufacturer + "\r\n";
                result += "MaxBlockSize:" + MaxBlockSize + "\r\n";
                result += "MaxMediaSize:" + MaxMediaSize + "\r\n";
                result += "MediaLoaded:" + MediaLoaded + "\r\n";
                result += "MediaType:" + MediaType + "\r\n";
                result += "MinBlockSize:" + MinBlockSize + "\r\n";
                result += "Model:" + Model + "\r\n";
                result += "Name:" + Name + "\r\n";
                result += "NeedsCleaning:" + NeedsCleaning + "\r\n";
                result += "NumberOfMediaSupported:" + NumberOfMediaSupported + "\r\n";
                result += "Partitions:" + Partitions + "\r\n";
                result += "PNPDeviceID:" + PNPDeviceID + "\r\n";
                // Unlike Capabilities, this prints a count: an empty array gives
                // PowerManagementCapabilities[]:0, two entries give
                // PowerManagementCapabilities[]:2, and null gives
                // PowerManagementCapabilities[]:null.
                result += "PowerManagementCapabilities[]:" + (PowerManagementCapabilities != null ? PowerManagementCapabilities.Length.ToString() : "null") + "\r\n";
                result += "PowerManagementSupported:" + PowerManagementSupported + "\r\n";
                result += "SCSIBus:" + SCSIBus + "\r\n";
                result += "SCSILogicalUnit:" + SCSILogicalUnit + "\r\n";
                result += "SCSIPort:" + SCSIPort + "\r\n";
                result += "SCSITargetId:" + SCSITargetId + "\r\n";
                result += "SectorsPerTrack:" + SectorsPerTrack + "\r\n";
                result += "SerialNumber:" + SerialNumber + "\r\n";
                result += "Signature:" + Signature + "\r\n";
                result += "Size:" + Size + "\r\n";
                result += "Status:" + Status + "\r\n";
                result += "StatusInfo:" + StatusInfo + "\r\n";
                result += "SystemCreationClassName:" + SystemCreationClassName + "\r\n";
                result += "SystemName:" + SystemName + "\r\n";
                result += "TotalCylinders:" + TotalCylinders + "\r\n";
                result += "TotalHeads:" + TotalHeads + "\r\n";
                result += "TotalSectors:" + TotalSectors + "\r\n";
                result += "TotalTracks:" + TotalTracks + "\r\n";
                result += "TracksPerCylinder:" + TracksPerCylinder + "\r\n";
                return result;
            }
        }


        /// <summary>
        /// Wraps a private List and forwards each ICollection member to it, so order, duplicates
        /// and exceptions follow List&lt;T&gt;. Add keeps insertion order and accepts the same item
        /// twice, and the enumerators throw if the list changes during enumeration.
        /// </summary>
        public class Win32_DiskDrive_Collection
            : ICollection <Win32_DiskDrive>
        {
            private List<Win32_DiskDrive> _Item;
            /// <summary>
            /// Get-only indexer over the list; an index outside 0..Count-1 throws
            /// ArgumentOutOfRangeException. The missing setter does not make the collection
            /// immutable, since Add, Remove and Clear still change it.
            /// </summary>
            public Win32_DiskDrive this[int index]
            {
                get { return _Item[index]; }
            }

            public Win32_DiskDrive_Collection()
            {
                _Item = new List<Win32_DiskDrive>();
            }

            public void Add(Win32_DiskDrive item)
            {
                _Item.Add(item);
            }

            public void Clear()
            {
                _Item.Clear();
            }

            /// <summary>
            /// Uses default equality, which for Win32_DiskDrive is reference equality, so a
            /// separately built object with identical field values is not found.
            /// </summary>
            public bool Contains(Win32_DiskDrive item)
            {
                return _Item.Contains(item);
            }

            /// <summary>
            /// Throws as List.CopyTo does when array is null, when arrayIndex is negative, or when
            /// the items do not fit after arrayIndex.
            /// </summary>
            public void CopyTo(Win32_DiskDrive[] array, int arrayIndex)
            {
                _Item.CopyTo(array, arrayIndex);
            }

            public int Count
            {
                get { return _Item.Count; }
            }

            /// <summary>
            /// Reports writable because Add, Remove and Clear all modify the wrapped list.
            /// </summary>
            public bool IsReadOnly
            {
                get { return false; }
            }

            /// <summary>
            /// Removes only the first matching reference and returns false when there is none.
            /// </summary>
            public bool Remove(Win32_DiskDrive item)
            {
                return _Item.Remove(item);
            }

            public IEnumerator<Win32_DiskDrive> GetEnumerator()
            {
                return _Item.GetEnumerator();
            }

            /// <summary>
            /// The non-generic path hands out the same List enumerator, so foreach over either
            /// interface sees the same order.
            /// </summary>
            System.Collections.IEnumerator System.Collections.IEnumerable.GetEnumerator()
            {
                return _Item.GetEnumerator();
            }
        }
    }
}
