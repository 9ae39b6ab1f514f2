/*
 * Declares a set of opaque, fixed-size value types in the std namespace, each marked with
 * NativeCppClass so the runtime treats it as a native C++ class whose storage managed code
 * reserves but does not interpret. Every struct uses sequential layout with an explicit Size of 8,
 * 16, 24, 32, 40, 48, 56 or 216 bytes and holds a single private 8-byte field at offset 0. The
 * declared size, not the field, therefore sets how much memory an instance occupies. None of the
 * structs declares methods or refers to another, so they share no state and impose no call order.
 * Any meaning for their bytes has to come from native code that receives them by address.
 */
using System.Runtime.CompilerServices;
using System.Runtime.InteropServices;

namespace std
{
    /// <summary>
    /// Size = 40 pads the struct past its one field: bytes 0–7 hold _ptr and bytes 8–39 have no
    /// named field. As a result sizeof gives 40, and an array of these strides 40 bytes, putting
    /// element 3 at byte 120.
    /// </summary>
    [StructLayout(LayoutKind.Sequential, Size = 40)]
    [NativeCppClass]
    internal struct SizedRecord40A
    {
        /// <summary>
        /// The only field is private and nothing exposes it, so managed code can copy, zero or take
        /// the address of the whole value but cannot read its parts. A value copy moves all 40
        /// bytes, not just these 8.
        /// </summary>
        private long _ptr;
    }

    [StructLayout(LayoutKind.Sequential, Size = 40)]
    [NativeCppClass]
    internal struct SizedRecord40B
    {
        private long _ptr;
    }

    /// <summary>
    /// Here the explicit Size of 8 equals the width of the long field, so the attribute adds no
    /// padding and the struct is exactly one 8-byte slot.
    /// </summary>
    [StructLayout(LayoutKind.Sequential, Size = 8)]
    [NativeCppClass]
    internal struct _Container_base12
    {
        private long _ptr;
    }

    /// <summary>
    /// Size 16 leaves bytes 8–15 unnamed after _ptr; default(_Container_proxy) zeroes all 16 bytes,
    /// not only the field.
    /// </summary>
    [StructLayout(LayoutKind.Sequential, Size = 16)]
    [NativeCppClass]
    internal struct _Container_proxy
    {
        private long _ptr;
    }

    [StructLayout(LayoutKind.Sequential, Size = 40)]
    [NativeCppClass]
    internal struct SizedRecord40C
    {
        private long _ptr;
    }

    [StructLayout(LayoutKind.Sequential, Size = 40)]
    [NativeCppClass]
    internal struct SizedRecord40D
    {
        private long _ptr;
    }

    [StructLayout(LayoutKind.Sequential, Size = 24)]
    [NativeCppClass]
    internal struct SizedRecord24A
    {
        private long _ptr;
    }

    [StructLayout(LayoutKind.Sequential, Size = 24)]
    [NativeCppClass]
    internal struct SizedRecord24B
    {
        private long _ptr;
    }

    [StructLayout(LayoutKind.Sequential, Size = 24)]
    [NativeCppClass]
    internal struct SizedRecord24C
    {
        private long _ptr;
    }

    [StructLayout(LayoutKind.Sequential, Size = 24)]
    [NativeCppClass]
    internal struct SizedRecord24D
    {
        private long _ptr;
    }

    [StructLayout(LayoutKind.Sequential, Size = 40)]
    [NativeCppClass]
    internal struct SizedRecord40E
    {
        private long _ptr;
    }

    [StructLayout(LayoutKind.Sequential, Size = 40)]
    [NativeCppClass]
    internal struct SizedRecord40F
    {
        private long _ptr;
    }

    /// <summary>
    /// Same 16-byte shape as _Container_proxy: the field sits at offset 0 and bytes 8–15 are
    /// reserved without a name.
    /// </summary>
    [StructLayout(LayoutKind.Sequential, Size = 16)]
    [NativeCppClass]
    internal struct _Iterator_base12
    {
        private long _ptr;
    }

    [StructLayout(LayoutKind.Sequential, Size = 16)]
    [NativeCppClass]
    internal struct _Ref_count_base
    {
        private long _ptr;
    }

    /// <summary>
    /// The largest record has 216 bytes of storage behind one 8-byte field, leaving 208 bytes
    /// reachable only through a pointer to the struct. UnsafeValueType marks it as a value type
    /// holding an unmanaged buffer that could be overrun.
    /// </summary>
    [StructLayout(LayoutKind.Sequential, Size = 216)]
    [NativeCppClass]
    [UnsafeValueType]
    internal struct SizedRecord216A
    {
        private long _ptr;
    }

    [StructLayout(LayoutKind.Sequential, Size = 16)]
    [NativeCppClass]
    internal struct SizedRecord16A
    {
        private long _ptr;
    }

    [StructLayout(LayoutKind.Sequential, Size = 16)]
    [NativeCppClass]
    internal struct SizedRecord16B
    {
        private long _ptr;
    }

