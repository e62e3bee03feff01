/*
 * Maps only the header of a COM VARIANT: the type tag at offset 0 and three reserved words, while
 * Size = 16 reserves bytes 8 to 15 without naming them.
 */
using System.Runtime.InteropServices;

namespace evrilix.Reporting.DataProviders
{
    [StructLayout(LayoutKind.Explicit, Size = 16)]
    internal struct Variant
    {
        [FieldOffset(0)]
        public ushort vt;

        [FieldOffset(2)]
        public ushort wReserved1;

        [FieldOffset(4)]
        public ushort wReserved2;

        [FieldOffset(6)]
        public ushort wReserved3;
    }
}
