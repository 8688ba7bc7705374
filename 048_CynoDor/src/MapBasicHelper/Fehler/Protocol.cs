/*
 * Passes any exception to a new shared Protocol instance, created once per call.
 */
using System;

namespace CynoDor.MapBasicHelper.Fehler
{

    public class Protocol
    {

        public static void Write(Exception ex)
        {
            CynoDor.Shared.Error.Protocol protocol = new CynoDor.Shared.Error.Protocol();
            protocol.Write(ex);
        }

    }

}
