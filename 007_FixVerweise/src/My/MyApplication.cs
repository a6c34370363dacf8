// The My classes that the Visual Basic compiler and the VS designers generate and C# does not:
// MyApplication (start, main form), MyComputer, MySettingsProperty and My.Resources.Resources.
namespace FixVerweise.My
{
    using System;
    using System.ComponentModel;
    using System.Diagnostics;
    using Microsoft.VisualBasic;
    using Microsoft.VisualBasic.ApplicationServices;
    using Microsoft.VisualBasic.CompilerServices;

    [EditorBrowsable(EditorBrowsableState.Never)]
    internal partial class MyApplication : WindowsFormsApplicationBase
    {
        /// <summary>
        /// Entry point of the process. It runs in a single-threaded apartment, which Windows Forms
        /// needs for its controls and the clipboard.
        /// </summary>
        [STAThread]
        [DebuggerHidden()]
        internal static void Main(string[] Args)
        {
            // This must run before the first window is created, or Windows Forms throws
            // InvalidOperationException. The value is the one WindowsFormsApplicationBase
            // provides.
            System.Windows.Forms.Application.SetCompatibleTextRenderingDefault(UseCompatibleTextRendering);
            // Run starts the Visual Basic application model. It calls OnCreateMainForm, shows that
            // form and returns only when the application shuts down.
            MyProject.Application.Run(Args);
        }

        /// <summary>
        /// Windows authentication makes the current Windows account the principal of the
        /// application's thread.
        /// </summary>
        [DebuggerStepThrough()]
        public MyApplication() : base(AuthenticationMode.Windows)
        {
            // Several copies of the program may run at the same time.
            IsSingleInstance = false;
            EnableVisualStyles = true;
            // My.Settings are written back when the application exits normally.
            SaveMySettingsOnExit = true;
            // The process ends when the main form closes, even if other forms are still open.
            ShutdownStyle = ShutdownMode.AfterMainFormCloses;
        }

        [DebuggerStepThrough()]
        protected override void OnCreateMainForm()
        {
            // Run calls this once during startup. The form set here is the main form whose closing
            // ends the application.
            MainForm = MyProject.Forms.Form1;
        }
    }

    [EditorBrowsable(EditorBrowsableState.Never)]
    internal partial class MyComputer : Microsoft.VisualBasic.Devices.Computer
    {
        [DebuggerHidden()]
        public MyComputer() : base()
        {
        }
    }

    [StandardModule()]
    [HideModuleName()]
    internal static class MySettingsProperty
    {
        internal static MySettings Settings
        {
            get { return MySettings.Default; }
        }
    }
}

namespace FixVerweise.My.Resources
{
    using System.Globalization;
    using System.Resources;

    [Microsoft.VisualBasic.CompilerServices.StandardModule()]
    [Microsoft.VisualBasic.HideModuleName()]
    internal static class Resources
    {
        /// <summary>
        /// The ResourceManager property creates this on first use and keeps it for every later
        /// lookup.
        /// </summary>
        private static ResourceManager resourceMan;

        internal static ResourceManager ResourceManager
        {
            get
            {
                // The base name must match the name of the resources embedded in this assembly, or
                // every lookup throws MissingManifestResourceException.
                if (resourceMan == null)
                    resourceMan = new ResourceManager("FixVerweise.My.Resources", typeof(Resources).Assembly);
                return resourceMan;
            }
        }

        /// <summary>
        /// This is null unless set, and then ResourceManager looks resources up for the current UI
        /// culture.
        /// </summary>
        internal static CultureInfo Culture { get; set; }

        internal static byte[] MSCOMCTL
        {
            // Gives null when no resource has this name. A resource of another type makes the cast
            // throw InvalidCastException.
            get { return (byte[])ResourceManager.GetObject("MSCOMCTL", Culture); }
        }

        internal static string registerMSCOM
        {
            // GetString gives null for a name that is missing.
            get { return ResourceManager.GetString("registerMSCOM", Culture); }
        }

        internal static string reregisterMSCOM
        {
            get { return ResourceManager.GetString("reregisterMSCOM", Culture); }
        }
    }
}
