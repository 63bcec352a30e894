// Stand-in for WMI (System.Management), which Mono does not implement and which is Windows' own.
// It is compiled into Veltalix.Hardware, where a source type wins over the framework's. Each WMI
// class name gives its instances with the properties that Linux can tell, read from /proc and
// /sys, boxed in the types WMI uses; a property it cannot tell reads as null.
using System.Collections;
using System.Collections.Generic;
using System.Globalization;
using System.IO;
using System.Linq;

namespace System.Management
{
    public class ManagementClass
    {
        readonly string _name;

        public ManagementClass(string path) { _name = path; }

        public ManagementObjectCollection GetInstances()
        {
            // Only a bare class name, and one of the five handled below, gives instances; any
            // other name or a namespace-qualified path gives an empty collection. WMI resolves
            // such a path and throws ManagementException for an unknown class.
            return new ManagementObjectCollection(LinuxInstances.Of(_name).Select(p => new ManagementObject(p)).ToList());
        }
    }

    public class ManagementObjectCollection : IEnumerable<ManagementObject>
    {
        readonly List<ManagementObject> _items;

        internal ManagementObjectCollection(List<ManagementObject> items) { _items = items; }

        public int Count { get { return _items.Count; } }

        public IEnumerator<ManagementObject> GetEnumerator() { return _items.GetEnumerator(); }

        IEnumerator IEnumerable.GetEnumerator() { return _items.GetEnumerator(); }
    }

    public class ManagementObject
    {
        internal ManagementObject(Dictionary<string, object> properties) { Properties = new PropertyDataCollection(properties); }

        public PropertyDataCollection Properties { get; private set; }
    }

    public class PropertyDataCollection
    {
        readonly Dictionary<string, object> _values;

        internal PropertyDataCollection(Dictionary<string, object> values) { _values = values; }

        public PropertyData this[string name]
        {
            get
            {
                object v;
                // A property the instance lacks reads as a null Value here, whereas WMI's indexer
                // throws ManagementException for a name that is not a property.
                _values.TryGetValue(name, out v);
                return new PropertyData(v);
            }
        }
    }

    public class PropertyData
    {
        internal PropertyData(object value) { Value = value; }

        public object Value { get; private set; }
    }

    public static class ManagementDateTimeConverter
    {
        /// <summary>A WMI date "yyyyMMddHHmmss.ffffff+UUU" (UUU: minutes from UTC).</summary>
        public static DateTime ToDateTime(string dmtfDate)
        {
            // Only the first 14 characters are read, so the microseconds and the UTC offset are
            // dropped and the written clock time is kept. WMI applies the offset and returns local
            // time.
            return DateTime.ParseExact(dmtfDate.Substring(0, 14), "yyyyMMddHHmmss", CultureInfo.InvariantCulture);
        }
    }

    /// <summary>The instances of each WMI class, read from Linux.</summary>
    static class LinuxInstances
    {
        static string Read(string path)
        {
            try { return File.Exists(path) ? File.ReadAllText(path).Trim() : null; }
            catch (Exception) { return null; }
        }

        static ulong? ReadNumber(string path)
        {
            ulong n;
            return ulong.TryParse(Read(path), out n) ? n : (ulong?)null;
        }

        internal static IEnumerable<Dictionary<string, object>> Of(string wmiClass)
        {
            switch (wmiClass)
            {
                case "Win32_DiskDrive": return Disks();
                case "Win32_Processor": return Processors();
                case "Win32_BaseBoard": return BaseBoards();
                case "Win32_NetworkAdapter": return NetworkAdapters();
                case "Win32_PhysicalMemory": return Memory();
                default: return new List<Dictionary<string, object>>();
            }
        }

        static readonly string[] DiskPrefixes = { "sd", "hd", "vd", "xvd", "nvme", "mmcblk" };

        static List<Dictionary<string, object>> Disks()
        {
            var result = new List<Dictionary<string, object>>();
            var names = Directory.Exists("/sys/block")
                ? Directory.GetDirectories("/sys/block").Select(Path.GetFileName).Where(n => DiskPrefixes.Any(n.StartsWith)).OrderBy(n => n)
                : Enumerable.Empty<string>();
            foreach (string name in names)
            {
                string dir = "/sys/block/" + name;
                uint index = (uint)result.Count;
                result.Add(new Dictionary<string, object>
                {
                    { "Index", index },
                    { "Name", @"\\.\PHYSICALDRIVE" + index },
                    { "DeviceID", @"\\.\PHYSICALDRIVE" + index },
                    { "PNPDeviceID", name },
                    { "Model", Read(dir + "/device/model") },
                    { "Caption", Read(dir + "/device/model") },
                    { "Manufacturer", Read(dir + "/device/vendor") },
                    { "SerialNumber", Read(dir + "/device/serial") },
                    { "Size", ReadNumber(dir + "/size") * 512 },
                    { "InterfaceType", name.StartsWith("nvme") ? "NVMe" : name.StartsWith("hd") ? "IDE" : "SCSI" },
                    { "MediaType", "Fixed hard disk media" },
                });
            }
            // A machine whose disks tell no serial (a container) still has a first disk with a
            // serial of the machine's own.
            if (result.Count == 0)
                result.Add(new Dictionary<string, object> { { "Index", 0u }, { "Name", @"\\.\PHYSICALDRIVE0" }, { "DeviceID", @"\\.\PHYSICALDRIVE0" } });
            if (string.IsNullOrEmpty((string)result[0].GetValueOrNull("SerialNumber")))
                result[0]["SerialNumber"] = Read("/etc/machine-id") ?? Read("/var/lib/dbus/machine-id");
            return result;
        }

