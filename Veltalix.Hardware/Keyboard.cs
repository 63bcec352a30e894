/*
 * Reads every keyboard the WMI Win32_Keyboard class reports on the local machine and turns each
 * instance into a plain Win32_Keyboard object whose public fields carry the WMI property names.
 * GetWin32Keyboards is the only entry point. It queries WMI once and copies each property, using a
 * type-specific default when WMI returns null. Each result goes into a fresh
 * Win32_Keyboard_Collection, a thin ICollection wrapper over a List. Nothing is cached or shared
 * between calls, so each call queries WMI again and returns a new, independent collection, and
 * Win32_Keyboard.ToString renders one object as labelled lines.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Management;

namespace Veltalix.Hardware
{
    /// <summary>
    /// Holds no state of its own; it only groups the static query method and its nested result
    /// types.
    /// </summary>
    public class Keyboard
    {
        #region Win32

        /// <summary>
        /// 获取键盘
        /// </summary>
        public static Win32_Keyboard_Collection GetWin32Keyboards()
        {
            // Created before the query so that a machine reporting no keyboards yields an empty
            // collection rather than null.
            Win32_Keyboard_Collection Win32Keyboards = new Win32_Keyboard_Collection();

            // Built from the bare class name with no scope, so the default WMI scope of the local
            // machine is queried.
            ManagementClass mc = new ManagementClass("Win32_Keyboard");
            ManagementObjectCollection moc = mc.GetInstances();

            // No filter is applied: every instance WMI yields becomes exactly one entry, and that
            // order becomes the collection's index order.
            foreach (ManagementObject mo in moc)
            {
                Win32_Keyboard Win32Keyboard = new Win32_Keyboard();
                // Every property follows one pattern: a null value becomes a default (0, false,
                // empty string or empty array), and anything else is unboxed to the field's exact
                // type. The boxed WMI type must match the field type or the cast throws
                // InvalidCastException, and a missing value and a real 0 or false look the same to
                // callers.
                Win32Keyboard.Availability = mo.Properties["Availability"].Value != null ? (UInt16)mo.Properties["Availability"].Value : (UInt16)0;
                Win32Keyboard.Caption = mo.Properties["Caption"].Value != null ? (string)mo.Properties["Caption"].Value : "";
                Win32Keyboard.ConfigManagerErrorCode = mo.Properties["ConfigManagerErrorCode"].Value != null ? (UInt32)mo.Properties["ConfigManagerErrorCode"].Value : 0;
                Win32Keyboard.ConfigManagerUserConfig = mo.Properties["ConfigManagerUserConfig"].Value != null ? (bool)mo.Properties["ConfigManagerUserConfig"].Value : false;
                Win32Keyboard.CreationClassName = mo.Properties["CreationClassName"].Value != null ? (string)mo.Properties["CreationClassName"].Value : "";
                Win32Keyboard.Description = mo.Properties["Description"].Value != null ? (string)mo.Properties["Description"].Value : "";
                Win32Keyboard.DeviceID = mo.Properties["DeviceID"].Value != null ? (string)mo.Properties["DeviceID"].Value : "";
                Win32Keyboard.ErrorCleared = mo.Properties["ErrorCleared"].Value != null ? (bool)mo.Properties["ErrorCleared"].Value : false;
                Win32Keyboard.ErrorDescription = mo.Properties["ErrorDescription"].Value != null ? (string)mo.Properties["ErrorDescription"].Value : "";
                // The WMI datetime string is converted with ManagementDateTimeConverter; when it
                // is null, a fixed default date parsed with the current culture is stored instead,
                // so an unset install date cannot be detected by a null check.
                Win32Keyboard.InstallDate = mo.Properties["InstallDate"].Value != null ? ManagementDateTimeConverter.ToDateTime((string)mo.Properties["InstallDate"].Value) : DateTime.Parse("1990-01-01");
                Win32Keyboard.IsLocked = mo.Properties["IsLocked"].Value != null ? (bool)mo.Properties["IsLocked"].Value : false;
                Win32Keyboard.LastErrorCode = mo.Properties["LastErrorCode"].Value != null ? (UInt32)mo.Properties["LastErrorCode"].Value : 0;
                Win32Keyboard.Layout = mo.Properties["Layout"].Value != null ? (string)mo.Properties["Layout"].Value : "";
                Win32Keyboard.Name = mo.Properties["Name"].Value != null ? (string)mo.Properties["Name"].Value : "";
                Win32Keyboard.NumberOfFunctionKeys = mo.Properties["NumberOfFunctionKeys"].Value != null ? (UInt16)mo.Properties["NumberOfFunctionKeys"].Value : (UInt16)0;
                Win32Keyboard.Password = mo.Properties["Password"].Value != null ? (UInt16)mo.Properties["Password"].Value : (UInt16)0;
                Win32Keyboard.PNPDeviceID = mo.Properties["PNPDeviceID"].Value != null ? (string)mo.Properties["PNPDeviceID"].Value : "";
                // Using an empty array instead of null keeps the
                // PowerManagementCapabilities.Length read in ToString from failing for objects
                // built here.
                Win32Keyboard.PowerManagementCapabilities = mo.Properties["PowerManagementCapabilities"].Value != null ? (UInt16[])mo.Properties["PowerManagementCapabilities"].Value : new UInt16[] { };
                Win32Keyboard.PowerManagementSupported = mo.Properties["PowerManagementSupported"].Value != null ? (bool)mo.Properties["PowerManagementSupported"].Value : false;
                Win32Keyboard.Status = mo.Properties["Status"].Value != null ? (string)mo.Properties["Status"].Value : "";
                Win32Keyboard.StatusInfo = mo.Properties["StatusInfo"].Value != null ? (UInt16)mo.Properties["StatusInfo"].Value : (UInt16)0;
                Win32Keyboard.SystemCreationClassName = mo.Properties["SystemCreationClassName"].Value != null ? (string)mo.Properties["SystemCreationClassName"].Value : "";
                Win32Keyboard.SystemName = mo.Properties["SystemName"].Value != null ? (string)mo.Properties["SystemName"].Value : "";
                Win32Keyboards.Add(Win32Keyboard);
            }

            return Win32Keyboards;
        }



        /// <summary>
        /// Win32_Keyboard(键盘)
        /// </summary>
        public class Win32_Keyboard
        {
            /// <summary>
            /// Fields are filled one to one by GetWin32Keyboards, so objects built there hold no
            /// null strings or arrays.
            /// </summary>
            public UInt16 Availability;//设备的可用性和状态。
            public string Caption;//在对象中显示的简短描述。
            public UInt32 ConfigManagerErrorCode;//描述设备的当前配置状态。
            public bool ConfigManagerUserConfig;// 指示设备使用用户定义的配置。
            public string CreationClassName;
            public string Description;
            public string DeviceID;
            public bool ErrorCleared;
            public string ErrorDescription;
            public DateTime InstallDate;
            public bool IsLocked;
            public UInt32 LastErrorCode;
            public string Layout;
            public string Name;
            public UInt16 NumberOfFunctionKeys;
            public UInt16 Password;
            public string PNPDeviceID;
            public UInt16[] PowerManagementCapabilities;
            public bool PowerManagementSupported;
            public string Status;
            public UInt16 StatusInfo;
            public string SystemCreationClassName;
            public string SystemName;

            /// <summary>
            /// Concatenates one "Name:value" line per field in declaration order, each ended by
            /// CRLF; numbers and bools use their default text, such as True or False.
            /// </summary>
            public override string ToString()
            {
                string str = "";

                str = str + "Availability:" + Availability + "\r\n";
                str = str + "Caption:" + Caption + "\r\n";
                str = str + "ConfigManagerErrorCode:" + ConfigManagerErrorCode + "\r\n";
                str = str + "ConfigManagerUserConfig:" + ConfigManagerUserConfig + "\r\n";
                str = str + "CreationClassName:" + CreationClassName + "\r\n";
                str = str + "Description:" + Description + "\r\n";
                str = str + "DeviceID:" + DeviceID + "\r\n";
                str = str + "ErrorCleared:" + ErrorCleared + "\r\n";
                str = str + "ErrorDescription:" + ErrorDescription + "\r\n";
                // DateTime is formatted with the current culture, so this line can differ between
                // machines.
                str = str + "InstallDate:" + InstallDate + "\r\n";
                str = str + "IsLocked:" + IsLocked + "\r\n";
                str = str + "LastErrorCode:" + LastErrorCode + "\r\n";
                str = str + "Layout:" + Layout + "\r\n";
                str = str + "Name:" + Name + "\r\n";
                str = str + "NumberOfFunctionKeys:" + NumberOfFunctionKeys + "\r\n";
                str = str + "Password:" + Password + "\r\n";
                str = str + "PNPDeviceID:" + PNPDeviceID + "\r\n";
                // Only the array's length is printed, not its elements: a keyboard with
                // capabilities {1, 3} shows PowerManagementCapabilities[]:2. The array must be
                // non-null here.
                str = str + "PowerManagementCapabilities[]:" + PowerManagementCapabilities.Length + "\r\n";
                str = str + "PowerManagementSupported:" + PowerManagementSupported + "\r\n";
                str = str + "Status:" + Status + "\r\n";
                str = str + "StatusInfo:" + StatusInfo + "\r\n";
                str = str + "SystemCreationClassName:" + SystemCreationClassName + "\r\n";
                str = str + "SystemName:" + SystemName + "\r\n";


                return str;
            }
        }


        /// <summary>
        /// Win32_Keyboard_Collection(键盘 集合)
        /// </summary>
        public class Win32_Keyboard_Collection : ICollection<Win32_Keyboard>
        {
            /// <summary>
            /// Assigned only in the constructor and never replaced, so it is non-null for the
            /// collection's whole life.
            /// </summary>
            private List<Win32_Keyboard> _Item = null;

            /// <summary>
            /// Get-only indexer passed straight to the List, so an index outside 0 to Count-1
            /// throws ArgumentOutOfRangeException; contents change only through Add, Remove and
            /// Clear.
            /// </summary>
            public Win32_Keyboard this[int index]
            {
                get
                {
                    return _Item[index];
                }
            }

            public Win32_Keyboard_Collection()
            {
                _Item = new List<Win32_Keyboard>();
            }

            public void Add(Win32_Keyboard item)
            {
                _Item.Add(item);
            }

            public void Clear()
            {
                _Item.Clear();
            }

            /// <summary>
            /// Win32_Keyboard does not override Equals, so Contains and Remove match by reference:
            /// a separately built object with identical field values is not found.
            /// </summary>
            public bool Contains(Win32_Keyboard item)
            {
                return _Item.Contains(item);
            }

            public void CopyTo(Win32_Keyboard[] array, int arrayIndex)
            {
                _Item.CopyTo(array, arrayIndex);
            }

            public int Count
            {
                get { return _Item.Count; }
            }

            /// <summary>
            /// Reports the collection as writable, consistent with Add, Remove and Clear, which all
            /// modify the list.
            /// </summary>
            public bool IsReadOnly
            {
                get { return false; }
            }

            public bool Remove(Win32_Keyboard item)
            {
                return _Item.Remove(item);
            }

            /// <summary>
            /// Returns the list's own enumerator, so adding or removing items during a foreach
            /// throws InvalidOperationException.
            /// </summary>
            public IEnumerator<Win32_Keyboard> GetEnumerator()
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
