using System;
using System.Management;
using System.Collections.Generic;

namespace Veltalix.Hardware
{
    public class PointingDevice
    {
        #region Class:Win32_PointingDevice
        /// <summary>
        /// Win32_PointingDevice class.
        /// <para>
        /// Represents the attributes of a pointing device.
        /// </para>
        /// </summary>
        public class Win32_PointingDevice
        {
            /// <summary>
            /// Availability and status of the device.
            /// <para>
            /// Memory datatype: uint16<br/> 
            /// Memory access: Read-only<br/> 
            /// Null value: NULL
            /// <br/> 1 → Other
            /// <br/> 2 → Unknown
            /// <br/> 3 → Running/Full Power
            /// <br/> 4 → Warning
            /// <br/> 5 → In Test
            /// <br/> 6 → Not Applicable
            /// <br/> 7 → Power Off
            /// <br/> 8 → Off Line
            /// <br/> 9 → Off Duty
            /// <br/> 10 → Degraded
            /// <br/> 11 → Not Installed
            /// <br/> 12 → Install Error
            /// <br/> 13 → Power Save—Unknown
            /// <br/> 14 → Power Save—Low Power Mode
            /// <br/> 15 → Power Save—Standby
            /// </para>
            /// </summary>
            public ushort Availability;
            /// <summary>
            /// Short description of the object a one-line string. This property is inherited from CIM_ManagedSystemElement.
            /// <para>
            /// Memory datatype: string<br/> 
            /// Memory access: Read-only<br/> 
            /// Null value: NULL
            /// </para>
            /// </summary>
            public string Caption;
            /// <summary>
            /// Microsoft Win32 configuration manager error code.
            /// <para>
            /// Memory datatype: uint32<br/> 
            /// Memory access: Read-only<br/> 
            /// Null value: NULL
            /// <br/> 0 → This device is working properly.
            /// <br/> 1 → This device is not configured correctly.
            /// <br/> 2 → Windows cannot load the driver for this device.
            /// <br/> 3 → Driver for this device might be corrupted, or the system may be low on memory or other resources.
            /// <br/> 4 → This device is not working properly. One of its drivers or the registry might be corrupted.
            /// <br/> 5 → Driver for this device needs a resource that Windows cannot manage.
            /// <br/> 6 → Boot configuration for this device conflicts with other devices.
            /// <br/> 7 → Cannot filter.
            /// <br/> 8 → Driver loader for the device is missing.
            /// <br/> 9 → This device is not working properly because the controlling firmware is reporting the resources for the device incorrectly.
            /// <br/> 10 → This device cannot start.
            /// <br/> 11 → This device failed.
            /// <br/> 12 → This device cannot find enough free resources that it can use.
            /// <br/> 13 → Windows cannot verify this device's resources.
            /// <br/> 14 → This device cannot work properly until you restart your computer.
            /// <br/> 15 → This device is not working properly because there is probably a re-enumeration problem.
            /// <br/> 16 → Windows cannot identify all the resources this device uses.
            /// <br/> 17 → This device is asking for an unknown resource type.
            /// <br/> 18 → Reinstall the drivers for this device.
            /// <br/> 19 → Failure using the VxD loader.
            /// <br/> 20 → Registry might be corrupted.
            /// <br/> 21 → System failure. If changing the device driver is ineffective, see the hardware documentation. Windows is removing the device.
            /// <br/> 22 → Device is disabled.
            /// <br/> 23 → System failure. If changing the device driver is ineffective, see the hardware documentation.
            /// <br/> 24 → Device is not present, not working properly, or does not have all its drivers installed.
            /// <br/> 25 → Windows is still setting up this device.
            /// <br/> 26 → Windows is still setting up this device.
            /// <br/> 27 → Device does not have valid log configuration.
            /// <br/> 28 → Device drivers are not installed.
            /// <br/> 29 → Device is disabled. The device firmware did not provide the required resources.
            /// <br/> 30 → Device is using an Interrupt Request (IRQ) resource that another device is using.
            /// <br/> 31 → Device is not working properly. Windows cannot load the required device drivers.
            /// </para>
            /// </summary>
            public uint ConfigManagerErrorCode;
            /// <summary>
            /// If TRUE, the device is using a user-defined configuration.
            /// <para>
            /// Memory datatype: boolean<br/> 
            /// Memory access: Read-only<br/> 
            /// Null value: NULL
            /// </para>
            /// </summary>
            public bool ConfigManagerUserConfig;
            /// <summary>
            /// Name of the first concrete class to appear in the inheritance chain used in the creation of an instance. When used with the other key properties of the class, this property allows all instances of this class and its subclasses to be uniquely identified.
            /// <para>
            /// Memory datatype: string<br/> 
            /// Memory access: Read-only<br/> 
            /// Null value: NULL
            /// </para>
            /// </summary>
            public string CreationClassName;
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
            /// Unique identifier of the pointing device.
            /// <para>
            /// Memory datatype: string<br/> 
            /// Memory access: Read-only<br/> 
            /// Null value: NULL
            /// </para>
            /// </summary>
            public string DeviceID;
            /// <summary>
            /// Type of interface used by the device to connect to the computer.
            /// <para>
            /// Memory datatype: uint16<br/> 
            /// Memory access: Read-only<br/> 
            /// Null value: NULL
            /// <br/> 1 → Other
            /// <br/> 2 → Unknown
            /// <br/> 3 → Serial
            /// <br/> 4 → PS/2
            /// <br/> 5 → Infrared
            /// <br/> 6 → HP-HIL
            /// <br/> 7 → Bus Mouse
            /// <br/> 8 → ADB (Apple Desktop Bus)
            /// <br/> 160 → Bus Mouse DB-9
            /// <br/> 161 → Bus Mouse Micro DIN
            /// <br/> 162 → USB
            /// </para>
            /// </summary>
            public ushort DeviceInterface;
            /// <summary>
            /// Maximum mouse speed above which the mouse response is twice as fast. This speed is measured in mickeys / s.
            /// <para>
            /// Memory datatype: uint32<br/> 
            /// Memory access: Read-only<br/> 
            /// Null value: NULL
            /// </para>
            /// </summary>
            public uint DoubleSpeedThreshold;
            /// <summary>
            /// Result of the last clearing of error.
            /// <para>
            /// Memory datatype: boolean<br/> 
            /// Memory access: Read-only<br/> 
            /// Null value: NULL
            /// </para>
            /// </summary>
            public bool ErrorCleared;
            /// <summary>
            /// More information about an error recorded for a logical device. To request LastErrorCode , use LastErrorCode .
            /// <para>
            /// Memory datatype: string<br/> 
            /// Memory access: Read-only<br/> 
            /// Null value: NULL
            /// </para>
            /// </summary>
            public string ErrorDescription;
            /// <summary>
            /// Orientation of the pointing device, indicating whether left- or right-handed.
            /// <para>
            /// Memory datatype: uint16<br/> 
            /// Memory access: Read-only<br/> 
            /// Null value: NULL
            /// <br/> 1 → Other
            /// <br/> 2 → Unknown
            /// <br/> 3 → Right-Handed Operation
            /// <br/> 4 → Left-Handed Operation
            /// </para>
            /// </summary>
            public ushort Handedness;
            /// <summary>
            /// Type of the pointing device.
            /// <para>
            /// Memory datatype: string<br/> 
            /// Memory access: Read-only<br/> 
            /// Null value: NULL
            /// </para>
            /// </summary>
            public string HardwareType;
            /// <summary>
            /// Name of the information file (INF) used during operating system detection of devices to install the proper device driver for this device.
            /// <para>
            /// Memory datatype: string<br/> 
            /// Memory access: Read-only<br/> 
            /// Null value: NULL
            /// </para>
            /// </summary>
            public string InfFileName;
            /// <summary>
            /// Name of the section in the Information file (INF) that was used to install the device.
            /// <para>
            /// Memory datatype: string<br/> 
            /// Memory access: Read-only<br/> 
            /// Null value: NULL
            /// </para>
            /// </summary>
            public string InfSection;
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
            /// For the hardware platform that is using the Advanced Configuration and Power Interface (ACPI) standard, indicates if the device is disabled to not be power managed.
            /// <para>
            /// Memory datatype: boolean<br/> 
            /// Memory access: Read-only<br/> 
            /// Null value: NULL
            /// </para>
            /// </summary>
            public bool IsLocked;
            /// <summary>
            /// Last error code reported by the logical device.
            /// <para>
            /// Memory datatype: uint32<br/> 
            /// Memory access: Read-only<br/> 
            /// Null value: NULL
            /// </para>
            /// </summary>
            public uint LastErrorCode;
            /// <summary>
            /// Name of the pointing device manufacturer.
            /// <para>
            /// Memory datatype: string<br/> 
            /// Memory access: Read-only<br/> 
            /// Null value: NULL
            /// </para>
            /// </summary>
            public string Manufacturer;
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
            /// Buttons on the pointing device.
            /// <para>
            /// Memory datatype: uint8<br/> 
            /// Memory access: Read-only<br/> 
            /// Null value: NULL
            /// </para>
            /// </summary>
            public byte NumberOfButtons;
            /// <summary>
            /// Windows Plug and Play device identifier of the logical device. An example of a PNP device identifier is Root\PNP0500\0.
            /// <para>
            /// Memory datatype: string<br/> 
            /// Memory access: Read-only<br/> 
            /// Null value: NULL
            /// </para>
            /// </summary>
            public string PNPDeviceID;
            /// <summary>
            /// Type of pointing device used on the computer.
            /// <para>
            /// Memory datatype: uint16<br/> 
            /// Memory access: Read-only<br/> 
            /// Null value: NULL
            /// <br/> 1 → Other
            /// <br/> 2 → Unknown
            /// <br/> 3 → Mouse
            /// <br/> 4 → Track Ball
            /// <br/> 5 → Track Point
            /// <br/> 6 → Glide Point
            /// <br/> 7 → Touch Pad
            /// <br/> 8 → Touch Screen
            /// <br/> 9 → Mouse—Optical Sensor
            /// </para>
            /// </summary>
            public ushort PointingType;
            /// <summary>
            /// Array of the specific power-related capabilities of a logical device.
            /// <para>
            /// Memory datatype: uint16[]<br/> 
            /// Memory access: Read-only<br/> 
            /// Null value: NULL
            /// <br/> 0 → Unknown
            /// <br/> 1 → Not Supported
            /// <br/> 2 → Disabled
            /// <br/> 3 → Enabled
            /// <br/> 4 → Power Saving Modes Entered Automatically
            /// <br/> 5 → Power State Settable
            /// <br/> 6 → Power Cycling Supported
            /// <br/> 7 → Timed Power On Supported
            /// <br/> 8 → 9-255 → DMTF Reserved
            /// <br/> 65535 → Vendor specific
            /// </para>
            /// </summary>
            public ushort[] PowerManagementCapabilities;
            /// <summary>
            /// If TRUE, the device can be power-managed (can be put into suspend mode, and so on). The property does not indicate that power management features are currently enabled, only that the logical device is capable of power management.
            /// <para>
            /// Memory datatype: boolean<br/> 
            /// Memory access: Read-only<br/> 
            /// Null value: NULL
            /// </para>
            /// </summary>
            public bool PowerManagementSupported;
            /// <summary>
            /// Maximum mouse speed at which mouse response is four times as fast.
            /// <para>
            /// Memory datatype: uint32<br/> 
            /// Memory access: Read-only<br/> 
            /// Null value: NULL
            /// </para>
            /// </summary>
            public uint QuadSpeedThreshold;
            /// <summary>
            /// Mouse resolution in counts per inch (cpi) .
            /// <para>
            /// Memory datatype: uint32<br/> 
            /// Memory access: Read-only<br/> 
            /// Null value: NULL
            /// </para>
            /// </summary>
            public uint Resolution;
            /// <summary>
            /// Number of (mouse signal) samples per second that the port processes.
            /// <para>
            /// Memory datatype: uint32<br/> 
            /// Memory access: Read-only<br/> 
            /// Null value: NULL
            /// </para>
            /// </summary>
            public uint SampleRate;
            /// <summary>
            /// Current status of the object. Various operational and nonoperational statuses can be defined. This property is inherited from CIM_ManagedSystemElement.
            /// <para>
            /// Memory datatype: string<br/> 
            /// Memory access: Read-only<br/> 
            /// Null value: NULL
            /// <br/> OK
            /// <br/> Error
            /// <br/> Degraded
            /// <br/> Unknown
            /// <br/> Pred Fail
            /// <br/> Starting
            /// <br/> Stopping
            /// <br/> Service
            /// <br/> Stressed
            /// <br/> NonRecover
            /// <br/> No Contact
            /// <br/> Lost Comm
            /// </para>
            /// </summary>
            public string Status;
            /// <summary>
            /// Subset of values indicating the current state of the logical device.
            /// <para>
            /// Memory datatype: uint16<br/> 
            /// Memory access: Read-only<br/> 
            /// Null value: NULL
            /// <br/> 1 → Other
            /// <br/> 2 → Unknown
            /// <br/> 3 → Enabled
            /// <br/> 4 → Disabled
            /// <br/> 5 → Not Applicable
            /// </para>
            /// </summary>
            public ushort StatusInfo;
            /// <summary>
            /// Relationship between the mouse movement and the mouse speed on the display.
            /// <para>
            /// Memory datatype: uint32<br/> 
            /// Memory access: Read-only<br/> 
            /// Null value: NULL
            /// </para>
            /// </summary>
            public uint Synch;
            /// <summary>
            /// Name of the object's scoping system.
            /// <para>
            /// Memory datatype: string<br/> 
            /// Memory access: Read-only<br/> 
            /// Null value: NULL
            /// </para>
            /// </summary>
            public string SystemCreationClassName;
            /// <summary>
            /// Host name of the management domain. This property is used to ensure unique scoping of computer systems within a management domain and where the name must not collide across host name spaces.
            /// <para>
            /// Memory datatype: string<br/> 
            /// Memory access: Read-only<br/> 
            /// Null value: NULL
            /// </para>
            /// </summary>
            public string SystemName;
            /// <returns>属性列表以字符串显示</returns>
            public override string ToString()
            {
                string s = "";
                s = s + "Availability:" + this.Availability + "\r\n";
                s = s + "Caption:" + this.Caption + "\r\n";
                s = s + "ConfigManagerErrorCode:" + this.ConfigManagerErrorCode + "\r\n";
                s = s + "ConfigManagerUserConfig:" + this.ConfigManagerUserConfig + "\r\n";
                s = s + "CreationClassName:" + this.CreationClassName + "\r\n";
                s = s + "Description:" + this.Description + "\r\n";
                s = s + "DeviceID:" + this.DeviceID + "\r\n";
                s = s + "DeviceInterface:" + this.DeviceInterface + "\r\n";
                s = s + "DoubleSpeedThreshold:" + this.DoubleSpeedThreshold + "\r\n";
                s = s + "ErrorCleared:" + this.ErrorCleared + "\r\n";
                s = s + "ErrorDescription:" + this.ErrorDescription + "\r\n";
                s = s + "Handedness:" + this.Handedness + "\r\n";
                s = s + "HardwareType:" + this.HardwareType + "\r\n";
                s = s + "InfFileName:" + this.InfFileName + "\r\n";
                s = s + "InfSection:" + this.InfSection + "\r\n";
                s = s + "InstallDate:" + this.InstallDate + "\r\n";
                s = s + "IsLocked:" + this.IsLocked + "\r\n";
                s = s + "LastErrorCode:" + this.LastErrorCode + "\r\n";
                s = s + "Manufacturer:" + this.Manufacturer + "\r\n";
                s = s + "Name:" + this.Name + "\r\n";
                s = s + "NumberOfButtons:" + this.NumberOfButtons + "\r\n";
                s = s + "PNPDeviceID:" + this.PNPDeviceID + "\r\n";
                s = s + "PointingType:" + this.PointingType + "\r\n";
                s = s + "PowerManagementCapabilities[]:" + this.PowerManagementCapabilities.Length + "\r\n";
                s = s + "PowerManagementSupported:" + this.PowerManagementSupported + "\r\n";
                s = s + "QuadSpeedThreshold:" + this.QuadSpeedThreshold + "\r\n";
                s = s + "Resolution:" + this.Resolution + "\r\n";
                s = s + "SampleRate:" + this.SampleRate + "\r\n";
                s = s + "Status:" + this.Status + "\r\n";
                s = s + "StatusInfo:" + this.StatusInfo + "\r\n";
                s = s + "Synch:" + this.Synch + "\r\n";
                s = s + "SystemCreationClassName:" + this.SystemCreationClassName + "\r\n";
                s = s + "SystemName:" + this.SystemName + "\r\n";
                return s;
            }
        }
        #endregion
        #region Class:Win32_PointingDevice_Collection
        /// <summary>
        /// Win32_PointingDevice集合
        /// </summary>
        public class Win32_PointingDevice_Collection : ICollection<Win32_PointingDevice>
        {
            List<Win32_PointingDevice> _Item;
            /// <summary>
            /// 指定索引对应的 Win32_PointingDevice 实例
            /// </summary>
            public Win32_PointingDevice this[int index]
            {
                get
                {
                    return _Item[index];
                }
            }
            /// <summary>
            /// Win32_PointingDevice集合
            /// </summary>
            public Win32_PointingDevice_Collection()
            {
                _Item = new System.Collections.Generic.List<Win32_PointingDevice>();
            }

