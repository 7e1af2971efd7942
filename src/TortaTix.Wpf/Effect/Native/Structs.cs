/*
 * Native interop structures laid out sequentially, so their fields marshal to unmanaged memory in
 * the declared order. WindowCompositionAttributeData carries an attribute id, a pointer to a data
 * buffer and that buffer's size in bytes.
 */
using System;
using System.Runtime.InteropServices;

namespace TortaTix.Wpf.Effect.Native
{
    [StructLayout(LayoutKind.Sequential)]
    internal struct AccentPolicy
    {
        public AccentState AccentState;
        public int AccentFlags;
        public int GradientColor;
        public int AnimationId;
    }

    [StructLayout(LayoutKind.Sequential)]
    internal struct WindowCompositionAttributeData
    {
        public WindowCompositionAttribute Attribute;
        public IntPtr Data;
        public int SizeOfData;
    }
}
