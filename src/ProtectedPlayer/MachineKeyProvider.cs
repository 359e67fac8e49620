using System;
using System.Security.Cryptography;
using System.Text;
using Microsoft.Win32;

namespace PLayer
{
    /// <summary>
    /// A key that stays the same on this machine: a hash of the system's machine id, or of the
    /// machine's name where there is none.
    /// </summary>
    public static class MachineKeyProvider
    {
        public static string GetMachineKey()
        {
            string id = Registry.GetValue(@"HKEY_LOCAL_MACHINE\SOFTWARE\Microsoft\Cryptography", "MachineGuid", null) as string
                ?? Environment.MachineName;
            using (var sha = SHA256.Create())
            {
                return BitConverter.ToString(sha.ComputeHash(Encoding.UTF8.GetBytes(id))).Replace("-", "");
            }
        }
    }
}
