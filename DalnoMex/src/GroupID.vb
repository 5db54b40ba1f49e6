' Overlays a 16-bit group number on its first byte and its second byte, the IO kind.
Imports System.Runtime.InteropServices

<StructLayout(LayoutKind.Explicit)> _
Public Structure GroupID
    <FieldOffset(0)> _
    Dim SWGroupID As Short

    <FieldOffset(0)> _
    Dim ah As Byte

    <FieldOffset(1)> _
    Dim IOType As DeviceIOType

End Structure
