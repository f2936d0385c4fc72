/*
 * Holds four unsigned 32-bit fields laid out in declaration order.
 */
using System.Runtime.InteropServices;

[StructLayout(LayoutKind.Sequential)]
internal struct ABCDStruct
{
    public uint A;
    public uint B;
    public uint C;
    public uint D;  

}
