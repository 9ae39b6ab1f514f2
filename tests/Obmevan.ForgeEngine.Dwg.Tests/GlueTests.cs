/*
 * Tests Module1's glue functions by pointing the native pointer and string types at a local long,
 * so that each function works on that 8-byte slot. For buffer pointers the slot holds a GCHandle
 * to a managed IGeometryBufferPoint; the tests read it back, replace it with and without disposing
 * the old object, and free it. The other tests cover OdString reads and writes, multibyte length,
 * the shell vertex cap and colour packing.
 */
using System;
using System.Runtime.InteropServices;
using Obmevan.ForgeEngine.Dwf.Types.F3d.Geometry;
using Xunit;

namespace Obmevan.ForgeEngine.Dwg.Tests
{
    public unsafe class GlueTests
    {
        private class PointBuffer : IGeometryBufferPoint, IDisposable
        {
            public bool Disposed;
            public int PointCount => 0;
            public double[] VertexData => new double[0];
            public void OnPoint(double x, double y, double z) { }
            public void Reset() { }
            public bool IsEmpty() => true;
            public void Dispose() { Disposed = true; }
        }

        [Fact]
        public void SlotGetSetReplaceFree()
        {
            PointBuffer a = new PointBuffer(), b = new PointBuffer(), c = new PointBuffer();
            // The slot starts as the IntPtr of a GCHandle to a; handle keeps that value, so later
            // checks can show that replacing an object keeps the same handle and only changes its
            // target.
            long slot = (long)GCHandle.ToIntPtr(GCHandle.Alloc(a));
            long handle = slot;
            var ptr = (F3dGeometryBufferPoint_ptr_*)&slot;
            var auto = (F3dGeometryBufferPoint_auto_ptr_*)&slot;
            Assert.Same(a, Module1.dun(ptr));

            // Replacing through the auto pointer disposes the old object (a); replacing with the
            // object already held leaves it undisposed.
            Module1.duz(auto, b);
            Assert.True(a.Disposed);
            Assert.Same(b, Module1.dun(ptr));
            Assert.Equal(handle, slot);

            Module1.duz(auto, b);
            Assert.False(b.Disposed);

            // Replacing through the plain pointer does not dispose the old object (b).
            Module1.dvg(ptr, c);
            Assert.False(b.Disposed);
            Assert.Same(c, Module1.dun(ptr));
            Assert.Equal(handle, slot);

            // Freeing zeroes the slot, and reading through it afterwards throws
            // InvalidOperationException.
            Module1.duo(ptr);
            Assert.Equal(0, slot);
            var freed = (IntPtr)ptr;
            Assert.Throws<InvalidOperationException>(() => Module1.dun((F3dGeometryBufferPoint_ptr_*)freed));
        }

        [Fact]
        public void OdStringToString()
        {
            long text = 0;
            var s = (OdString*)&text;
            // A zero slot reads as a null string; ewf keeps the characters up to the first NUL, so
            // "ab\0cd" reads back as "ab".
            Assert.Null(Module1.cvd(s));
            fixed (char* chars = "ab\0cd")
            {
                Module1.ewf(s, chars);
                Assert.Equal("ab", Module1.cvd(s));
            }
        }

        [Fact]
        public void MultiByteLengthCountsTheTerminator()
        {
            fixed (byte* bytes = new byte[] { 104, 101, 108, 108, 111 })
            {
                // The result counts the terminator: 5 bytes give 6 and 0 bytes give 1, while a
                // count past int.MaxValue throws ArgumentOutOfRangeException.
                Assert.Equal(6ul, Module1.dzx((sbyte*)bytes, 5));
                Assert.Equal(1ul, Module1.dzx((sbyte*)bytes, 0));
                var str = (IntPtr)bytes;
                Assert.Throws<ArgumentOutOfRangeException>(() => Module1.dzx((sbyte*)str, 1ul + int.MaxValue));
            }
        }

        [Fact]
        public void MeshesOver65535VerticesTakeTheCappedPath()
        {
            // shellVertexCap is static and every buffer argument is null: a mesh of 65535 vertices
            // leaves the cap at 0, and one of 65536 sets it to 65535.
            Module1.dwg(null, 65535, null, 0, null, null, null, null);
            Assert.Equal(0u, Module1.shellVertexCap);
            Module1.dwg(null, 65536, null, 0, null, null, null, null);
            Assert.Equal(65535u, Module1.shellVertexCap);
        }

        [Fact]
        public void ColourPacking()
        {
            // eir writes r, g and b into the low three bytes and keeps the top byte; for example,
            // 0xAB000000 with 0x12, 0x34, 0x56 gives 0xAB123456. enu gives 32 when its flag is
            // true and the passed 8 otherwise.
            uint rgbm = 0xAB000000;
            Module1.eir(&rgbm, 0x12, 0x34, 0x56);
            Assert.Equal(0xAB123456u, rgbm);
            rgbm = 0xABFFFFFF;
            Module1.eir(&rgbm, 0, 0, 1);
            Assert.Equal(0xAB000001u, rgbm);
            Assert.Equal(32, Module1.enu(null, 8, true));
            Assert.Equal(8, Module1.enu(null, 8, false));
        }
    }
}
