using System.Web;
using System.Xml.Xsl;
using Microsoft.VisualC;

namespace CLibrary

{
    /// <summary>
    /// Has no fields, so instances carry no state; the helpers are static.
    /// </summary>
    public class AdiHelpers
    {
        public AdiHelpers() { 
        }

        /// <summary>Part 1 is the high 16 bits of value, part 2 the low 16 bits.</summary>
        public static int IntSplit(int value, int part)
        {
            switch (part)
            {
                case 1: return (value >> 16) & 0xFFFF;
                case 2: return value & 0xFFFF;
                default: throw new System.ArgumentOutOfRangeException("part");
            }
        }

        /// <summary>The Single whose 32 bits are the Int32 written as 8 hex digits.</summary>
        public static float HexToFloat(string hex)
        {
            return System.BitConverter.ToSingle(System.BitConverter.GetBytes(System.Convert.ToInt32(hex, 16)), 0);
        }
     



    } // class
} // namespace
