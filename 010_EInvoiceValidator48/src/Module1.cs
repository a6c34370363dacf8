/*
 * Runs one validation of a fixed local invoice file and prints the exception message, which lists
 * the errors found, if validation fails.
 */
using System;
using System.Xml.XPath;
using net.sf.saxon.s9api;
using javax.xml.transform.stream;
using java.io;
using javax.xml.transform;
using Microsoft.VisualBasic.CompilerServices;

namespace EInvoiceValidator_4_8
{
    // test code
    internal static class Module1
    {
        public static void Main()
        {
            // The base path is relative to the working directory and keeps its trailing slash,
            // which the validator's path concatenation needs.
            var eValidator = new EInvoiceValidator("../../src/");

            try
            {
                // factur-x
                eValidator.Validate(@"F:\Entwicklung\PROJEKTE\E-Rechnung\Echte Rechnungen\xml\factur-x_cleverReach.xml");
            }
            catch (Exception ex)
            {
                ProjectData.SetProjectError(ex);
                Console.WriteLine(ex.Message);
                ProjectData.ClearProjectError();
            }
        }
    }
}
