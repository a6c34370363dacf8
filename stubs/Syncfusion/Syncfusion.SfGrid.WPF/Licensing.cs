// Stand-in for Syncfusion.Licensing's SyncfusionLicenseProvider. The stand-in cannot validate a Syncfusion key:
// a registered key is kept, and IsLicenseValid stays False (the grid notes this once in the trace output).
using System.Diagnostics;

namespace Syncfusion.Licensing
{
    public static class SyncfusionLicenseProvider
    {
        internal static string RegisteredKey;
        private static bool noted;

        public static void RegisterLicense(string licenseKey) { RegisteredKey = licenseKey; }

        /// <summary>No key is accepted by the stand-in: there is nothing to check it against.</summary>
        public static bool IsLicenseValid { get { return false; } }

        internal static void NoteUnlicensed()
        {
            if (noted) return;
            noted = true;
            Trace.TraceWarning(RegisteredKey == null
                ? "Syncfusion: no licence key registered."
                : "Syncfusion: the registered licence key could not be validated.");
        }
    }
}
