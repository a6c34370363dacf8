/*
 * Checks the last write year of MSCOMCTL.OCX in the system folder, shows its state, and lets the
 * user install and register the bundled copy, or re-register an existing one, through an elevated
 * command script. The load handler picks the folder and then calls CheckMSCOM, which sets the
 * label, the underline colour, the button text and boolFixDone. The click handler uses the button
 * text to pick its mode, runs the script, rechecks through CheckMSCOM and arms TimerClose.
 * TimerClose ends the process after its interval.
 */
using System;
using Microsoft.VisualBasic;
using Microsoft.VisualBasic.CompilerServices;
using FixVerweise.My.Resources;
using System.Diagnostics;
using System.Drawing;
using System.IO;
using System.Threading;
using System.Windows.Forms;

namespace FixVerweise
{
    public partial class Form1
    {

        /// <summary>
        /// The colours are boxed Color values set in the constructor; CheckMSCOM casts them back to
        /// Color before use.
        /// </summary>
        public object colorCynerenOrange;
        public object colorCynerenYellow;
        public object colorCynerenGreen;
        public object colorCynerenRed1;
        public object colorCynerenRed2;
        private string strBasePath;
        private string strPathToMSCOM;

        /// <summary>
        /// Set to true only by CheckMSCOM when the control is current; the click handler reads it
        /// after the script to choose between closing quietly and showing the administrator hint.
        /// </summary>
        private bool boolFixDone;

        private void Form1_Load(object sender, EventArgs e)
        {
            // SysWOW64 exists only on 64-bit Windows, so without it the path falls back to
            // system32.
            if (Directory.Exists(strBasePath) == false)
                strPathToMSCOM = Environment.ExpandEnvironmentVariables(@"%systemroot%\system32\MSCOMCTL.OCX");
            try
            {
                // With no command-line arguments, index 0 throws; the empty catch swallows that,
                // and the form loads as usual.
                if (My.MyProject.Application.CommandLineArgs[0] == "Cyneren")
                {
                    switch (File.GetLastWriteTime(strPathToMSCOM).Year.ToString())
                    {
                        // An ordinal string comparison of four-digit years orders them like
                        // numbers, so "2018" is before "2019". A missing file reports a 1601
                        // timestamp and also counts as old.
                        case var year when string.CompareOrdinal(year, "2019") < 0:
                        {
                            break;
                        }

                        // Launched with "Cyneren" and the control already from 2019 or later, the
                        // process ends before the form appears.
                        default:
                            {
                                Environment.Exit(0);
                                break;
                            }
                    }
                }
            }
            catch (Exception ex)
            {
            }

            CheckMSCOM();
        }

        private void CheckMSCOM()
        {

            // Prüfen ob eine neue MSCOMCTL.OCX im Systemordner liegt
            switch (File.GetLastWriteTime(strPathToMSCOM).Year.ToString())
            {
                case var year when string.CompareOrdinal(year, "2019") < 0:
                    {
                        // Ist noch alte MSCOMCTL.OCX
                        LabelMessage.Text = "Die Verweise für Cyneren sind nicht aktuell!" + "\r\n" + "Klicken sie auf 'Verweise aktualisieren' um dies zu beheben." + "\r\n" + "Für diesen Schritt benötigen sie Adminrechte.";
                        // A null field falls back to default(Color).
                        Labelunderline.BackColor = (Color)(colorCynerenRed1 ?? default(Color));
                        break;
                    }

                default:
                    {
                        // Ist neue MSCOmCTL.ocx
                        LabelMessage.Text = "Alle Verweise sind auf dem neusten Stand!";
                        Labelunderline.BackColor = (Color)(colorCynerenGreen ?? default(Color));
                        boolFixDone = true;
                        // This text is the mode switch that ButtonMSCOM_Click tests, so changing
                        // the wording here requires the same change there.
                        ButtonMSCOM.Text = "Registrierung erneuern";
                        break;
                    }
            }
        }

        private void ButtonMSCOM_Click(object sender, EventArgs e)
        {
            // The flag is cleared so that only the CheckMSCOM call after the script can set it
            // again.
            boolFixDone = false;
            if (ButtonMSCOM.Text == "Registrierung erneuern")
            {
                File.WriteAllText(Application.StartupPath + @"\registerMSCOM.cmd", Resources.reregisterMSCOM);
                Thread.Sleep(450);
                // The "runas" verb asks Windows for elevation; if the user declines, Process.Start
                // throws and the catch below shows the message.
                var startInfo = new ProcessStartInfo() { Verb = "runas", FileName = Application.StartupPath + @"\registerMSCOM.cmd" };
                try
                {
                    var process = Process.Start(startInfo);
                    process.WaitForExit();
                    File.Delete(Application.StartupPath + @"\registerMSCOM.cmd");
                    // The script's exit code decides which message appears; this branch does no
                    // recheck and does not close the window.
                    if (process.ExitCode == 0)
                        MessageBox.Show("Die Verweise wurden neu registriert.", "FixVerweise", MessageBoxButtons.OK, MessageBoxIcon.Information);
                    else
                        Interaction.MsgBox("Fehler beim Aktualisieren der Verweise | Exitcode " + process.ExitCode, MsgBoxStyle.OkOnly);
                }
                catch (Exception ex)
                {
                    Interaction.MsgBox("Fehler beim Aktualisieren der Verweise | " + ex.Message, MsgBoxStyle.OkOnly);
                }
            }
            else
            {
                // Dateien schreiben
                File.WriteAllBytes(Application.StartupPath + @"\MSCOMCTL.OCX", Resources.MSCOMCTL);
                File.WriteAllText(Application.StartupPath + @"\registerMSCOM.cmd", Resources.registerMSCOM);
                Thread.Sleep(1500);
                var startInfo = new ProcessStartInfo() { Verb = "runas", FileName = Application.StartupPath + @"\registerMSCOM.cmd" };
                try
                {
                    // Process.Start does not wait for the script; WaitForExit holds the recheck
                    // and the deletion of the files it uses until the script has ended.
                    var process = Process.Start(startInfo);
                    process.WaitForExit();
                    // This recheck reads the file date again after the script has ended and
                    // refreshes the label, the underline colour and boolFixDone.
                    CheckMSCOM();
                    File.Delete(Application.StartupPath + @"\registerMSCOM.cmd");
                    File.Delete(Application.StartupPath + @"\MSCOMCTL.OCX");
                    // Wenn OK Fenster nach 3 sek schließen
                    if (boolFixDone == true)
                    {
                        // TimerClose has a 3500 ms interval, so the window closes about 3.5
                        // seconds after a successful fix.
                        TimerClose.Start();
                    }
                    else
                    {
                        // Wenn nicht OK, Hinweis auf Adminrechte geben.
                        Interaction.MsgBox("Fehler beim Aktualisieren der Verweise! " + "\r\n" + @"Starten Sie bitte das Programm unter " + Application.StartupPath + @"\FixVerweise.exe" + "\r\n" + "direkt als Administrator.", MsgBoxStyle.OkOnly);
                        // The window also closes after a failed fix, once the message box is
                        // dismissed.
                        TimerClose.Start();
                    }
                }
                catch (Exception ex)
                {
                    Interaction.MsgBox("Fehler beim Aktualisieren der Verweise | " + ex.Message, MsgBoxStyle.OkOnly);
                }
            }
        }

        private void TimerClose_Tick(object sender, EventArgs e)
        {
            // Environment.Exit ends the whole process with code 0, not just this form.
            Environment.Exit(0);
        }
    }
}
