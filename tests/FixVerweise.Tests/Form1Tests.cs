/*
 * Drives the form's load handler against a fake Windows folder. The process's systemroot variable
 * is pointed at a fresh temp directory holding an empty MSCOMCTL.OCX with a chosen last-write
 * date, and the label and button texts set by the load handler are then checked.
 */
using System;
using System.IO;
using System.Reflection;
using FixVerweise;
using Xunit;

public class Form1Tests
{
    // Start: the last-write year of the system's MSCOMCTL.OCX decides between "not current" and "current".
    [Theory]
    [InlineData(2018, "Die Verweise für Cyneren sind nicht aktuell!", "Verweise aktualisieren")]
    [InlineData(2020, "Alle Verweise sind auf dem neusten Stand!", "Registrierung erneuern")]
    public void StartShowsStateOfMscomctl(int year, string message, string buttonText)
    {
        // A new GUID-named folder for each row keeps the two theory cases from sharing a file.
        var systemRoot = Path.Combine(Path.GetTempPath(), "fixverweise-" + Guid.NewGuid().ToString("N"));
        Environment.SetEnvironmentVariable("systemroot", systemRoot);
        // No SysWOW64 folder here, so the form checks the copy under system32.
        var ocx = Environment.ExpandEnvironmentVariables(@"%systemroot%\system32\MSCOMCTL.OCX");
        Directory.CreateDirectory(Path.GetDirectoryName(Path.GetFullPath(ocx)));
        File.WriteAllBytes(ocx, new byte[0]);
        File.SetLastWriteTime(ocx, new DateTime(year, 6, 1));
        try
        {
            using (var form = new Form1())
            {
                // Form1_Load is private, so it is found by name with non-public instance flags and
                // passed the form itself as sender.
                typeof(Form1).GetMethod("Form1_Load", BindingFlags.NonPublic | BindingFlags.Instance)
                    .Invoke(form, new object[] { form, EventArgs.Empty });

                Assert.StartsWith(message, form.LabelMessage.Text);
                Assert.Equal(buttonText, form.ButtonMSCOM.Text);
            }
        }
        finally
        {
            File.Delete(ocx);
        }
    }
}
