/*
 * Reads every instance of the WMI Win32_CDROMDrive class and copies each one into a record made
 * only of public fields, returning the records in a collection backed by a list.
 * GetWin32CDROMDrives enumerates the class. For each management object it reads each named
 * property, unboxes it with a cast that matches its WMI type, substitutes a fixed default when the
 * value is null, and appends the record. The record's ToString writes one "Name:value" line per
 * field but prints only the element count for each of its three array fields. The collection
 * passes every ICollection member through to a private List, and each call builds a new,
 * independent collection.
 */
using System;
using System.Management;
using System.Collections.Generic;

namespace Veltalix.Hardware
{
    /// <summary>
    /// Holds only the static query method and the nested types; it has no instance members.
    /// </summary>
    public class CDROMDrive
    {
        /// <summary>
        /// Manages the capabilities of a CD-ROM drive.
        /// </summary>
        public static Win32_CDROMDrive_Collection GetWin32CDROMDrives()
        {
            // Created before the query runs, so a machine with no optical drive yields an empty
            // collection rather than null.
            Win32_CDROMDrive_Collection V_Win32_CDROMDrives = new Win32_CDROMDrive_Collection();
            // A bare class name resolves against the default WMI namespace on the local machine.
            ManagementClass V_ManagementClass = new ManagementClass("Win32_CDROMDrive");
            ManagementObjectCollection V_ManagementObjectCollection = V_ManagementClass.GetInstances();

            // Each management object describes one drive as WMI reports it, and drives are
            // appended in enumeration order.
            foreach (ManagementObject V_ManagementObject in V_ManagementObjectCollection)
            {
                // Every field uses the same pattern: test Value for null, then unbox it. The cast
                // must name the exact boxed type, so a mismatch throws InvalidCastException and
                // the method returns nothing at all.
                Win32_CDROMDrive V_Win32_CDROMDrive = new Win32_CDROMDrive();
                // A missing numeric value becomes zero, so a caller cannot tell a reported
                // Availability of 0 from an absent one.
                V_Win32_CDROMDrive.Availability = V_ManagementObject.Properties["Availability"].Value != null ? (UInt16)V_ManagementObject.Properties["Availability"].Value : (ushort)0;
                // Array properties default to empty arrays rather than null; ToString reads their
                // Length and needs that guarantee.
                V_Win32_CDROMDrive.Capabilities = V_ManagementObject.Properties["Capabilities"].Value != null ? (UInt16[])V_ManagementObject.Properties["Capabilities"].Value : new UInt16[] { };
                V_Win32_CDROMDrive.CapabilityDescriptions = V_ManagementObject.Properties["CapabilityDescriptions"].Value != null ? (String[])V_ManagementObject.Properties["CapabilityDescriptions"].Value : new String[] { };
                V_Win32_CDROMDrive.Caption = V_ManagementObject.Properties["Caption"].Value != null ? (String)V_ManagementObject.Properties["Caption"].Value : "";
                V_Win32_CDROMDrive.CompressionMethod = V_ManagementObject.Properties["CompressionMethod"].Value != null ? (String)V_ManagementObject.Properties["CompressionMethod"].Value : "";
                // The cast is UInt32 because unboxing needs the exact stored type; unboxing a
                // boxed uint as int would throw even for a value such as 0.
                V_Win32_CDROMDrive.ConfigManagerErrorCode = V_ManagementObject.Properties["ConfigManagerErrorCode"].Value != null ? (UInt32)V_ManagementObject.Properties["ConfigManagerErrorCode"].Value : (uint)0;
                V_Win32_CDROMDrive.ConfigManagerUserConfig = V_ManagementObject.Properties["ConfigManagerUserConfig"].Value != null ? (Boolean)V_ManagementObject.Properties["ConfigManagerUserConfig"].Value : false;
                V_Win32_CDROMDrive.CreationClassName = V_ManagementObject.Properties["CreationClassName"].Value != null ? (String)V_ManagementObject.Properties["CreationClassName"].Value : "";
                // The block sizes, MaxMediaSize and Size are unboxed as UInt64, with a ulong zero
                // keeping both branches of the conditional the same type.
                V_Win32_CDROMDrive.DefaultBlockSize = V_ManagementObject.Properties["DefaultBlockSize"].Value != null ? (UInt64)V_ManagementObject.Properties["DefaultBlockSize"].Value : (ulong)0;
                V_Win32_CDROMDrive.Description = V_ManagementObject.Properties["Description"].Value != null ? (String)V_ManagementObject.Properties["Description"].Value : "";
                V_Win32_CDROMDrive.DeviceID = V_ManagementObject.Properties["DeviceID"].Value != null ? (String)V_ManagementObject.Properties["DeviceID"].Value : "";
                V_Win32_CDROMDrive.Drive = V_ManagementObject.Properties["Drive"].Value != null ? (String)V_ManagementObject.Properties["Drive"].Value : "";
                V_Win32_CDROMDrive.DriveIntegrity = V_ManagementObject.Properties["DriveIntegrity"].Value != null ? (Boolean)V_ManagementObject.Properties["DriveIntegrity"].Value : false;
                V_Win32_CDROMDrive.ErrorCleared = V_ManagementObject.Properties["ErrorCleared"].Value != null ? (Boolean)V_ManagementObject.Properties["ErrorCleared"].Value : false;
                V_Win32_CDROMDrive.ErrorDescription = V_ManagementObject.Properties["ErrorDescription"].Value != null ? (String)V_ManagementObject.Properties["ErrorDescription"].Value : "";
                V_Win32_CDROMDrive.ErrorMethodology = V_ManagementObject.Properties["ErrorMethodology"].Value != null ? (String)V_ManagementObject.Properties["ErrorMethodology"].Value : "";
                // FileSystemFlags is unboxed at 16 bits and FileSystemFlagsEx at 32 bits; each
                // cast must keep its own width.
                V_Win32_CDROMDrive.FileSystemFlags = V_ManagementObject.Properties["FileSystemFlags"].Value != null ? (UInt16)V_ManagementObject.Properties["FileSystemFlags"].Value : (ushort)0;
                V_Win32_CDROMDrive.FileSystemFlagsEx = V_ManagementObject.Properties["FileSystemFlagsEx"].Value != null ? (UInt32)V_ManagementObject.Properties["FileSystemFlagsEx"].Value : (uint)0;
                V_Win32_CDROMDrive.Id = V_ManagementObject.Properties["Id"].Value != null ? (String)V_ManagementObject.Properties["Id"].Value : "";
                // The DMTF date string is converted by ManagementDateTimeConverter, and a null
                // value becomes 1990-01-01, which therefore marks a missing install date.
                V_Win32_CDROMDrive.InstallDate = V_ManagementObject.Properties["InstallDate"].Value != null ? ManagementDateTimeConverter.ToDateTime((string)V_ManagementObject.Properties["InstallDate"].Value) : DateTime.Parse("1990-01-01");
                V_Win32_CDROMDrive.LastErrorCode = V_ManagementObject.Properties["LastErrorCode"].Value != null ? (UInt32)V_ManagementObject.Properties["LastErrorCode"].Value : (uint)0;
                V_Win32_CDROMDrive.Manufacturer = V_ManagementObject.Properties["Manufacturer"].Value != null ? (String)V_ManagementObject.Properties["Manufacturer"].Value : "";
                V_Win32_CDROMDrive.MaxBlockSize = V_ManagementObject.Properties["MaxBlockSize"].Value != null ? (UInt64)V_ManagementObject.Properties["MaxBlockSize"].Value : (ulong)0;
                V_Win32_CDROMDrive.MaximumComponentLength = V_ManagementObject.Properties["MaximumComponentLength"].Value != null ? (UInt32)V_ManagementObject.Properties["MaximumComponentLength"].Value : (uint)0;
                V_Win32_CDROMDrive.MaxMediaSize = V_ManagementObject.Properties["MaxMediaSize"].Value != null ? (UInt64)V_ManagementObject.Properties["MaxMediaSize"].Value : (ulong)0;
                // A missing value also reads as false, the same as a reported "no medium".
                V_Win32_CDROMDrive.MediaLoaded = V_ManagementObject.Properties["MediaLoaded"].Value != null ? (Boolean)V_ManagementObject.Properties["MediaLoaded"].Value : false;
                V_Win32_CDROMDrive.MediaType = V_ManagementObject.Properties["MediaType"].Value != null ? (String)V_ManagementObject.Properties["MediaType"].Value : "";
                V_Win32_CDROMDrive.MfrAssignedRevisionLevel = V_ManagementObject.Properties["MfrAssignedRevisionLevel"].Value != null ? (String)V_ManagementObject.Properties["MfrAssignedRevisionLevel"].Value : "";
                V_Win32_CDROMDrive.MinBlockSize = V_ManagementObject.Properties["MinBlockSize"].Value != null ? (UInt64)V_ManagementObject.Properties["MinBlockSize"].Value : (ulong)0;
                V_Win32_CDROMDrive.Name = V_ManagementObject.Properties["Name"].Value != null ? (String)V_ManagementObject.Properties["Name"].Value : "";
                V_Win32_CDROMDrive.NeedsCleaning = V_ManagementObject.Properties["NeedsCleaning"].Value != null ? (Boolean)V_ManagementObject.Properties["NeedsCleaning"].Value : false;
                V_Win32_CDROMDrive.NumberOfMediaSupported = V_ManagementObject.Properties["NumberOfMediaSupported"].Value != null ? (UInt32)V_ManagementObject.Properties["NumberOfMediaSupported"].Value : (uint)0;
                V_Win32_CDROMDrive.PNPDeviceID = V_ManagementObject.Properties["PNPDeviceID"].Value != null ? (String)V_ManagementObject.Properties["PNPDeviceID"].Value : "";
                // Defaults to an empty array, like the other array fields, so its length prints as
                // 0 when WMI gives no value.
                V_Win32_CDROMDrive.PowerManagementCapabilities = V_ManagementObject.Properties["PowerManagementCapabilities"].Value != null ? (UInt16[])V_ManagementObject.Properties["PowerManagementCapabilities"].Value : new UInt16[] { };
                V_Win32_CDROMDrive.PowerManagementSupported = V_ManagementObject.Properties["PowerManagementSupported"].Value != null ? (Boolean)V_ManagementObject.Properties["PowerManagementSupported"].Value : false;
                V_Win32_CDROMDrive.RevisionLevel = V_ManagementObject.Properties["RevisionLevel"].Value != null ? (String)V_ManagementObject.Properties["RevisionLevel"].Value : "";
                // SCSIBus is unboxed as UInt32, while the logical unit, port and target id that
                // follow are unboxed as UInt16.
                V_Win32_CDROMDrive.SCSIBus = V_ManagementObject.Properties["SCSIBus"].Value != null ? (UInt32)V_ManagementObject.Properties["SCSIBus"].Value : (uint)0;
                V_Win32_CDROMDrive.SCSILogicalUnit = V_ManagementObject.Properties["SCSILogicalUnit"].Value != null ? (UInt16)V_ManagementObject.Properties["SCSILogicalUnit"].Value : (ushort)0;
                V_Win32_CDROMDrive.SCSIPort = V_ManagementObject.Properties["SCSIPort"].Value != null ? (UInt16)V_ManagementObject.Properties["SCSIPort"].Value : (ushort)0;
                V_Win32_CDROMDrive.SCSITargetId = V_ManagementObject.Properties["SCSITargetId"].Value != null ? (UInt16)V_ManagementObject.Properties["SCSITargetId"].Value : (ushort)0;
                V_Win32_CDROMDrive.SerialNumber = V_ManagementObject.Properties["SerialNumber"].Value != null ? (String)V_ManagementObject.Properties["SerialNumber"].Value : "";
                V_Win32_CDROMDrive.Size = V_ManagementObject.Properties["Size"].Value != null ? (UInt64)V_ManagementObject.Properties["Size"].Value : (ulong)0;
                V_Win32_CDROMDrive.Status = V_ManagementObject.Properties["Status"].Value != null ? (String)V_ManagementObject.Properties["Status"].Value : "";
                V_Win32_CDROMDrive.StatusInfo = V_ManagementObject.Properties["StatusInfo"].Value != null ? (UInt16)V_ManagementObject.Properties["StatusInfo"].Value : (ushort)0;
                V_Win32_CDROMDrive.SystemCreationClassName = V_ManagementObject.Properties["SystemCreationClassName"].Value != null ? (String)V_ManagementObject.Properties["SystemCreationClassName"].Value : "";
                V_Win32_CDROMDrive.SystemName = V_ManagementObject.Properties["SystemName"].Value != null ? (String)V_ManagementObject.Properties["SystemName"].Value : "";
                // Unboxed directly as Double, with no widening step.
                V_Win32_CDROMDrive.TransferRate = V_ManagementObject.Properties["TransferRate"].Value != null ? (Double)V_ManagementObject.Properties["TransferRate"].Value : (double)0;
                V_Win32_CDROMDrive.VolumeName = V_ManagementObject.Properties["VolumeName"].Value != null ? (String)V_ManagementObject.Properties["VolumeName"].Value : "";
                V_Win32_CDROMDrive.VolumeSerialNumber = V_ManagementObject.Properties["VolumeSerialNumber"].Value != null ? (String)V_ManagementObject.Properties["VolumeSerialNumber"].Value : "";
                // The record is added only after every field is set.
                V_Win32_CDROMDrives.Add(V_Win32_CDROMDrive);
            }

            // The caller receives the only reference to this new collection; no earlier call
            // shares it.
            return V_Win32_CDROMDrives;
        }

