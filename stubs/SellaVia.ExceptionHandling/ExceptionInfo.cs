// Stand-in for the maker's SellaVia.ExceptionHandling library (not available): the details of an
// exception (type, message, stack, data, inner exceptions), saved as XML.
using System;
using System.Collections;
using System.Linq;
using System.Xml.Linq;

namespace SellaVia.ExceptionHandling
{
    public class ExceptionInfo
    {
        private readonly Exception exception;

        public ExceptionInfo(Exception exception)
        {
            this.exception = exception;
        }

        public void Save(string fileName)
        {
            ToDocument().Save(fileName);
        }

        /// <summary>The details as the XML that Save writes.</summary>
        public override string ToString()
        {
            return ToDocument().ToString();
        }

        private XDocument ToDocument()
        {
            return new XDocument(new XElement("ExceptionInfo", new XAttribute("Time", DateTime.Now.ToString("s")), ToXml(exception)));
        }

        private static XElement ToXml(Exception ex)
        {
            if (ex == null)
                return null;
            return new XElement("Exception", new XAttribute("Type", ex.GetType().FullName),
                new XElement("Message", ex.Message),
                new XElement("StackTrace", ex.StackTrace),
                ex.Data.Cast<DictionaryEntry>().Select(d => new XElement("Data", new XAttribute("Key", d.Key), Convert.ToString(d.Value))),
                ToXml(ex.InnerException));
        }
    }
}
