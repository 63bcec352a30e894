/*
 * Reads each Win32_DisplayConfiguration instance through WMI and copies its fifteen properties
 * into a Win32_DisplayConfiguration object, which it gathers in a list-backed
 * Win32_DisplayConfiguration_Collection. GetWin32DisplayConfigurations does all the querying; the
 * holder class only stores and prints values, and the collection only forwards calls to a List.
 * Null WMI values become 0 or "", so objects from the query hold no null strings, though objects
 * created directly start with null strings.
 */
using System;
using System.Collections.Generic;
using System.Management;

namespace Veltalix.Hardware
{
    public class DisplayConfiguration
    {
        /// <summary>
        /// Returns a new collection on each call, empty rather than null when WMI returns no
        /// instances. A WMI or cast failure propagates, and no collection is returned.
        /// </summary>
        public static Win32_DisplayConfiguration_Collection GetWin32DisplayConfigurations()
        {
            var result = new Win32_DisplayConfiguration_Collection();
            var mc = new ManagementClass("Win32_DisplayConfiguration");
            var moc = mc.GetInstances();
            foreach(var mo in moc)
            {
                var item = new Win32_DisplayConfiguration();

                // Every property follows the same rule: a null value picks 0u or "", and otherwise
                // the boxed value is unboxed. Unboxing requires the exact type, so a value boxed
                // as anything but uint here throws InvalidCastException.
                item.BitsPerPel = mo.Properties["BitsPerPel"].Value != null ? (uint)mo.Properties["BitsPerPel"].Value : 0u;
                item.Caption = mo.Properties["Caption"].Value != null ? (string)mo.Properties["Caption"].Value : "";
                item.Description = mo.Properties["Description"].Value != null ? (string)mo.Properties["Description"].Value : "";
                item.DeviceName = mo.Properties["DeviceName"].Value != null ? (string)mo.Properties["DeviceName"].Value : "";
                item.DisplayFlags = mo.Properties["DisplayFlags"].Value != null ? (uint)mo.Properties["DisplayFlags"].Value : 0u;
                item.DisplayFrequency = mo.Properties["DisplayFrequency"].Value != null ? (uint)mo.Properties["DisplayFrequency"].Value : 0u;
                item.DitherType = mo.Properties["DitherType"].Value != null ? (uint)mo.Properties["DitherType"].Value : 0u;
                item.DriverVersion = mo.Properties["DriverVersion"].Value != null ? (string)mo.Properties["DriverVersion"].Value : "";
                item.ICMIntent = mo.Properties["ICMIntent"].Value != null ? (uint)mo.Properties["ICMIntent"].Value : 0u;
                item.ICMMethod = mo.Properties["ICMMethod"].Value != null ? (uint)mo.Properties["ICMMethod"].Value : 0u;
                item.LogPixels = mo.Properties["LogPixels"].Value != null ? (uint)mo.Properties["LogPixels"].Value : 0u;
                // Height and width are copied independently; for example, PelsWidth 1920 and
                // PelsHeight 1080 become two separate uint fields, and nothing here pairs or
                // validates them.
                item.PelsHeight = mo.Properties["PelsHeight"].Value != null ? (uint)mo.Properties["PelsHeight"].Value : 0u;
                item.PelsWidth = mo.Properties["PelsWidth"].Value != null ? (uint)mo.Properties["PelsWidth"].Value : 0u;
                item.SettingID = mo.Properties["SettingID"].Value != null ? (string)mo.Properties["SettingID"].Value : "";
                item.SpecificationVersion = mo.Properties["SpecificationVersion"].Value != null ? (uint)mo.Properties["SpecificationVersion"].Value : 0u;

                // Added only after all fields are set, in WMI enumeration order.
                result.Add(item);
            }
            return result;
        }

        /// <summary>
        /// Fields have no initializers, so a directly constructed instance has zeros and null
        /// strings. ToString still works on such an instance because concatenating null adds no
        /// text.
        /// </summary>
        public class Win32_DisplayConfiguration
        {
            public uint BitsPerPel;
            public string Caption;
            public string Description;
            public string DeviceName;
            public uint DisplayFlags;
            public uint DisplayFrequency;
            public uint DitherType;
            public string DriverVersion;
            public uint ICMIntent;
            public uint ICMMethod;
            public uint LogPixels;
            public uint PelsHeight;
            public uint PelsWidth;
            public string SettingID;
            public uint SpecificationVersion;

            /// <summary>
            /// Emits one "Name:value" line per field in declaration order, each ending in CRLF. A
            /// null string prints as nothing after the colon, the same as "".
            /// </summary>
            public override string ToString()
            {
                var result = "";
                result += "BitsPerPel:" + BitsPerPel + "\r\n";
                result += "Caption:" + Caption + "\r\n";
                result += "Description:" + Description + "\r\n";
                result += "DeviceName:" + DeviceName + "\r\n";
                result += "DisplayFlags:" + DisplayFlags + "\r\n";
                result += "DisplayFrequency:" + DisplayFrequency + "\r\n";
                result += "DitherType:" + DitherType + "\r\n";
                result += "DriverVersion:" + DriverVersion + "\r\n";
                result += "ICMIntent:" + ICMIntent + "\r\n";
                result += "ICMMethod:" + ICMMethod + "\r\n";
                result += "LogPixels:" + LogPixels + "\r\n";
                result += "PelsHeight:" + PelsHeight + "\r\n";
                result += "PelsWidth:" + PelsWidth + "\r\n";
                result += "SettingID:" + SettingID + "\r\n";
                result += "SpecificationVersion:" + SpecificationVersion + "\r\n";
                return result;
            }
        }

        /// <summary>
        /// Works like the disk drive collection: it keeps insertion order and allows duplicates.
        /// Contains and Remove compare references because the element type does not override
        /// Equals, and the indexer throws ArgumentOutOfRangeException outside 0..Count-1.
        /// </summary>
        public class Win32_DisplayConfiguration_Collection
            : ICollection <Win32_DisplayConfiguration>
        {
            private List<Win32_DisplayConfiguration> _Item;
            public Win32_DisplayConfiguration this[int index]
            {
                get { return _Item[index]; }
            }

            public Win32_DisplayConfiguration_Collection()
            {
                _Item = new List<Win32_DisplayConfiguration>();
            }

            public void Add(Win32_DisplayConfiguration item)
            {
                _Item.Add(item);
            }

            public void Clear()
            {
                _Item.Clear();
            }

            public bool Contains(Win32_DisplayConfiguration item)
            {
                return _Item.Contains(item);
            }

            public void CopyTo(Win32_DisplayConfiguration[] array, int arrayIndex)
            {
                _Item.CopyTo(array, arrayIndex);
            }

            public int Count
            {
                get { return _Item.Count; }
            }

            /// <summary>
            /// Returns false because Add, Remove and Clear all change the wrapped list.
            /// </summary>
            public bool IsReadOnly
            {
                get { return false; }
            }

            public bool Remove(Win32_DisplayConfiguration item)
            {
                return _Item.Remove(item);
            }

            /// <summary>
            /// Both enumerators come from the List and throw InvalidOperationException if the
            /// collection is changed while enumerating.
            /// </summary>
            public IEnumerator<Win32_DisplayConfiguration> GetEnumerator()
            {
                return _Item.GetEnumerator();
            }

            System.Collections.IEnumerator System.Collections.IEnumerable.GetEnumerator()
            {
                return _Item.GetEnumerator();
            }
        }
    }
}