        /// <summary>
        /// One public field per WMI property read by the getter. The getter fills every field, but
        /// a record constructed directly leaves its arrays and strings null.
        /// </summary>
        public class Win32_CDROMDrive
        {
            public UInt16 Availability;
            /// <summary>
            /// Capabilities, CapabilityDescriptions and PowerManagementCapabilities are the three
            /// array fields; ToString reports only their lengths.
            /// </summary>
            public UInt16[] Capabilities;
            public String[] CapabilityDescriptions;
            public String Caption;
            public String CompressionMethod;
            public UInt32 ConfigManagerErrorCode;
            public Boolean ConfigManagerUserConfig;
            public String CreationClassName;
            public UInt64 DefaultBlockSize;
            public String Description;
            public String DeviceID;
            public String Drive;
            public Boolean DriveIntegrity;
            public Boolean ErrorCleared;
            public String ErrorDescription;
            public String ErrorMethodology;
            public UInt16 FileSystemFlags;
            public UInt32 FileSystemFlagsEx;
            public String Id;
            /// <summary>
            /// Holds 1990-01-01 when WMI reported no install date.
            /// </summary>
            public DateTime InstallDate;
            public UInt32 LastErrorCode;
            public String Manufacturer;
            public UInt64 MaxBlockSize;
            public UInt32 MaximumComponentLength;
            public UInt64 MaxMediaSize;
            public Boolean MediaLoaded;
            public String MediaType;
            public String MfrAssignedRevisionLevel;
            public UInt64 MinBlockSize;
            public String Name;
            public Boolean NeedsCleaning;
            public UInt32 NumberOfMediaSupported;
            public String PNPDeviceID;
            public UInt16[] PowerManagementCapabilities;
            public Boolean PowerManagementSupported;
            public String RevisionLevel;
            public UInt32 SCSIBus;
            public UInt16 SCSILogicalUnit;
            public UInt16 SCSIPort;
            public UInt16 SCSITargetId;
            public String SerialNumber;
            /// <summary>
            /// Zero when WMI returned null for Size.
            /// </summary>
            public UInt64 Size;
            public String Status;
            public UInt16 StatusInfo;
            public String SystemCreationClassName;
            public String SystemName;
            public Double TransferRate;
            public String VolumeName;
            public String VolumeSerialNumber;