    [StructLayout(LayoutKind.Sequential, Size = 16)]
    [NativeCppClass]
    internal struct SizedRecord16C
    {
        private long _ptr;
    }

    [StructLayout(LayoutKind.Sequential, Size = 16)]
    [NativeCppClass]
    internal struct SizedRecord16D
    {
        private long _ptr;
    }

    [StructLayout(LayoutKind.Sequential, Size = 16)]
    [NativeCppClass]
    internal struct SizedRecord16E
    {
        private long _ptr;
    }

    [StructLayout(LayoutKind.Sequential, Size = 16)]
    [NativeCppClass]
    internal struct SizedRecord16F
    {
        private long _ptr;
    }

    [StructLayout(LayoutKind.Sequential, Size = 16)]
    [NativeCppClass]
    internal struct SizedRecord16G
    {
        private long _ptr;
    }

    [StructLayout(LayoutKind.Sequential, Size = 16)]
    [NativeCppClass]
    internal struct SizedRecord16H
    {
        private long _ptr;
    }

    /// <summary>
    /// Every SizedRecord8 struct, A through P, follows this pattern: Size = 8 matches the long
    /// exactly, so there is no unnamed tail.
    /// </summary>
    [StructLayout(LayoutKind.Sequential, Size = 8)]
    [NativeCppClass]
    internal struct SizedRecord8A
    {
        private long _ptr;
    }

    [StructLayout(LayoutKind.Sequential, Size = 8)]
    [NativeCppClass]
    internal struct SizedRecord8B
    {
        private long _ptr;
    }

    [StructLayout(LayoutKind.Sequential, Size = 8)]
    [NativeCppClass]
    internal struct SizedRecord8C
    {
        private long _ptr;
    }

    [StructLayout(LayoutKind.Sequential, Size = 8)]
    [NativeCppClass]
    internal struct SizedRecord8D
    {
        private long _ptr;
    }

    [StructLayout(LayoutKind.Sequential, Size = 8)]
    [NativeCppClass]
    internal struct SizedRecord8E
    {
        private long _ptr;
    }

    [StructLayout(LayoutKind.Sequential, Size = 8)]
    [NativeCppClass]
    internal struct SizedRecord8F
    {
        private long _ptr;
    }

    [StructLayout(LayoutKind.Sequential, Size = 8)]
    [NativeCppClass]
    internal struct SizedRecord8G
    {
        private long _ptr;
    }

    /// <summary>
    /// Size 48 is six 8-byte slots, of which _ptr fills only the first; the other 40 bytes are
    /// reserved without a field.
    /// </summary>
    [StructLayout(LayoutKind.Sequential, Size = 48)]
    [NativeCppClass]
    internal struct SizedRecord48A
    {
        private long _ptr;
    }

    /// <summary>
    /// Size 56 is seven 8-byte slots; offsets 8 through 55 have no field.
    /// </summary>
    [StructLayout(LayoutKind.Sequential, Size = 56)]
    [NativeCppClass]
    internal struct SizedRecord56A
    {
        private long _ptr;
    }

    [StructLayout(LayoutKind.Sequential, Size = 40)]
    [NativeCppClass]
    internal struct SizedRecord40K
    {
        private long _ptr;
    }

    /// <summary>
    /// The only 32-byte record: _ptr at offset 0 followed by 24 unnamed bytes.
    /// </summary>
    [StructLayout(LayoutKind.Sequential, Size = 32)]
    [NativeCppClass]
    internal struct SizedRecord32A
    {
        private long _ptr;
    }

    [StructLayout(LayoutKind.Sequential, Size = 8)]
    [NativeCppClass]
    internal struct SizedRecord8H
    {
        private long _ptr;
    }

    [StructLayout(LayoutKind.Sequential, Size = 8)]
    [NativeCppClass]
    internal struct SizedRecord8I
    {
        private long _ptr;
    }

    [StructLayout(LayoutKind.Sequential, Size = 8)]
    [NativeCppClass]
    internal struct SizedRecord8J
    {
        private long _ptr;
    }

    [StructLayout(LayoutKind.Sequential, Size = 8)]
    [NativeCppClass]
    internal struct SizedRecord8K
    {
        private long _ptr;
    }

    [StructLayout(LayoutKind.Sequential, Size = 8)]
    [NativeCppClass]
    internal struct SizedRecord8L
    {
        private long _ptr;
    }

    [StructLayout(LayoutKind.Sequential, Size = 8)]
    [NativeCppClass]
    internal struct SizedRecord8M
    {
        private long _ptr;
    }

    [StructLayout(LayoutKind.Sequential, Size = 8)]
    [NativeCppClass]
    internal struct SizedRecord8N
    {
        private long _ptr;
    }

    [StructLayout(LayoutKind.Sequential, Size = 8)]
    [NativeCppClass]
    internal struct SizedRecord8O
    {
        private long _ptr;
    }

