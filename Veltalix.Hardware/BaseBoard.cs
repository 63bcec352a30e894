/*
 * Reads every instance of the WMI Win32_BaseBoard class and copies each one into a record made
 * only of public fields, returning the records in a collection backed by a list.
 * GetWin32BaseBoards enumerates the class. For each returned management object it reads each named
 * property, replaces a null value with a fixed default (empty string, empty array, zero, false or
 * 1990-01-01), and appends the filled record. The record type writes itself out as one
 * "Name:value" line per field. The collection type passes every ICollection member through to a
 * private List, and each call builds a new, independent collection.
 */
using System;
using System.Management;
using System.Collections.Generic;

namespace Veltalix.Hardware
{
    /// <summary>
    /// Holds only the static query method and the two nested types; it has no instance state.
    /// </summary>
    public class BaseBoard
    {
        /// <summary>
        /// Gets the physical connections and mounting points for a device.
        /// </summary>
        public static Win32_BaseBoard_Collection GetWin32BaseBoards()
        {
            // The collection is created before the query runs, so a machine that reports no base
            // board yields an empty collection rather than null.
            Win32_BaseBoard_Collection V_Win32_BaseBoards = new Win32_BaseBoard_Collection();
            // A ManagementClass built from a bare class name resolves against the default WMI
            // namespace on the local machine.
            ManagementClass V_ManagementClass = new ManagementClass("Win32_BaseBoard");
            // Records are appended in the order WMI enumerates the instances, so the returned
            // collection keeps that order.
            ManagementObjectCollection V_ManagementObjectCollection = V_ManagementClass.GetInstances();

            foreach (ManagementObject V_ManagementObject in V_ManagementObjectCollection)
            {
                // A fresh record per instance means that later changes to one entry never touch
                // another entry's scalar fields.
                Win32_BaseBoard V_Win32_BaseBoard = new Win32_BaseBoard();
                // Every field follows the same pattern: test Value for null, then unbox it with a
                // cast that must match the WMI type exactly, or an InvalidCastException aborts the
                // whole method and nothing is returned.
                V_Win32_BaseBoard.Caption = V_ManagementObject.Properties["Caption"].Value != null ? (String)V_ManagementObject.Properties["Caption"].Value : "";
                // A missing value becomes an empty array rather than null, so ToString prints no
                // ConfigOptions lines for it instead of taking its null branch.
                V_Win32_BaseBoard.ConfigOptions = V_ManagementObject.Properties["ConfigOptions"].Value != null ? (String[])V_ManagementObject.Properties["ConfigOptions"].Value : new String[] { };
                V_Win32_BaseBoard.CreationClassName = V_ManagementObject.Properties["CreationClassName"].Value != null ? (String)V_ManagementObject.Properties["CreationClassName"].Value : "";
                // The value is unboxed as Single and widened to the Double field; the (double)0
                // gives both branches of the conditional the type double, so a reported 3.5f is
                // stored as 3.5.
                V_Win32_BaseBoard.Depth = V_ManagementObject.Properties["Depth"].Value != null ? (Single)V_ManagementObject.Properties["Depth"].Value : (double)0;
                V_Win32_BaseBoard.Description = V_ManagementObject.Properties["Description"].Value != null ? (String)V_ManagementObject.Properties["Description"].Value : "";
                V_Win32_BaseBoard.Height = V_ManagementObject.Properties["Height"].Value != null ? (Single)V_ManagementObject.Properties["Height"].Value : (double)0;
                // A missing Boolean becomes false, so an absent value cannot be told apart from a
                // reported false.
                V_Win32_BaseBoard.HostingBoard = V_ManagementObject.Properties["HostingBoard"].Value != null ? (Boolean)V_ManagementObject.Properties["HostingBoard"].Value : false;
                V_Win32_BaseBoard.HotSwappable = V_ManagementObject.Properties["HotSwappable"].Value != null ? (Boolean)V_ManagementObject.Properties["HotSwappable"].Value : false;
                // WMI supplies dates as DMTF strings, which ManagementDateTimeConverter turns into
                // a DateTime; a null value becomes midnight on 1990-01-01, so that date stands for
                // a missing install date.
                V_Win32_BaseBoard.InstallDate = V_ManagementObject.Properties["InstallDate"].Value != null ? ManagementDateTimeConverter.ToDateTime((string)V_ManagementObject.Properties["InstallDate"].Value) : DateTime.Parse("1990-01-01");
                V_Win32_BaseBoard.Manufacturer = V_ManagementObject.Properties["Manufacturer"].Value != null ? (String)V_ManagementObject.Properties["Manufacturer"].Value : "";
                V_Win32_BaseBoard.Model = V_ManagementObject.Properties["Model"].Value != null ? (String)V_ManagementObject.Properties["Model"].Value : "";
                V_Win32_BaseBoard.Name = V_ManagementObject.Properties["Name"].Value != null ? (String)V_ManagementObject.Properties["Name"].Value : "";
                V_Win32_BaseBoard.OtherIdentifyingInfo = V_ManagementObject.Properties["OtherIdentifyingInfo"].Value != null ? (String)V_ManagementObject.Properties["OtherIdentifyingInfo"].Value : "";
                V_Win32_BaseBoard.PartNumber = V_ManagementObject.Properties["PartNumber"].Value != null ? (String)V_ManagementObject.Properties["PartNumber"].Value : "";
                V_Win32_BaseBoard.PoweredOn = V_ManagementObject.Properties["PoweredOn"].Value != null ? (Boolean)V_ManagementObject.Properties["PoweredOn"].Value : false;
                V_Win32_BaseBoard.Product = V_ManagementObject.Properties["Product"].Value != null ? (String)V_ManagementObject.Properties["Product"].Value : "";
                V_Win32_BaseBoard.Removable = V_ManagementObject.Properties["Removable"].Value != null ? (Boolean)V_ManagementObject.Properties["Removable"].Value : false;
                V_Win32_BaseBoard.Replaceable = V_ManagementObject.Properties["Replaceable"].Value != null ? (Boolean)V_ManagementObject.Properties["Replaceable"].Value : false;
                V_Win32_BaseBoard.RequirementsDescription = V_ManagementObject.Properties["RequirementsDescription"].Value != null ? (String)V_ManagementObject.Properties["RequirementsDescription"].Value : "";
                V_Win32_BaseBoard.RequiresDaughterBoard = V_ManagementObject.Properties["RequiresDaughterBoard"].Value != null ? (Boolean)V_ManagementObject.Properties["RequiresDaughterBoard"].Value : false;
                // Missing strings become "" rather than null, so callers can call string methods
                // on these fields without a null test.
                V_Win32_BaseBoard.SerialNumber = V_ManagementObject.Properties["SerialNumber"].Value != null ? (String)V_ManagementObject.Properties["SerialNumber"].Value : "";
                V_Win32_BaseBoard.SKU = V_ManagementObject.Properties["SKU"].Value != null ? (String)V_ManagementObject.Properties["SKU"].Value : "";
                V_Win32_BaseBoard.SlotLayout = V_ManagementObject.Properties["SlotLayout"].Value != null ? (String)V_ManagementObject.Properties["SlotLayout"].Value : "";
                V_Win32_BaseBoard.SpecialRequirements = V_ManagementObject.Properties["SpecialRequirements"].Value != null ? (Boolean)V_ManagementObject.Properties["SpecialRequirements"].Value : false;
                V_Win32_BaseBoard.Status = V_ManagementObject.Properties["Status"].Value != null ? (String)V_ManagementObject.Properties["Status"].Value : "";
                V_Win32_BaseBoard.Tag = V_ManagementObject.Properties["Tag"].Value != null ? (String)V_ManagementObject.Properties["Tag"].Value : "";
                V_Win32_BaseBoard.Version = V_ManagementObject.Properties["Version"].Value != null ? (String)V_ManagementObject.Properties["Version"].Value : "";
                V_Win32_BaseBoard.Weight = V_ManagementObject.Properties["Weight"].Value != null ? (Single)V_ManagementObject.Properties["Weight"].Value : (double)0;
                V_Win32_BaseBoard.Width = V_ManagementObject.Properties["Width"].Value != null ? (Single)V_ManagementObject.Properties["Width"].Value : (double)0;
                // The record is added only after every field is set, so no half-filled record can
                // be seen in the collection.
                V_Win32_BaseBoards.Add(V_Win32_BaseBoard);
            }

            return V_Win32_BaseBoards;
        }

