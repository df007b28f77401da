// Stands in for the 3D CAD host's add-in registration library: describes an add-in and runs its
// Register/Unregister from the command line (/register, /unregister), reporting what it did.
using System;
using System.Text.RegularExpressions;

namespace InventorRegistration
{
    public interface IAddInRegistrationInfo
    {
        string GuidString { get; }
        string DescriptiveName { get; }
        string ExecutablePath { get; }
        VersionSupportRule[] SupportedVersions { get; }
        void Register();
        void Unregister();
    }

    public enum VersionSupportType
    {
        /// <summary>The versions named, e.g. "11" or "11.5".</summary>
        SpecificVersions,
        /// <summary>The version named and every later one, e.g. "12..".</summary>
        AnyVersionsSince,
    }

    public class VersionSupportRule
    {
        private static readonly Regex s_version = new Regex(@"^\d+(\.\d+)?(\.\.)?$");

        public VersionSupportRule(VersionSupportType type, string versions)
        {
            Type = type;
            Versions = versions;
        }

        public VersionSupportType Type { get; private set; }
        public string Versions { get; private set; }

        internal bool IsValid
        {
            get
            {
                return Versions != null && s_version.IsMatch(Versions)
                    && (Type == VersionSupportType.AnyVersionsSince) == Versions.EndsWith("..");
            }
        }

        public override string ToString()
        {
            return Type == VersionSupportType.AnyVersionsSince ? Versions.TrimEnd('.') + " and later" : Versions;
        }
    }

    public static class Utils
    {
        /// <summary>
        /// Runs Register for /register (or /r), Unregister for /unregister (or /u). Returns 0 when done,
        /// 1 when the add-in's own step failed, 2 for bad arguments or a bad description.
        /// </summary>
        public static int DoAddInRegistration(string[] args, IAddInRegistrationInfo info)
        {
            bool? register = null;
            foreach (string arg in args)
            {
                string a = arg.TrimStart('/', '-').ToLowerInvariant();
                if (a == "register" || a == "r" || a == "regserver")
                    register = true;
                else if (a == "unregister" || a == "u" || a == "unregserver")
                    register = false;
                else
                {
                    Console.Error.WriteLine("Unknown argument: " + arg);
                    register = null;
                    break;
                }
            }
            if (register == null)
            {
                Console.Error.WriteLine("Usage: " + System.IO.Path.GetFileName(info.ExecutablePath) + " /register | /unregister");
                return 2;
            }

            Guid guid;
            if (!Guid.TryParse(info.GuidString, out guid))
            {
                Console.Error.WriteLine("Bad add-in id: " + info.GuidString);
                return 2;
            }
            foreach (VersionSupportRule rule in info.SupportedVersions)
            {
                if (!rule.IsValid)
                {
                    Console.Error.WriteLine("Bad version rule: " + rule.Type + " " + rule.Versions);
                    return 2;
                }
            }

            try
            {
                if (register.Value)
                    info.Register();
                else
                    info.Unregister();
            }
            catch (Exception e)
            {
                Console.Error.WriteLine((register.Value ? "Registration" : "Unregistration") + " of " + info.DescriptiveName + " failed: " + e.Message);
                return 1;
            }

            Console.WriteLine((register.Value ? "Registered " : "Unregistered ") + info.DescriptiveName + " " + guid.ToString("B").ToUpperInvariant()
                + " (" + info.ExecutablePath + ") for host versions " + string.Join(", ", Array.ConvertAll(info.SupportedVersions, r => r.ToString())));
            return 0;
        }
    }
}
