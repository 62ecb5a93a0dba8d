// Stand-in for the maker's Dormevo.Utility.Management: WMI's processor query throws
// NotImplementedException on Mono, so the processor id is made from what the kernel tells of it.
using System;
using System.IO;
using System.Security.Cryptography;
using System.Text;

namespace Dormevo.Utility.Management
{
    public class ManagementInfo
    {
        private static readonly string[] ProcessorFields = { "vendor_id", "cpu family", "model", "model name", "stepping",
            "CPU implementer", "CPU architecture", "CPU variant", "CPU part", "CPU revision" };

        /// <summary>
        /// A stable id of this machine's processor: 16 hexadecimal digits hashed from the first
        /// processor's identifying fields in /proc/cpuinfo.
        /// </summary>
        public static string GetProcesserID()
        {
            StringBuilder id = new StringBuilder();
            if (File.Exists("/proc/cpuinfo"))
            {
                foreach (string line in File.ReadAllLines("/proc/cpuinfo"))
                {
                    if (line.Trim() == "") break;
                    int colon = line.IndexOf(':');
                    if (colon > 0 && Array.IndexOf(ProcessorFields, line.Substring(0, colon).Trim()) >= 0)
                        id.AppendLine(line.Trim());
                }
            }
            if (id.Length == 0)
                id.Append(Environment.ProcessorCount).Append(Environment.MachineName);
            using (SHA256 sha = SHA256.Create())
                return BitConverter.ToString(sha.ComputeHash(Encoding.UTF8.GetBytes(id.ToString())), 0, 8).Replace("-", "");
        }
    }
}