    /// <summary>
    /// Unlike the others, this record's one field is a double rather than a long. With sequential
    /// layout it sits at offset 0, and Size 16 adds 8 unnamed bytes after it. It is the only record
    /// besides SizedRecord216A that carries UnsafeValueType.
    /// </summary>
    [StructLayout(LayoutKind.Sequential, Size = 16)]
    [NativeCppClass]
    [UnsafeValueType]
    internal struct SizedRecord16S
    {
        private double _value;
    }

    /// <summary>
    /// bad_alloc and exception below have the same 24-byte size and layout, with _ptr at offset 0,
    /// yet C# still treats them as distinct types with no conversion between them.
    /// </summary>
    [StructLayout(LayoutKind.Sequential, Size = 24)]
    [NativeCppClass]
    internal struct bad_alloc
    {
        private long _ptr;
    }

    [StructLayout(LayoutKind.Sequential, Size = 40)]
    [NativeCppClass]
    internal struct SizedRecord40G
    {
        private long _ptr;
    }

    [StructLayout(LayoutKind.Sequential, Size = 40)]
    [NativeCppClass]
    internal struct SizedRecord40H
    {
        private long _ptr;
    }

    [StructLayout(LayoutKind.Sequential, Size = 24)]
    [NativeCppClass]
    internal struct exception
    {
        private long _ptr;
    }

    [StructLayout(LayoutKind.Sequential, Size = 16)]
    [NativeCppClass]
    internal struct SizedRecord16I
    {
        private long _ptr;
    }

    [StructLayout(LayoutKind.Sequential, Size = 16)]
    [NativeCppClass]
    internal struct SizedRecord16J
    {
        private long _ptr;
    }

    [StructLayout(LayoutKind.Sequential, Size = 16)]
    [NativeCppClass]
    internal struct SizedRecord16K
    {
        private long _ptr;
    }

    [StructLayout(LayoutKind.Sequential, Size = 16)]
    [NativeCppClass]
    internal struct SizedRecord16L
    {
        private long _ptr;
    }

    [StructLayout(LayoutKind.Sequential, Size = 24)]
    [NativeCppClass]
    internal struct SizedRecord24E
    {
        private long _ptr;
    }

    [StructLayout(LayoutKind.Sequential, Size = 16)]
    [NativeCppClass]
    internal struct SizedRecord16M
    {
        private long _ptr;
    }

    [StructLayout(LayoutKind.Sequential, Size = 16)]
    [NativeCppClass]
    internal struct SizedRecord16N
    {
        private long _ptr;
    }

    [StructLayout(LayoutKind.Sequential, Size = 16)]
    [NativeCppClass]
    internal struct SizedRecord16O
    {
        private long _ptr;
    }

    [StructLayout(LayoutKind.Sequential, Size = 16)]
    [NativeCppClass]
    internal struct SizedRecord16P
    {
        private long _ptr;
    }

    [StructLayout(LayoutKind.Sequential, Size = 16)]
    [NativeCppClass]
    internal struct SizedRecord16Q
    {
        private long _ptr;
    }

    [StructLayout(LayoutKind.Sequential, Size = 16)]
    [NativeCppClass]
    internal struct SizedRecord16R
    {
        private long _ptr;
    }

    [StructLayout(LayoutKind.Sequential, Size = 40)]
    [NativeCppClass]
    internal struct SizedRecord40I
    {
        private long _ptr;
    }

    [StructLayout(LayoutKind.Sequential, Size = 40)]
    [NativeCppClass]
    internal struct SizedRecord40J
    {
        private long _ptr;
    }

    /// <summary>
    /// Even if Size were set below 8, the runtime would still give this struct the 8 bytes its long
    /// field needs, since an explicit Size can only enlarge a sequential layout, never shrink it.
    /// </summary>
    [StructLayout(LayoutKind.Sequential, Size = 8)]
    [NativeCppClass]
    internal struct SizedRecord8P
    {
        private long _ptr;
    }

    [StructLayout(LayoutKind.Sequential, Size = 24)]
    [NativeCppClass]
    internal struct SizedRecord24F
    {
        private long _ptr;
    }

    [StructLayout(LayoutKind.Sequential, Size = 24)]
    [NativeCppClass]
    internal struct SizedRecord24G
    {
        private long _ptr;
    }

    [StructLayout(LayoutKind.Sequential, Size = 24)]
    [NativeCppClass]
    internal struct SizedRecord24H
    {
        private long _ptr;
    }

    /// <summary>
    /// Last of the 24-byte records: a single 8-byte field followed by 16 unnamed bytes, so a
    /// pointer to the struct reaches offsets 0 through 23.
    /// </summary>
    [StructLayout(LayoutKind.Sequential, Size = 24)]
    [NativeCppClass]
    internal struct SizedRecord24I
    {
        private long _ptr;
    }
}