            /// <summary>
            /// Concatenates one "Name:value\r\n" line per field, in declaration order. Null strings
            /// print as nothing after the colon, and numbers and the date use current-culture
            /// formatting.
            /// </summary>
            public override string ToString()
            {
                String V_Result = "";
                V_Result += "Availability:" + this.Availability + "\r\n";
                // Only the element count is printed; for example, Capabilities {3,7} gives
                // "Capabilities[]:2". Reading Length needs a non-null array, which records from
                // the getter always have because null values become empty arrays.
                V_Result += "Capabilities[]:" + this.Capabilities.Length + "\r\n";
                V_Result += "CapabilityDescriptions[]:" + this.CapabilityDescriptions.Length + "\r\n";
                V_Result += "Caption:" + this.Caption + "\r\n";
                V_Result += "CompressionMethod:" + this.CompressionMethod + "\r\n";
                V_Result += "ConfigManagerErrorCode:" + this.ConfigManagerErrorCode + "\r\n";
                V_Result += "ConfigManagerUserConfig:" + this.ConfigManagerUserConfig + "\r\n";
                V_Result += "CreationClassName:" + this.CreationClassName + "\r\n";
                V_Result += "DefaultBlockSize:" + this.DefaultBlockSize + "\r\n";
                V_Result += "Description:" + this.Description + "\r\n";
                V_Result += "DeviceID:" + this.DeviceID + "\r\n";
                V_Result += "Drive:" + this.Drive + "\r\n";
                V_Result += "DriveIntegrity:" + this.DriveIntegrity + "\r\n";
                V_Result += "ErrorCleared:" + this.ErrorCleared + "\r\n";
                V_Result += "ErrorDescription:" + this.ErrorDescription + "\r\n";
                V_Result += "ErrorMethodology:" + this.ErrorMethodology + "\r\n";
                V_Result += "FileSystemFlags:" + this.FileSystemFlags + "\r\n";
                V_Result += "FileSystemFlagsEx:" + this.FileSystemFlagsEx + "\r\n";
                V_Result += "Id:" + this.Id + "\r\n";
                // The DateTime is formatted with the current culture, so the same date can print
                // differently on different machines.
                V_Result += "InstallDate:" + this.InstallDate + "\r\n";
                V_Result += "LastErrorCode:" + this.LastErrorCode + "\r\n";
                V_Result += "Manufacturer:" + this.Manufacturer + "\r\n";
                V_Result += "MaxBlockSize:" + this.MaxBlockSize + "\r\n";
                V_Result += "MaximumComponentLength:" + this.MaximumComponentLength + "\r\n";
                V_Result += "MaxMediaSize:" + this.MaxMediaSize + "\r\n";
                V_Result += "MediaLoaded:" + this.MediaLoaded + "\r\n";
                V_Result += "MediaType:" + this.MediaType + "\r\n";
                V_Result += "MfrAssignedRevisionLevel:" + this.MfrAssignedRevisionLevel + "\r\n";
                V_Result += "MinBlockSize:" + this.MinBlockSize + "\r\n";
                V_Result += "Name:" + this.Name + "\r\n";
                V_Result += "NeedsCleaning:" + this.NeedsCleaning + "\r\n";
                V_Result += "NumberOfMediaSupported:" + this.NumberOfMediaSupported + "\r\n";
                V_Result += "PNPDeviceID:" + this.PNPDeviceID + "\r\n";
                // Follows the same count-only rule, printing "PowerManagementCapabilities[]:0" for
                // a missing value.
                V_Result += "PowerManagementCapabilities[]:" + this.PowerManagementCapabilities.Length + "\r\n";
                V_Result += "PowerManagementSupported:" + this.PowerManagementSupported + "\r\n";
                V_Result += "RevisionLevel:" + this.RevisionLevel + "\r\n";
                V_Result += "SCSIBus:" + this.SCSIBus + "\r\n";
                V_Result += "SCSILogicalUnit:" + this.SCSILogicalUnit + "\r\n";
                V_Result += "SCSIPort:" + this.SCSIPort + "\r\n";
                V_Result += "SCSITargetId:" + this.SCSITargetId + "\r\n";
                V_Result += "SerialNumber:" + this.SerialNumber + "\r\n";
                V_Result += "Size:" + this.Size + "\r\n";
                V_Result += "Status:" + this.Status + "\r\n";
                V_Result += "StatusInfo:" + this.StatusInfo + "\r\n";
                V_Result += "SystemCreationClassName:" + this.SystemCreationClassName + "\r\n";
                V_Result += "SystemName:" + this.SystemName + "\r\n";
                // A Double is formatted with the current culture, so the decimal separator depends
                // on the machine's settings.
                V_Result += "TransferRate:" + this.TransferRate + "\r\n";
                V_Result += "VolumeName:" + this.VolumeName + "\r\n";
                V_Result += "VolumeSerialNumber:" + this.VolumeSerialNumber + "\r\n";
                return V_Result;
            }
        }

