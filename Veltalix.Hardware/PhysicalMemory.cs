using System;
using System.Management;
using System.Collections.Generic;

namespace Veltalix.Hardware
{
    public class PhysicalMemory
    {
        #region Class:Win32_PhysicalMemory
        /// <summary>
        /// Win32_PhysicalMemory class.
        /// <para>
        /// Represents one or more physical memory devices attached to this system unit .
        /// </para>
        /// </summary>
        public class Win32_PhysicalMemory
        {
            /// <summary>
            /// Label identifying the location of this physical memory .
            /// <para>
            /// Memory datatype: string<br/> 
            /// Memory access: Read-only<br/> 
            /// Null value: NULL
            /// </para>
            /// </summary>
            public string BankLabel;
            /// <summary>
            /// Size of the memory described, in bytes. This field can be used if the physical memory is separate from the package containing the processor or if the memory is upgradable.
            /// <para>
            /// Memory datatype: uint64<br/> 
            /// Memory access: Read-only<br/> 
            /// Null value: NULL
            /// <br/> Units → Bytes
            /// </para>
            /// </summary>
            public ulong Capacity;
            /// <summary>
            /// Short description of the object—a one-line string.
            /// <para>
            /// Memory datatype: string<br/> 
            /// Memory access: Read-only<br/> 
            /// Null value: NULL
            /// </para>
            /// </summary>
            public string Caption;
            /// <summary>
            /// Name of the first concrete class to appear in the inheritance chain used in the creation of an instance. When used with the other key properties of the class, the property allows all instances of this class and its subclasses to be uniquely identified.
            /// <para>
            /// Memory datatype: string<br/> 
            /// Memory access: Read-only<br/> 
            /// Null value: NULL
            /// </para>
            /// </summary>
            public string CreationClassName;
            /// <summary>
            /// Width, in bits, of the memory described . For non-parity memory, the width is the same as the memory's data width . For example, both the data width and the device width of non-parity memory is 64. For 64-bit parity memory using x8 (by 8) devices, however, the value of this property is 72.
            /// <para>
            /// Memory datatype: uint16<br/> 
            /// Memory access: Read-only<br/> 
            /// Null value: NULL
            /// </para>
            /// </summary>
            public ushort DataWidth;
            /// <summary>
            /// Description of the object.
            /// <para>
            /// Memory datatype: string<br/> 
            /// Memory access: Read-only<br/> 
            /// Null value: NULL
            /// </para>
            /// </summary>
            public string Description;
            /// <summary>
            /// Label of the connector or "slot" where the memory described is located. 
            /// <para>
            /// Memory datatype: string<br/> 
            /// Memory access: Read-only<br/> 
            /// Null value: NULL
            /// </para>
            /// </summary>
            public string DeviceLocator;
            /// <summary>
            /// Physical form of this physical memory.
            /// <para>
            /// Memory datatype: uint16<br/> 
            /// Memory access: Read-only<br/> 
            /// Null value: NULL
            /// <br/> 1 → Other
            /// <br/> 2 → Unknown
            /// <br/> 3 → SIMM
            /// <br/> 4 → SIP
            /// <br/> 5 → Chip
            /// <br/> 6 → DIP
            /// <br/> 7 → ZIP
            /// <br/> 8 → Proprietary Card
            /// <br/> 9 → DIMM
            /// <br/> 10 → TSOP
            /// <br/> 11 → Row of chips
            /// <br/> 12 → RIMM
            /// <br/> 13 → SODIMM
            /// <br/> 14 → SRIMM
            /// <br/> 15 → FB-DIMM
            /// </para>
            /// </summary>
            public ushort FormFactor;
            /// <summary>
            /// TRUE if the memory can be removed without removing power from the system unit
            /// <para>
            /// Memory datatype: boolean<br/> 
            /// Memory access: Read-only<br/> 
            /// Null value: NULL
            /// </para>
            /// </summary>
            public bool HotSwappable;
            /// <summary>
            /// Date that the object was installed.
            /// <para>
            /// Memory datatype: datetime<br/> 
            /// Memory access: Read-only<br/> 
            /// Null value: NULL
            /// </para>
            /// </summary>
            public DateTime InstallDate;
            /// <summary>
            /// Number of adjacent memory locations that must be accessed in order to achieve the data width. 
            /// <para>
            /// Memory datatype: uint16<br/> 
            /// Memory access: Read-only<br/> 
            /// Null value: NULL
            /// </para>
            /// </summary>
            public ushort InterleaveDataDepth;
            /// <summary>
            /// Position of this interleaved memory in a group of memory devices. Data is stored sequentially among the devices in a group starting with position 1 and ending with position n, where n is the number of memory devices in the group. For example, a six-way interleaved memory group uses positions 1, 2, 3, 4, 5, and 6 in the group to store sequential words of data.
            /// <para>
            /// Memory datatype: uint32<br/> 
            /// Memory access: Read-only<br/> 
            /// Null value: NULL
            /// </para>
            /// </summary>
            public uint InterleavePosition;
            /// <summary>
            /// Name of the manufacturer of this physical memory.
            /// <para>
            /// Memory datatype: string<br/> 
            /// Memory access: Read-only<br/> 
            /// Null value: NULL
            /// </para>
            /// </summary>
            public string Manufacturer;
            /// <summary>
            /// Type of physical memory described.
            /// <para>
            /// Memory datatype: uint16<br/> 
            /// Memory access: Read-only<br/> 
            /// Null value: NULL
            /// <br/> 1 → Other
            /// <br/> 2 → Unknown
            /// <br/> 3 → DRAM
            /// <br/> 4 → Synchronous DRAM
            /// <br/> 5 → Cache DRAM
            /// <br/> 6 → EDO
            /// <br/> 7 → EDRAM
            /// <br/> 8 → VRAM
            /// <br/> 9 → SRAM
            /// <br/> 10 → RAM
            /// <br/> 11 → ROM
            /// <br/> 12 → Flash
            /// <br/> 13 → EEPROM
            /// <br/> 14 → FEPROM
            /// <br/> 15 → EPROM
            /// <br/> 16 → CDRAM
            /// <br/> 17 → 3DRAM
            /// <br/> 18 → SDRAM
            /// <br/> 19 → SGRAM
            /// <br/> 20 → RDRAM
            /// <br/> 21 → DDR
            /// <br/> 22 → DDR-2
            /// <br/> 23 → DDR-2 FB-DIMM
            /// <br/> 24 → Not Used
            /// <br/> 25 → Not Used
            /// <br/> 26 → DDR-3
            /// </para>
            /// </summary>
            public ushort MemoryType;
            /// <summary>
            /// Name by which the physical memory is known.
            /// <para>
            /// Memory datatype: string<br/> 
            /// Memory access: Read-only<br/> 
            /// Null value: NULL
            /// </para>
            /// </summary>
            public string Model;
            /// <summary>
            /// Label by which the object is known. When subclassed, the property can be overridden to be a key property.
            /// <para>
            /// Memory datatype: string<br/> 
            /// Memory access: Read-only<br/> 
            /// Null value: NULL
            /// </para>
            /// </summary>
            public string Name;
            /// <summary>
            /// Product information that can be used to distinguish one memory device from another.
            /// <para>
            /// Memory datatype: string<br/> 
            /// Memory access: Read-only<br/> 
            /// Null value: NULL
            /// </para>
            /// </summary>
            public string OtherIdentifyingInfo;
            /// <summary>
            /// Part number assigned by the manufacturer to help identify the physical memory.
            /// <para>
            /// Memory datatype: string<br/> 
            /// Memory access: Read-only<br/> 
            /// Null value: NULL
            /// </para>
            /// </summary>
            public string PartNumber;
            /// <summary>
            /// Position of the memory in a row of components . For example, this property is set to 0 if no ordering is present, or to the least significant bit (LSB) in the case of ordered bits. For 8-bit memories, the property is set to n, where the memory's LSB is bit n in an 8n sequence of data words . For 16-bit memories, n is set to n/2.
            /// <para>
            /// Memory datatype: uint32<br/> 
            /// Memory access: Read-only<br/> 
            /// Null value: NULL
            /// </para>
            /// </summary>
            public uint PositionInRow;
            /// <summary>
            /// TRUE if this device is plugged in.
            /// <para>
            /// Memory datatype: boolean<br/> 
            /// Memory access: Read-only<br/> 
            /// Null value: NULL
            /// </para>
            /// </summary>
            public bool PoweredOn;
            /// <summary>
            /// TRUE if this device can be removed from the system unit.
            /// <para>
            /// Memory datatype: boolean<br/> 
            /// Memory access: Read-only<br/> 
            /// Null value: NULL
            /// </para>
            /// </summary>
            public bool Removable;
            /// <summary>
            /// TRUE if this unit can be removed and replaced with a physically different unit.
            /// <para>
            /// Memory datatype: boolean<br/> 
            /// Memory access: Read-only<br/> 
            /// Null value: NULL
            /// </para>
            /// </summary>
            public bool Replaceable;
            /// <summary>
            /// Manufacturer's serial number of the memory device. This is available on implementations that support the System Management BIOS Specification.
            /// <para>
            /// Memory datatype: string<br/> 
            /// Memory access: Read-only<br/> 
            /// Null value: NULL
            /// </para>
            /// </summary>
            public string SerialNumber;
            /// <summary>
            /// SKU number of the system unit . The stock keeping unit number is available on implementations that support the System Management BIOS Specification.
            /// <para>
            /// Memory datatype: string<br/> 
            /// Memory access: Read-only<br/> 
            /// Null value: NULL
            /// </para>
            /// </summary>
            public string SKU;
            /// <summary>
            /// Minimum time, in nanoseconds, that separates two successive operations at different addresses. The speed often falls between 40 and 70 ns with typical wait times between 70 and 100 ns. The lower the speed, the faster the memory.
            /// <para>
            /// Memory datatype: uint32<br/> 
            /// Memory access: Read-only<br/> 
            /// Null value: NULL
            /// <br/> Units → Nanoseconds (ns)
            /// </para>
            /// </summary>
            public uint Speed;
            /// <summary>
            /// Current status of the object . This property is inherited from CIM_ManagedSystemElement.
            /// <para>
            /// Memory datatype: string<br/> 
            /// Memory access: Read-only<br/> 
            /// Null value: NULL
            /// </para>
            /// </summary>
            public string Status;
            /// <summary>
            /// Tag is a label that is attached to this physical memory.
            /// <para>
            /// Memory datatype: string<br/> 
            /// Memory access: Read-only<br/> 
            /// Null value: NULL
            /// </para>
            /// </summary>
            public string Tag;
            /// <summary>
            /// Total width, in bits, of the memory described, including any check or error bits . If there are no error bits, this property value is the same value as the DataWidth property.
            /// <para>
            /// Memory datatype: uint16<br/> 
            /// Memory access: Read-only<br/> 
            /// Null value: NULL
            /// </para>
            /// </summary>
            public ushort TotalWidth;
            /// <summary>
            /// Specifies the technology supported by this memory.
            /// <para>
            /// Memory datatype: uint16<br/> 
            /// Memory access: Read-only<br/> 
            /// Null value: NULL
            /// <br/> 1 → Reserved
            /// <br/> 2 → Other
            /// <br/> 4 → Unknown
            /// <br/> 8 → Fast-paged
            /// <br/> 16 → Static column
            /// <br/> 32 → Pseudo-static
            /// <br/> 64 → RAMBUS
            /// <br/> 128 → Synchronous
            /// <br/> 256 → CMOS
            /// <br/> 512 → EDO
            /// <br/> 1024 → Window DRAM
            /// <br/> 2048 → Cache DRAM
            /// <br/> 4096 → Non-volatile
            /// </para>
            /// </summary>
            public ushort TypeDetail;
            /// <summary>
            /// Version of the physical memory.
            /// <para>
            /// Memory datatype: string<br/> 
            /// Memory access: Read-only<br/> 
            /// Null value: NULL
            /// </para>
            /// </summary>
            public string Version;
            /// <returns>属性列表以字符串显示</returns>
            public override string ToString()
            {
                string s = "";
                s = s + "BankLabel:" + this.BankLabel + "\r\n";
                s = s + "Capacity:" + this.Capacity + "\r\n";
                s = s + "Caption:" + this.Caption + "\r\n";
                s = s + "CreationClassName:" + this.CreationClassName + "\r\n";
                s = s + "DataWidth:" + this.DataWidth + "\r\n";
                s = s + "Description:" + this.Description + "\r\n";
                s = s + "DeviceLocator:" + this.DeviceLocator + "\r\n";
                s = s + "FormFactor:" + this.FormFactor + "\r\n";
                s = s + "HotSwappable:" + this.HotSwappable + "\r\n";
                s = s + "InstallDate:" + this.InstallDate + "\r\n";
                s = s + "InterleaveDataDepth:" + this.InterleaveDataDepth + "\r\n";
                s = s + "InterleavePosition:" + this.InterleavePosition + "\r\n";
                s = s + "Manufacturer:" + this.Manufacturer + "\r\n";
                s = s + "MemoryType:" + this.MemoryType + "\r\n";
                s = s + "Model:" + this.Model + "\r\n";
                s = s + "Name:" + this.Name + "\r\n";
                s = s + "OtherIdentifyingInfo:" + this.OtherIdentifyingInfo + "\r\n";
                s = s + "PartNumber:" + this.PartNumber + "\r\n";
                s = s + "PositionInRow:" + this.PositionInRow + "\r\n";
                s = s + "PoweredOn:" + this.PoweredOn + "\r\n";
                s = s + "Removable:" + this.Removable + "\r\n";
                s = s + "Replaceable:" + this.Replaceable + "\r\n";
                s = s + "SerialNumber:" + this.SerialNumber + "\r\n";
                s = s + "SKU:" + this.SKU + "\r\n";
                s = s + "Speed:" + this.Speed + "\r\n";
                s = s + "Status:" + this.Status + "\r\n";
                s = s + "Tag:" + this.Tag + "\r\n";
                s = s + "TotalWidth:" + this.TotalWidth + "\r\n";
                s = s + "TypeDetail:" + this.TypeDetail + "\r\n";
                s = s + "Version:" + this.Version + "\r\n";
                return s;
            }
        }
        #endregion
        #region Class:Win32_PhysicalMemory_Collection
        /// <summary>
        /// Win32_PhysicalMemory集合
        /// </summary>
        public class Win32_PhysicalMemory_Collection : ICollection<Win32_PhysicalMemory>
        {
            List<Win32_PhysicalMemory> _Item;
            /// <summary>
            /// 指定索引对应的 Win32_PhysicalMemory 实例
            /// </summary>
            public Win32_PhysicalMemory this[int index]
            {
                get
                {
                    return _Item[index];
                }
            }
            /// <summary>
            /// Win32_PhysicalMemory集合
            /// </summary>
            public Win32_PhysicalMemory_Collection()
            {
                _Item = new System.Collections.Generic.List<Win32_PhysicalMemory>();
            }