            public void Add(Win32_PointingDevice item)
            {
                _Item.Add(item);
            }

            public void Clear()
            {
                _Item.Clear();
            }

            public bool Contains(Win32_PointingDevice item)
            {
                return _Item.Contains(item);
            }

            public void CopyTo(Win32_PointingDevice[] array, int arrayIndex)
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

            public bool Remove(Win32_PointingDevice item)
            {
                return _Item.Remove(item);
            }

            public System.Collections.Generic.IEnumerator<Win32_PointingDevice> GetEnumerator()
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
        /// 指点设备:Win32_PointingDevice
        /// </summary>
        /// <returns>Win32_PointingDevice集合</returns>
        public static Win32_PointingDevice_Collection GetWin32PointingDevices()
        {
            Win32_PointingDevice_Collection coll = new Win32_PointingDevice_Collection();
            ManagementClass mc = new ManagementClass("Win32_PointingDevice");
            ManagementObjectCollection moc = mc.GetInstances();
            foreach (ManagementObject mo in moc)
            {
                Win32_PointingDevice s = new Win32_PointingDevice();
                s.Availability = (ushort)(mo.Properties["Availability"].Value != null ? (ushort)mo.Properties["Availability"].Value : 0);
                s.Caption = mo.Properties["Caption"].Value != null ? (string)mo.Properties["Caption"].Value : "";
                s.ConfigManagerErrorCode = (uint)(mo.Properties["ConfigManagerErrorCode"].Value != null ? (uint)mo.Properties["ConfigManagerErrorCode"].Value : 0);
                s.ConfigManagerUserConfig = mo.Properties["ConfigManagerUserConfig"].Value != null ? (bool)mo.Properties["ConfigManagerUserConfig"].Value : false;
                s.CreationClassName = mo.Properties["CreationClassName"].Value != null ? (string)mo.Properties["CreationClassName"].Value : "";
                s.Description = mo.Properties["Description"].Value != null ? (string)mo.Properties["Description"].Value : "";
                s.DeviceID = mo.Properties["DeviceID"].Value != null ? (string)mo.Properties["DeviceID"].Value : "";
                s.DeviceInterface = (ushort)(mo.Properties["DeviceInterface"].Value != null ? (ushort)mo.Properties["DeviceInterface"].Value : 0);
                s.DoubleSpeedThreshold = (uint)(mo.Properties["DoubleSpeedThreshold"].Value != null ? (uint)mo.Properties["DoubleSpeedThreshold"].Value : 0);
                s.ErrorCleared = mo.Properties["ErrorCleared"].Value != null ? (bool)mo.Properties["ErrorCleared"].Value : false;
                s.ErrorDescription = mo.Properties["ErrorDescription"].Value != null ? (string)mo.Properties["ErrorDescription"].Value : "";
                s.Handedness = (ushort)(mo.Properties["Handedness"].Value != null ? (ushort)mo.Properties["Handedness"].Value : 0);
                s.HardwareType = mo.Properties["HardwareType"].Value != null ? (string)mo.Properties["HardwareType"].Value : "";
                s.InfFileName = mo.Properties["InfFileName"].Value != null ? (string)mo.Properties["InfFileName"].Value : "";
                s.InfSection = mo.Properties["InfSection"].Value != null ? (string)mo.Properties["InfSection"].Value : "";
                s.InstallDate = mo.Properties["InstallDate"].Value != null ? ManagementDateTimeConverter.ToDateTime((string)mo.Properties["InstallDate"].Value) : DateTime.Parse("1990-01-01");
                s.IsLocked = mo.Properties["IsLocked"].Value != null ? (bool)mo.Properties["IsLocked"].Value : false;
                s.LastErrorCode = (uint)(mo.Properties["LastErrorCode"].Value != null ? (uint)mo.Properties["LastErrorCode"].Value : 0);
                s.Manufacturer = mo.Properties["Manufacturer"].Value != null ? (string)mo.Properties["Manufacturer"].Value : "";
                s.Name = mo.Properties["Name"].Value != null ? (string)mo.Properties["Name"].Value : "";
                s.NumberOfButtons = (byte)(mo.Properties["NumberOfButtons"].Value != null ? (byte)mo.Properties["NumberOfButtons"].Value : 0);
                s.PNPDeviceID = mo.Properties["PNPDeviceID"].Value != null ? (string)mo.Properties["PNPDeviceID"].Value : "";
                s.PointingType = (ushort)(mo.Properties["PointingType"].Value != null ? (ushort)mo.Properties["PointingType"].Value : 0);
                s.PowerManagementCapabilities = (ushort[])(mo.Properties["PowerManagementCapabilities"].Value != null ? (ushort[])mo.Properties["PowerManagementCapabilities"].Value : new ushort[] { });
                s.PowerManagementSupported = mo.Properties["PowerManagementSupported"].Value != null ? (bool)mo.Properties["PowerManagementSupported"].Value : false;
                s.QuadSpeedThreshold = (uint)(mo.Properties["QuadSpeedThreshold"].Value != null ? (uint)mo.Properties["QuadSpeedThreshold"].Value : 0);
                s.Resolution = (uint)(mo.Properties["Resolution"].Value != null ? (uint)mo.Properties["Resolution"].Value : 0);
                s.SampleRate = (uint)(mo.Properties["SampleRate"].Value != null ? (uint)mo.Properties["SampleRate"].Value : 0);
                s.Status = mo.Properties["Status"].Value != null ? (string)mo.Properties["Status"].Value : "";
                s.StatusInfo = (ushort)(mo.Properties["StatusInfo"].Value != null ? (ushort)mo.Properties["StatusInfo"].Value : 0);
                s.Synch = (uint)(mo.Properties["Synch"].Value != null ? (uint)mo.Properties["Synch"].Value : 0);
                s.SystemCreationClassName = mo.Properties["SystemCreationClassName"].Value != null ? (string)mo.Properties["SystemCreationClassName"].Value : "";
                s.SystemName = mo.Properties["SystemName"].Value != null ? (string)mo.Properties["SystemName"].Value : "";
                coll.Add(s);
            }
            return coll;
        }
        #endregion
    }
}
