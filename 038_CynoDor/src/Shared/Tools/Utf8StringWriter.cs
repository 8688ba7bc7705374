/*
 * A StringWriter that reports UTF-8 as its Encoding, where StringWriter itself reports UTF-16.
 */
using System.IO;
using System.Text;

namespace CynoDor.Shared.Tools
{
    public class Utf8StringWriter : StringWriter
    {
        public override Encoding Encoding
        {
            get { return Encoding.UTF8; }
        }
    }
}