        /// <summary>
        /// Every member forwards to the private list, so ordering, duplicates and exceptions follow
        /// List&lt;T&gt;.
        /// </summary>
        public class Win32_CDROMDrive_Collection : ICollection<Win32_CDROMDrive>
        {
            private List<Win32_CDROMDrive> _Item;
            /// <summary>
            /// A read-only indexer; an index outside 0 to Count-1 throws
            /// ArgumentOutOfRangeException from the list.
            /// </summary>
            public Win32_CDROMDrive this[int index]
            {
                get { return this._Item[index]; }
            }

            /// <summary>
            /// The list is created here, so a new collection starts with Count 0 and never has a
            /// null backing list.
            /// </summary>
            public Win32_CDROMDrive_Collection()
            {
                this._Item = new List<Win32_CDROMDrive>();
            }

            #region ICollection<Win32_CDROMDrive> 成员

            /// <summary>
            /// Appends with no duplicate check, so adding the same record twice stores it twice.
            /// </summary>
            public void Add(Win32_CDROMDrive item)
            {
                this._Item.Add(item);
            }

            /// <summary>
            /// Empties the list; records already handed to callers are unaffected.
            /// </summary>
            public void Clear()
            {
                this._Item.Clear();
            }

            /// <summary>
            /// Matches by reference, because the record does not override Equals.
            /// </summary>
            public bool Contains(Win32_CDROMDrive item)
            {
                return this._Item.Contains(item);
            }

