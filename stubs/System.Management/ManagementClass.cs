// Stand-in for the few members of System.Management (WMI) that the key player calls, for Mono
// on Linux, where the framework's assembly throws NotImplementedException. The class
// Win32_ComputerSystemProduct has one instance, whose UUID is this machine's: the one in
// /sys/class/dmi/id/product_uuid, else /etc/machine-id, in the 8-4-4-4-12 form.
using System.Collections.Generic;
using System.IO;

namespace System.Management
{
    public class ManagementClass
    {
        private readonly string path;

        public ManagementClass(string path)
        {
            this.path = path;
        }

        public ManagementObjectCollection GetInstances()
        {
            ManagementObjectCollection instances = new ManagementObjectCollection();
            if (path == "Win32_ComputerSystemProduct")
            {
                ManagementObject product = new ManagementObject();
                product.Properties["UUID"] = new PropertyData { Value = MachineUuid() };
                instances.Add(product);
            }
            return instances;
        }

        private static string MachineUuid()
        {
            string text;
            try
            {
                text = File.ReadAllText("/sys/class/dmi/id/product_uuid");
            }
            catch (Exception e) when (e is IOException || e is UnauthorizedAccessException)
            {
                text = File.ReadAllText("/etc/machine-id");
            }
            return new Guid(text.Trim()).ToString().ToUpperInvariant();
        }
    }

    public class ManagementObjectCollection : List<ManagementObject>
    {
    }

    public class ManagementObject
    {
        public Dictionary<string, PropertyData> Properties { get; } = new Dictionary<string, PropertyData>();
    }

    public class PropertyData
    {
        public object Value { get; set; }
    }
}
