/*
 * Exception that wraps an inner exception and prefixes its message with context: the control type
 * and id, a bare control id, or dialog details from an IKarteiBl. The original exception stays
 * available as InnerException.
 */
using System;
using CynoDor.Contracts.Developer;
using CynoDor.Extensions.TypeExtensions;

namespace CynoDor.Shared.Error
{
    public class DeveloperException : Exception
    {
        public IGcfControlInfo ControlInfo { get; set; }

        public DeveloperException(IGcfControlInfo ctlInfo, Exception innerException) :
            base($"(Control Type: {ctlInfo.Typ} ControlId: {ctlInfo.Id}) --> {innerException.Message}", innerException)
        {}

        public DeveloperException(long ctlId, Exception innerException) :
            base($"(ControlId: {ctlId}) --> {innerException.Message}", innerException)
        { }

        public DeveloperException(IKarteiBl bl, Exception innerException) : base(GetMessage(bl, innerException), innerException)
        { }

        /// <summary>
        /// Falls back to the plain inner message when GetDialogInfo returns null or any step
        /// throws. The key query has its own guard, so its failure only drops the "=value" part.
        /// </summary>
        private static string GetMessage(IKarteiBl bl, Exception innerException)
        {
            var message = innerException.Message;
            try
            {
                var kInfo = bl.GetDialogInfo();
                if (kInfo == null)
                    return message;
                var recInfo = string.Empty;
                try
                {
                    var masterTable = bl.GetSelectionNameMain();
                    var result = bl.DataGis.Table(masterTable).ExecuteScalar(
                        "SELECT " + masterTable + "." + kInfo.Schluesselspalte +
                        " FROM " + masterTable, true);

                    // A scalar result of 42 gives "=42", which appears right after the key column
                    // name in the message.
                    recInfo = "=" + result;
                }
                catch (Exception)
                {
                }
                message = $"Fehler im Dialog Id={kInfo.Id} (Tabelle {kInfo.Tabelle} mit KeyCol {kInfo.Schluesselspalte}{recInfo}) -> {innerException.Message}";
            }
            catch (Exception)
            {
            }

            return message;
        }
    }
}
