/*
 * Sorts an integer key code into true or false: a fixed list of codes and the block 112 to 135
 * give false, and every other value gives true, including codes not listed and negative numbers.
 */
using System;
using System.Windows.Forms;

namespace CynoDor.Tools
{
    public class BoolOut
    {
        public static Boolean IsAlphanumericByKeycode(int intIn)
        {
            switch (intIn)
            {
                case 8:
                case 9:
                case 13:
                case 33:
                case 34:
                case 35:
                case 36:
                case 37:
                case 38:
                case 39:
                case 40:
                case 42:
                case 44:
                case 45:
                case 46:
                case 91:
                case 92:
                case 93:
                case 110:
                case 16:
                case 17:
                case 18:
                case 19:
                case 20:
                case 27:
                case 32:
                case 144:
                case 145:
                    return false;
                default:
                    // The range is inclusive at both ends. For example, 120 gives false, 136 gives
                    // true, and 65 reaches this branch and gives true.
                    if (intIn >= 112 && intIn <= 135)
                    {
                        return false;
                    }
                    else
                    {
                        return true;
                    }
            }
        }
    }
}