            public void Add(Win32_PhysicalMemory item)
            {
                _Item.Add(item);
            }

            public void Clear()
            {
                _Item.Clear();
            }

            public bool Contains(Win32_PhysicalMemory item)
            {
                return _Item.Contains(item);
            }

            public void CopyTo(Win32_PhysicalMemory[] array, int arrayIndex)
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

            public bool Remove(Win32_PhysicalMemory item)
            {
                return _Item.Remove(item);
            }

            public System.Collections.Generic.IEnumerator<Win32_PhysicalMemory> GetEnumerator()
            {
                return _Item.GetEnumerator();
            }
            System.Collections.IEnumerator System.Collections.IEnumerable.GetEnumerator()
            {
                return _Item.GetEnumerator();
            }
        }
        #endregion
        #region GetWin32Collections

        /// <summary>
        /// 物理内存:Win32_PhysicalMemory
        /// </summary>
        /// <returns>Win32_PhysicalMemory集合</returns>
        public static Win32_PhysicalMemory_Collection GetWin32PhysicalMemorys()
        {
            Win32_PhysicalMemory_Collection coll = new Win32_PhysicalMemory_Collection();
            ManagementClass mc = new ManagementClass("Win32_PhysicalMemory");
            ManagementObjectCollection moc = mc.GetInstances();
            foreach (ManagementObject mo in moc)
            {
                Win32_PhysicalMemory s = new Win32_PhysicalMemory();
                s.BankLabel = mo.Properties["BankLabel"].Value != null ? (string)mo.Properties["BankLabel"].Value : "";
                s.Capacity = (ulong)(mo.Properties["Capacity"].Value != null ? (ulong)mo.Properties["Capacity"].Value : 0);
                s.Caption = mo.Properties["Caption"].Value != null ? (string)mo.Properties["Caption"].Value : "";
                s.CreationClassName = mo.Properties["CreationClassName"].Value != null ? (string)mo.Properties["CreationClassName"].Value : "";
                s.DataWidth = (ushort)(mo.Properties["DataWidth"].Value != null ? (ushort)mo.Properties["DataWidth"].Value : 0);
                s.Description = mo.Properties["Description"].Value != null ? (string)mo.Properties["Description"].Value : "";
                s.DeviceLocator = mo.Properties["DeviceLocator"].Value != null ? (string)mo.Properties["DeviceLocator"].Value : "";
                s.FormFactor = (ushort)(mo.Properties["FormFactor"].Value != null ? (ushort)mo.Properties["FormFactor"].Value : 0);
                s.HotSwappable = mo.Properties["HotSwappable"].Value != null ? (bool)mo.Properties["HotSwappable"].Value : false;
                s.InstallDate = mo.Properties["InstallDate"].Value != null ? ManagementDateTimeConverter.ToDateTime((string)mo.Properties["InstallDate"].Value) : DateTime.Parse("1990-01-01");
                s.InterleaveDataDepth = (ushort)(mo.Properties["InterleaveDataDepth"].Value != null ? (ushort)mo.Properties["InterleaveDataDepth"].Value : 0);
                s.InterleavePosition = (uint)(mo.Properties["InterleavePosition"].Value != null ? (uint)mo.Properties["InterleavePosition"].Value : 0);
                s.Manufacturer = mo.Properties["Manufacturer"].Value != null ? (string)mo.Properties["Manufacturer"].Value : "";
                s.MemoryType = (ushort)(mo.Properties["MemoryType"].Value != null ? (ushort)mo.Properties["MemoryType"].Value : 0);
                s.Model = mo.Properties["Model"].Value != null ? (string)mo.Properties["Model"].Value : "";
                s.Name = mo.Properties["Name"].Value != null ? (string)mo.Properties["Name"].Value : "";
                s.OtherIdentifyingInfo = mo.Properties["OtherIdentifyingInfo"].Value != null ? (string)mo.Properties["OtherIdentifyingInfo"].Value : "";
                s.PartNumber = mo.Properties["PartNumber"].Value != null ? (string)mo.Properties["PartNumber"].Value : "";
                s.PositionInRow = (uint)(mo.Properties["PositionInRow"].Value != null ? (uint)mo.Properties["PositionInRow"].Value : 0);
                s.PoweredOn = mo.Properties["PoweredOn"].Value != null ? (bool)mo.Properties["PoweredOn"].Value : false;
                s.Removable = mo.Properties["Removable"].Value != null ? (bool)mo.Properties["Removable"].Value : false;
                s.Replaceable = mo.Properties["Replaceable"].Value != null ? (bool)mo.Properties["Replaceable"].Value : false;
                s.SerialNumber = mo.Properties["SerialNumber"].Value != null ? (string)mo.Properties["SerialNumber"].Value : "";
                s.SKU = mo.Properties["SKU"].Value != null ? (string)mo.Properties["SKU"].Value : "";
                s.Speed = (uint)(mo.Properties["Speed"].Value != null ? (uint)mo.Properties["Speed"].Value : 0);
                s.Status = mo.Properties["Status"].Value != null ? (string)mo.Properties["Status"].Value : "";
                s.Tag = mo.Properties["Tag"].Value != null ? (string)mo.Properties["Tag"].Value : "";
                s.TotalWidth = (ushort)(mo.Properties["TotalWidth"].Value != null ? (ushort)mo.Properties["TotalWidth"].Value : 0);
                s.TypeDetail = (ushort)(mo.Properties["TypeDetail"].Value != null ? (ushort)mo.Properties["TypeDetail"].Value : 0);
                s.Version = mo.Properties["Version"].Value != null ? (string)mo.Properties["Version"].Value : "";
                coll.Add(s);
            }
            return coll;
        }
        #endregion
    }
}