        /// <summary>
        /// One public field per WMI property read above. The getter sets every field, but a record
        /// constructed directly keeps CLR defaults, such as null strings and a null ConfigOptions.
        /// </summary>
        public class Win32_BaseBoard
        {
            public String Caption;
            public String[] ConfigOptions;
            public String CreationClassName;
            /// <summary>
            /// Depth, Height, Weight and Width are Double even though the getter reads them as
            /// Single, so each value is widened on assignment.
            /// </summary>
            public Double Depth;
            public String Description;
            public Double Height;
            public Boolean HostingBoard;
            public Boolean HotSwappable;
            /// <summary>
            /// Holds 1990-01-01 when WMI reported no install date.
            /// </summary>
            public DateTime InstallDate;
            public String Manufacturer;
            public String Model;
            public String Name;
            public String OtherIdentifyingInfo;
            public String PartNumber;
            public Boolean PoweredOn;
            public String Product;
            public Boolean Removable;
            public Boolean Replaceable;
            public String RequirementsDescription;
            public Boolean RequiresDaughterBoard;
            public String SerialNumber;
            public String SKU;
            public String SlotLayout;
            public Boolean SpecialRequirements;
            public String Status;
            public String Tag;
            public String Version;
            public Double Weight;
            public Double Width;
            /// <summary>
            /// Builds the text by repeated concatenation: one "Name:value\r\n" line per field, in
            /// declaration order. Null strings print as nothing after the colon, and numbers,
            /// booleans and the date are formatted with the current culture.
            /// </summary>
            public override string ToString()
            {
                String V_Result = "";
                V_Result += "Caption:" + this.Caption + "\r\n";
                // Each element gets its own indexed line; for example, {"A","B"} gives
                // ConfigOptions[0]:A and then ConfigOptions[1]:B. An empty array prints no line at
                // all, and only a null array prints the "[]:null" marker.
                if (this.ConfigOptions != null)
                {
                    for (int i = 0; i < this.ConfigOptions.Length; i++)
                    {
                        V_Result += "ConfigOptions[" + i + "]:" + this.ConfigOptions[i] + "\r\n";
                    }
                }
                else
                {
                    V_Result += "ConfigOptions[]:null" + "\r\n";
                }
                V_Result += "CreationClassName:" + this.CreationClassName + "\r\n";
                V_Result += "Depth:" + this.Depth + "\r\n";
                V_Result += "Description:" + this.Description + "\r\n";
                V_Result += "Height:" + this.Height + "\r\n";
                V_Result += "HostingBoard:" + this.HostingBoard + "\r\n";
                V_Result += "HotSwappable:" + this.HotSwappable + "\r\n";
                V_Result += "InstallDate:" + this.InstallDate + "\r\n";
                V_Result += "Manufacturer:" + this.Manufacturer + "\r\n";
                V_Result += "Model:" + this.Model + "\r\n";
                V_Result += "Name:" + this.Name + "\r\n";
                V_Result += "OtherIdentifyingInfo:" + this.OtherIdentifyingInfo + "\r\n";
                V_Result += "PartNumber:" + this.PartNumber + "\r\n";
                V_Result += "PoweredOn:" + this.PoweredOn + "\r\n";
                V_Result += "Product:" + this.Product + "\r\n";
                V_Result += "Removable:" + this.Removable + "\r\n";
                V_Result += "Replaceable:" + this.Replaceable + "\r\n";
                V_Result += "RequirementsDescription:" + this.RequirementsDescription + "\r\n";
                V_Result += "RequiresDaughterBoard:" + this.RequiresDaughterBoard + "\r\n";
                V_Result += "SerialNumber:" + this.SerialNumber + "\r\n";
                V_Result += "SKU:" + this.SKU + "\r\n";
                V_Result += "SlotLayout:" + this.SlotLayout + "\r\n";
                V_Result += "SpecialRequirements:" + this.SpecialRequirements + "\r\n";
                V_Result += "Status:" + this.Status + "\r\n";
                V_Result += "Tag:" + this.Tag + "\r\n";
                V_Result += "Version:" + this.Version + "\r\n";
                V_Result += "Weight:" + this.Weight + "\r\n";
                V_Result += "Width:" + this.Width + "\r\n";
                return V_Result;
            }
        }

