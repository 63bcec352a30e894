/*
 * Checks Veltalix.Hardware's Win32-named collections against what Linux exposes in /proc, /sys and
 * /etc. Disk, processor and network values are compared with the files they should come from. Read
 * trims a file's text and gives "" when the file is absent, so missing entries compare as empty.
 */
using System;
using System.Collections;
using System.IO;
using System.Linq;
using Veltalix.Hardware;
using Xunit;

public class HardwareTests
{
    static string Read(string path) { return File.Exists(path) ? File.ReadAllText(path).Trim() : ""; }

    [Fact]
    public void EveryGetMethodReturnsItsCollection()
    {
        // Collects every public static parameterless method whose name starts with GetWin32,
        // across the whole assembly.
        var methods = typeof(DiskDrive).Assembly.GetTypes().SelectMany(t => t.GetMethods())
            .Where(m => m.IsStatic && m.Name.StartsWith("GetWin32") && m.GetParameters().Length == 0).ToList();
        // Ten such methods are expected; adding or removing one changes this count.
        Assert.Equal(10, methods.Count);
        foreach (var m in methods)
            Assert.IsAssignableFrom<IEnumerable>(m.Invoke(null, null));
        Assert.NotEmpty(PhysicalMemory.GetWin32PhysicalMemorys());
    }

    [Fact]
    public void DiskFieldsMatchSysBlockAndTheFirstDiskHasASerial()
    {
        var disks = DiskDrive.GetWin32DiskDrives();
        // Picks the alphabetically first block device with a disk-like prefix, skipping loop and
        // ram devices; null when none exists.
        string first = Directory.GetDirectories("/sys/block").Select(Path.GetFileName)
            .Where(n => new[] { "sd", "hd", "vd", "xvd", "nvme", "mmcblk" }.Any(n.StartsWith)).OrderBy(n => n).FirstOrDefault();
        Assert.True(disks.Count >= 1);
        Assert.NotEqual("", disks[0].SerialNumber);
        if (first != null)
        {
            // /sys/block size counts 512-byte sectors, so a size file of 2 gives 1024 bytes.
            Assert.Equal(ulong.Parse(Read("/sys/block/" + first + "/size")) * 512, disks[0].Size);
            Assert.Equal(Read("/sys/block/" + first + "/device/model"), disks[0].Model);
            string serial = Read("/sys/block/" + first + "/device/serial");
            // Without a device serial, the disk's serial falls back to the machine ID.
            Assert.Equal(serial != "" ? serial : Read("/etc/machine-id"), disks[0].SerialNumber);
        }
        string text = disks[0].ToString();
        // ToString writes each field as Name:Value ending in CRLF, and the first disk has index 0.
        Assert.Contains("SerialNumber:" + disks[0].SerialNumber + "\r\n", text);
        Assert.Contains("Index:0\r\n", text);
    }

    [Fact]
    public void ProcessorAndNetworkFieldsMatchProcAndSys()
    {
        string[] cpuinfo = File.ReadAllLines("/proc/cpuinfo");
        var cpus = Processor.GetWin32Processors();
        // Name is the text after the first colon of the first "model name" line, trimmed.
        Assert.Equal(cpuinfo.First(l => l.StartsWith("model name")).Split(new[] { ':' }, 2)[1].Trim(), cpus[0].Name);
        // The logical-processor counts, summed over all processors, must equal the number of
        // "processor" lines.
        Assert.Equal(cpuinfo.Count(l => l.StartsWith("processor")), cpus.Cast<Processor.Win32_Processor>().Sum(c => (int)c.NumberOfLogicalProcessors));

        var adapters = NetworkAdapter.GetWin32NetworkAdapters().Cast<NetworkAdapter.Win32_NetworkAdapter>().ToList();
        // Every interface under /sys/class/net needs exactly one adapter of that name, with its
        // MAC in upper case.
        foreach (string dir in Directory.GetDirectories("/sys/class/net"))
        {
            var a = adapters.Single(x => x.Name == Path.GetFileName(dir));
            Assert.Equal(Read(dir + "/address").ToUpperInvariant(), a.MACAddress);
        }
    }
}