            /// <summary>
            /// Throws ArgumentException when the items do not fit after arrayIndex; for example,
            /// three records copied into an array of length 4 at index 2 fail, because only two
            /// slots remain.
            /// </summary>
            public void CopyTo(Win32_CDROMDrive[] array, int arrayIndex)
            {
                this._Item.CopyTo(array, arrayIndex);
            }

            public int Count
            {
                get { return this._Item.Count; }
            }

            /// <summary>
            /// Returns false because Add, Clear and Remove all modify the list.
            /// </summary>
            public bool IsReadOnly
            {
                get { return false; }
            }

            /// <summary>
            /// Removes only the first occurrence and returns false when the record is absent.
            /// </summary>
            public bool Remove(Win32_CDROMDrive item)
            {
                return this._Item.Remove(item);
            }

            #endregion

            #region IEnumerable<Win32_CDROMDrive> 成员

            /// <summary>
            /// The enumerator throws InvalidOperationException if the collection is changed during
            /// the enumeration.
            /// </summary>
            public System.Collections.Generic.IEnumerator<Win32_CDROMDrive> GetEnumerator()
            {
                return this._Item.GetEnumerator();
            }

            #endregion

            #region IEnumerable 成员

            /// <summary>
            /// Returns the same list enumerator as the generic version, so both interfaces give the
            /// same order.
            /// </summary>
            System.Collections.IEnumerator System.Collections.IEnumerable.GetEnumerator()
            {
                return this._Item.GetEnumerator();
            }

            #endregion
        }
    }
}
