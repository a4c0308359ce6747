// Stand-in for Windows' System.Management (the WMI client), part of stubs/Management. It answers
// WQL "SELECT <*|names> FROM <class> [WHERE <name> = '<value>']" for this machine only (localhost,
// ".", 127.0.0.1 or the host name), from /proc and the mounted file systems, for the classes
// Win32_OperatingSystem, Win32_Processor and Win32_LogicalDisk. Any other computer fails as an
// unreachable one does.
using System.Collections;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Net;
using System.Runtime.InteropServices;
using System.Text.RegularExpressions;
using System.Threading;

namespace System.Management
{
    public class ManagementScope
    {
        public ManagementScope(string path)
        {
            Path = path;
        }

        public string Path { get; private set; }

        /// <summary>The computer named in "\\computer\root\cimv2".</summary>
        internal string Computer
        {
            // In System.Management, a path with no computer before it, such as "root\cimv2", means
            // this machine. Here its first segment ("root") is taken as the computer name, so Get
            // throws the unavailable-server COMException.
            get { return Path.TrimStart('\\').Split('\\')[0]; }
        }
    }

    public class ObjectQuery
    {
        public ObjectQuery(string queryString)
        {
            QueryString = queryString;
        }

        public string QueryString { get; private set; }
    }

    public class ManagementObjectSearcher
    {
        private static readonly Regex Wql = new Regex(
            @"^\s*SELECT\s+(?<names>\*|[\w\s,]+?)\s+FROM\s+(?<class>\w+)(\s+WHERE\s+(?<where>\w+)\s*=\s*'(?<value>[^']*)')?\s*$",
            RegexOptions.IgnoreCase);

        private readonly ManagementScope _scope;
        private readonly ObjectQuery _query;

        public ManagementObjectSearcher(ManagementScope scope, ObjectQuery query)
        {
            _scope = scope;
            _query = query;
        }

        public ManagementObjectCollection Get()
        {
            string computer = _scope.Computer;
            if (!(computer == "." || computer == "127.0.0.1" || string.Equals(computer, "localhost", StringComparison.OrdinalIgnoreCase)
                || string.Equals(computer, Dns.GetHostName(), StringComparison.OrdinalIgnoreCase)))
            {
                throw new COMException("The RPC server is unavailable. (Exception from HRESULT: 0x800706BA)", unchecked((int)0x800706BA));
            }
            Match match = Wql.Match(_query.QueryString);
            if (!match.Success)
            {
                throw new ManagementException("Invalid query");
            }
            IEnumerable<Dictionary<string, object>> instances = Instances(match.Groups["class"].Value);
            if (match.Groups["where"].Success)
            {
                string name = match.Groups["where"].Value;
                string value = match.Groups["value"].Value;
                instances = instances.Where(i => i.ContainsKey(name) && string.Equals(Convert.ToString(i[name]), value, StringComparison.OrdinalIgnoreCase));
            }
            string names = match.Groups["names"].Value;
            var result = new List<ManagementObject>();
            foreach (Dictionary<string, object> instance in instances)
            {
                if (names != "*")
                {
                    var selected = new Dictionary<string, object>(StringComparer.OrdinalIgnoreCase);
                    foreach (string name in names.Split(',').Select(n => n.Trim()))
                    {
                        if (!instance.ContainsKey(name))
                        {
                            throw new ManagementException("Invalid query");
                        }
                        selected[name] = instance[name];
                    }
                    result.Add(new ManagementObject(selected));
                }
                else
                {
                    result.Add(new ManagementObject(instance));
                }
            }
            return new ManagementObjectCollection(result);
        }

        /// <summary>
        /// Each instance holds only the properties set in OperatingSystem, Processors and
        /// LogicalDisks. The real WMI classes have many more, which read as null when unset. Here,
        /// reading any other property throws ManagementException "Not found", and naming it in
        /// SELECT gives "Invalid query".
        /// </summary>
        private static IEnumerable<Dictionary<string, object>> Instances(string className)
        {
            switch (className.ToLowerInvariant())
            {
                case "win32_operatingsystem":
                    return new[] { OperatingSystem() };
                case "win32_processor":
                    return Processors();
                case "win32_logicaldisk":
                    return LogicalDisks();
                default:
                    throw new ManagementException("Invalid class");
            }
        }

        private static Dictionary<string, object> NewInstance()
        {
            return new Dictionary<string, object>(StringComparer.OrdinalIgnoreCase);
        }

        private static Dictionary<string, object> OperatingSystem()
        {
            Dictionary<string, string> release = File.ReadAllLines("/etc/os-release")
                .Where(l => l.Contains("="))
                .ToDictionary(l => l.Substring(0, l.IndexOf('=')), l => l.Substring(l.IndexOf('=') + 1).Trim('"'));
            Dictionary<string, ulong> memory = File.ReadAllLines("/proc/meminfo")
                .ToDictionary(l => l.Substring(0, l.IndexOf(':')), l => ulong.Parse(l.Substring(l.IndexOf(':') + 1).Trim().Split(' ')[0]));
            Dictionary<string, object> os = NewInstance();
            os["Caption"] = release["PRETTY_NAME"];
            os["Version"] = File.ReadAllText("/proc/sys/kernel/osrelease").Trim();
            os["CSName"] = Dns.GetHostName();
            os["TotalVisibleMemorySize"] = memory["MemTotal"];
            os["FreePhysicalMemory"] = memory["MemAvailable"];
            return os;
        }

