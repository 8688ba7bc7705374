/*
 * Turns a byte count into whole-unit text, dividing by 1024 while the value exceeds 1024 and
 * dropping remainders.
 */
using System;
using System.IO;

namespace CynoDor.Shared.Extensions
{
    public static class FileInfoExtensions
    {
        public static string ToSizeText(this FileInfo fi)
        {
            String[] suf = { "B", "KB", "MB", "GB", "TB" };
            int lev = 0;

            long size = fi.Length;
            // Strictly greater: 1024 stays "1024 B", 1536 becomes 1 and "1 KB", and 3000000
            // becomes 2929, then 2, giving "2 MB".
            while (size > 1024)
            {
                size = size / 1024;
                lev++;
            }

            return String.Format("{0} {1}", size, suf[lev]);
        }

        public static string ToSizeText(this long size)
        {
            String[] suf = { "B", "KB", "MB", "GB", "TB" };
            int lev = 0;

            while (size > 1024)
            {
                size = size / 1024;
                lev++;
            }

            return String.Format("{0} {1}", size, suf[lev]);
        }

    }
}
