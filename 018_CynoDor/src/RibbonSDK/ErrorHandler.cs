/*
 * Reports exceptions: Show displays a short message box and then logs through Protocol, while
 * Write only logs.
 */
using CynoDor.Gis.MapInfo64.Error;
using System;
using System.Windows;

namespace CynoDor.RibbonSDK
{
    public static class ErrorHandler
    {
        public static void Show(Exception ex)
        {
            var i = new Info(ex);
            // The message box is modal, so logging waits until the user closes it.
            MessageBox.Show(i.GetMessage(Info.StackDetail.Short));
            Protocol.Write(i);
        }
        public static void Write(Exception ex)
        {
            Protocol.Write(ex);
        }
    }
}