        /// <summary>One instance per processor package, with its load over a short sample.</summary>
        private static IEnumerable<Dictionary<string, object>> Processors()
        {
            var packages = new List<Dictionary<string, string>>();
            var current = new Dictionary<string, string>();
            foreach (string line in File.ReadAllLines("/proc/cpuinfo").Concat(new[] { "" }))
            {
                int colon = line.IndexOf(':');
                if (colon < 0)
                {
                    if (current.Count > 0)
                    {
                        packages.Add(current);
                    }
                    current = new Dictionary<string, string>();
                    continue;
                }
                current[line.Substring(0, colon).Trim()] = line.Substring(colon + 1).Trim();
            }
            ushort load = Load();
            return packages
                .GroupBy(p => p.ContainsKey("physical id") ? p["physical id"] : "0")
                .Select(g =>
                {
                    Dictionary<string, object> processor = NewInstance();
                    processor["DeviceID"] = "CPU" + g.Key;
                    processor["Name"] = g.First().ContainsKey("model name") ? g.First()["model name"] : "";
                    processor["NumberOfLogicalProcessors"] = (uint)g.Count();
                    // Real WMI reports each processor's own load. This stub measures the
                    // machine-wide "cpu " line of /proc/stat once per query, after the 200 ms
                    // pause in Load, and gives every package that same figure.
                    processor["LoadPercentage"] = load;
                    return processor;
                })
                .ToList();
        }

        private static ushort Load()
        {
            ulong[] first = CpuTimes();
            Thread.Sleep(200);
            ulong[] second = CpuTimes();
            double total = second.Sum(v => (double)v) - first.Sum(v => (double)v);
            double idle = (second[3] + second[4]) - (double)(first[3] + first[4]);
            return total <= 0 ? (ushort)0 : (ushort)Math.Round(100 * (total - idle) / total);
        }

        private static ulong[] CpuTimes()
        {
            string line = File.ReadAllLines("/proc/stat").First(l => l.StartsWith("cpu "));
            return line.Split(new[] { ' ' }, StringSplitOptions.RemoveEmptyEntries).Skip(1).Select(ulong.Parse).ToArray();
        }

        /// <summary>One instance per mounted block device, at its first mount point.</summary>
        private static IEnumerable<Dictionary<string, object>> LogicalDisks()
        {
            var disks = new List<Dictionary<string, object>>();
            var devices = new HashSet<string>();
            foreach (string line in File.ReadAllLines("/proc/mounts"))
            {
                string[] fields = line.Split(' ');
                if (!fields[0].StartsWith("/dev/") || !devices.Add(fields[0]))
                {
                    continue;
                }
                var drive = new DriveInfo(fields[1]);
                Dictionary<string, object> disk = NewInstance();
                // Real Win32_LogicalDisk gives a drive letter such as "C:" as DeviceID, the volume
                // label as VolumeName and a Description that follows the drive type. This stub
                // puts the mount point, the device path and a fixed "Local Fixed Disk" there.
                disk["DeviceID"] = fields[1];
                disk["Description"] = "Local Fixed Disk";
                disk["FileSystem"] = fields[2];
                disk["Size"] = (ulong)drive.TotalSize;
                disk["FreeSpace"] = (ulong)drive.AvailableFreeSpace;
                disk["VolumeName"] = fields[0];
                disks.Add(disk);
            }
            return disks;
        }
    }

    public class ManagementObjectCollection : IEnumerable
    {
        private readonly List<ManagementObject> _objects;

        internal ManagementObjectCollection(List<ManagementObject> objects)
        {
            _objects = objects;
        }

        public int Count
        {
            get { return _objects.Count; }
        }

        public IEnumerator GetEnumerator()
        {
            return _objects.GetEnumerator();
        }
    }

    public class ManagementBaseObject
    {
        private readonly Dictionary<string, object> _values;

        internal ManagementBaseObject(Dictionary<string, object> values)
        {
            _values = values;
        }

        public object this[string propertyName]
        {
            get
            {
                if (!_values.ContainsKey(propertyName))
                {
                    throw new ManagementException("Not found");
                }
                return _values[propertyName];
            }
        }

        public PropertyDataCollection Properties
        {
            get { return new PropertyDataCollection(_values.Select(v => new PropertyData(v.Key, v.Value)).ToList()); }
        }
    }

    public class ManagementObject : ManagementBaseObject
    {
        internal ManagementObject(Dictionary<string, object> values) : base(values)
        {
        }
    }

    public class PropertyDataCollection : IEnumerable
    {
        private readonly List<PropertyData> _properties;

        internal PropertyDataCollection(List<PropertyData> properties)
        {
            _properties = properties;
        }

        public IEnumerator GetEnumerator()
        {
            return _properties.GetEnumerator();
        }
    }

    public class PropertyData
    {
        internal PropertyData(string name, object value)
        {
            Name = name;
            Value = value;
        }

        public string Name { get; private set; }

        public object Value { get; private set; }
    }

    public class ManagementException : SystemException
    {
        public ManagementException(string message) : base(message)
        {
        }
    }
}