        static object GetValueOrNull(this Dictionary<string, object> d, string key)
        {
            object v;
            return d.TryGetValue(key, out v) ? v : null;
        }

        static List<Dictionary<string, object>> Processors()
        {
            var blocks = (Read("/proc/cpuinfo") ?? "").Split(new[] { "\n\n" }, StringSplitOptions.RemoveEmptyEntries)
                .Select(b => b.Split('\n').Where(l => l.Contains(":")).GroupBy(l => l.Substring(0, l.IndexOf(':')).Trim())
                    .ToDictionary(g => g.Key, g => g.First().Substring(g.First().IndexOf(':') + 1).Trim()))
                .ToList();
            var result = new List<Dictionary<string, object>>();
            foreach (var package in blocks.GroupBy(b => b.GetValueOrDefault("physical id") ?? "0"))
            {
                var cpu = package.First();
                uint mhz = (uint)Math.Round(double.Parse(cpu.GetValueOrDefault("cpu MHz") ?? "0", CultureInfo.InvariantCulture));
                result.Add(new Dictionary<string, object>
                {
                    { "DeviceID", "CPU" + result.Count },
                    { "Name", cpu.GetValueOrDefault("model name") },
                    { "Manufacturer", cpu.GetValueOrDefault("vendor_id") },
                    { "Stepping", cpu.GetValueOrDefault("stepping") },
                    { "NumberOfCores", uint.Parse(cpu.GetValueOrDefault("cpu cores") ?? "1") },
                    { "NumberOfLogicalProcessors", (uint)package.Count() },
                    { "CurrentClockSpeed", mhz },
                    { "MaxClockSpeed", mhz },
                    { "AddressWidth", (ushort)(Environment.Is64BitOperatingSystem ? 64 : 32) },
                    { "DataWidth", (ushort)(Environment.Is64BitOperatingSystem ? 64 : 32) },
                    { "Status", "OK" },
                });
            }
            return result;
        }

        static string GetValueOrDefault(this Dictionary<string, string> d, string key)
        {
            string v;
            return d.TryGetValue(key, out v) ? v : null;
        }

        static List<Dictionary<string, object>> BaseBoards()
        {
            const string dmi = "/sys/class/dmi/id/";
            var result = new List<Dictionary<string, object>>();
            if (Directory.Exists(dmi))
                result.Add(new Dictionary<string, object>
                {
                    { "Manufacturer", Read(dmi + "board_vendor") },
                    { "Product", Read(dmi + "board_name") },
                    { "SerialNumber", Read(dmi + "board_serial") },
                    { "Version", Read(dmi + "board_version") },
                    { "Name", "Base Board" },
                    { "HostingBoard", true },
                });
            return result;
        }

        static List<Dictionary<string, object>> NetworkAdapters()
        {
            var result = new List<Dictionary<string, object>>();
            if (!Directory.Exists("/sys/class/net")) return result;
            foreach (string name in Directory.GetDirectories("/sys/class/net").Select(Path.GetFileName).OrderBy(n => n))
            {
                string dir = "/sys/class/net/" + name;
                string mac = Read(dir + "/address");
                ulong? speed = ReadNumber(dir + "/speed") * 1000000;
                result.Add(new Dictionary<string, object>
                {
                    { "Index", (uint)result.Count },
                    { "Name", name },
                    { "NetConnectionID", name },
                    { "MACAddress", mac == null ? null : mac.ToUpperInvariant() },
                    { "Speed", speed },
                    { "NetEnabled", Read(dir + "/operstate") == "up" },
                    { "PhysicalAdapter", Directory.Exists(dir + "/device") },
                });
            }
            return result;
        }

        static List<Dictionary<string, object>> Memory()
        {
            string line = (Read("/proc/meminfo") ?? "").Split('\n').FirstOrDefault(l => l.StartsWith("MemTotal:"));
            var result = new List<Dictionary<string, object>>();
            // One instance holds the whole MemTotal (kB times 1024 gives bytes), where WMI gives
            // one instance per memory module with that module's capacity.
            if (line != null)
                result.Add(new Dictionary<string, object>
                {
                    { "Capacity", ulong.Parse(line.Split(new[] { ' ' }, StringSplitOptions.RemoveEmptyEntries)[1]) * 1024 },
                    { "Name", "Physical Memory" },
                });
            return result;
        }
    }
}
