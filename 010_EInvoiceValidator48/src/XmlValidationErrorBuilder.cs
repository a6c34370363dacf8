/*
 * Collects validation messages from two sources, failed Schematron asserts in an SVRL report and
 * events raised by XSD validation, into separate error and warning lists, and formats each list as
 * one text block. EInvoiceValidator fills it from the SVRL report first, then passes
 * ValidationEventHandler to XmlDocument.Validate, and then reads GetErrors.
 */
using System.Collections.Generic;
using System.Text;
using System.Xml;
using System.Xml.Schema;

namespace EInvoiceValidator_4_8
{
    public class XmlValidationErrorBuilder
    {

        // collect errors and warnings during validation
        private List<string> _errors;

        /// <summary>
        /// Filled only by the XSD event handler; SVRL parsing never adds to it.
        /// </summary>
        private List<string> _warnings;

        public XmlValidationErrorBuilder()
        {
            _errors = new List<string>();
            _warnings = new List<string>();
        }

        // validation eventHandler
        public void ValidationEventHandler(object sender, ValidationEventArgs args)
        {
            // XmlSeverityType has only Error and Warning, so every event lands in exactly one
            // list.
            if (args.Severity == XmlSeverityType.Error)
                _errors.Add(args.Message);
            else if (args.Severity == XmlSeverityType.Warning)
                _warnings.Add(args.Message);
        }

        /// <summary>
        /// Both branches select the same asserts and add each one's svrl:text to the errors, so
        /// isXrechnung does not change the result.
        /// </summary>
        public void ParseValidationTransformation(XmlDocument transformValiRes, bool isXrechnung)
        {            
            var namespaceManager = new XmlNamespaceManager(transformValiRes.NameTable);

            // the extraction is of asserts is currently quite simple!!
            if (isXrechnung != true)
            {

                // to prevent error: prefix was not defined
                namespaceManager.AddNamespace("svrl", "http://purl.oclc.org/dsdl/svrl");

                // In XPath 1.0, @flag!='warning' is false when the attribute is absent. An assert
                // with flag='fatal' is kept, while asserts with flag='warning' or with no flag
                // attribute are skipped.
                var asserts = transformValiRes.SelectNodes("//svrl:failed-assert[@flag!='warning']", namespaceManager);

                foreach (XmlNode a in asserts)
                {
                    _errors.Add(a.SelectSingleNode("./svrl:text", namespaceManager).InnerText);
                }
            }
            else
            {

                // to prevent error: prefix was not defined
                namespaceManager.AddNamespace("svrl", "http://purl.oclc.org/dsdl/svrl");

                // Same selection and filter as in the other branch, with the matches also added to
                // the errors.
                var assertsWarnings = transformValiRes.SelectNodes("//svrl:failed-assert[@flag!='warning']", namespaceManager);
                
                foreach (XmlNode aw in assertsWarnings)
                {
                    _errors.Add(aw.SelectSingleNode("./svrl:text", namespaceManager).InnerText);
                }
            }

        }

        // get errors from eventHandler
        public string GetErrors()
        {
            // return errors only if errors exist
            if (_errors.Count == 0)
            {
                // Callers test for null, not for an empty string, to detect that there were no
                // errors.
                return null;
            }

            // Example: messages A and B give the header line with 2, then "* A" and "* B", each
            // ending with Environment.NewLine.
            var builder = new StringBuilder();
            builder.Append("The following ");
            builder.Append(_errors.Count.ToString());
            builder.AppendLine(" error(s) were found while validating the XML document:");
            foreach (string s in _errors)
            {
                builder.Append("* ");
                builder.AppendLine(s);
            }

            return builder.ToString();
        }

        public string GetWarnings()
        {
            // return warnings only if warnings exist
            if (_warnings.Count == 0)
            {
                // Uses the same null convention and text layout as GetErrors.
                return null;
            }

            var builder = new StringBuilder();
            builder.Append("The following ");
            builder.Append(_warnings.Count.ToString());
            builder.AppendLine(" warning(s) were found while validating the XML document:");
            foreach (string s in _warnings)
            {
                builder.Append("* ");
                builder.AppendLine(s);
            }

            return builder.ToString();
        }
    }
}