        /// <summary>
        /// A thin wrapper in which every member forwards to the private list, so ordering,
        /// duplicate handling and exceptions all follow List&lt;T&gt;.
        /// </summary>
        public class Win32_BaseBoard_Collection : ICollection<Win32_BaseBoard>
        {
            private List<Win32_BaseBoard> _Item;
            /// <summary>
            /// The indexer is read-only, and an out-of-range index throws
            /// ArgumentOutOfRangeException from the list. To replace an entry, call Remove and then
            /// Add, which appends the new record at the end.
            /// </summary>
            public Win32_BaseBoard this[int index]
            {
                get { return this._Item[index]; }
            }

            public Win32_BaseBoard_Collection()
            {
                this._Item = new List<Win32_BaseBoard>();
            }

            #region ICollection<Win32_BaseBoard> 成员

            public void Add(Win32_BaseBoard item)
            {
                this._Item.Add(item);
            }

            public void Clear()
            {
                this._Item.Clear();
            }

            /// <summary>
            /// Uses default equality, which for the record type is reference equality because the
            /// record does not override Equals; a record with identical field values from another
            /// query does not match.
            /// </summary>
            public bool Contains(Win32_BaseBoard item)
            {
                return this._Item.Contains(item);
            }

            public void CopyTo(Win32_BaseBoard[] array, int arrayIndex)
            {
                this._Item.CopyTo(array, arrayIndex);
            }

            public int Count
            {
                get { return this._Item.Count; }
            }

            /// <summary>
            /// Reports false, since Add, Clear and Remove all change the contents.
            /// </summary>
            public bool IsReadOnly
            {
                get { return false; }
            }

            /// <summary>
            /// Removes only the first occurrence of the reference and returns false when it is
            /// absent.
            /// </summary>
            public bool Remove(Win32_BaseBoard item)
            {
                return this._Item.Remove(item);
            }

            #endregion

            #region IEnumerable<Win32_BaseBoard> 成员

            /// <summary>
            /// The list's enumerator throws InvalidOperationException if the collection is changed
            /// while a foreach over it is running.
            /// </summary>
            public System.Collections.Generic.IEnumerator<Win32_BaseBoard> GetEnumerator()
            {
                return this._Item.GetEnumerator();
            }

            #endregion

            #region IEnumerable 成员

            /// <summary>
            /// Returns the same list enumerator as the generic version, so enumerating through
            /// either interface gives the same order.
            /// </summary>
            System.Collections.IEnumerator System.Collections.IEnumerable.GetEnumerator()
            {
                return this._Item.GetEnumerator();
            }

            #endregion
        }
    }
}
