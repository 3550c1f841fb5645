/*
 * Stand-in for the parts of Rhino 4's .NET SDK (RMA.Rhino, RMA.OpenNURBS) that the main plug-in's
 * managed layer uses. InternalPointer stands for a native pointer: it is a GC handle to the object,
 * which FromInternalPointer turns back into the object.
 */
using System;
using System.Collections.Generic;
using System.Runtime.InteropServices;

namespace RMA.OpenNURBS
{
    public abstract class MNativeObject
    {
        private GCHandle handle;

        public IntPtr InternalPointer
        {
            get
            {
                if (!handle.IsAllocated)
                {
                    handle = GCHandle.Alloc(this, GCHandleType.Weak);
                }
                return GCHandle.ToIntPtr(handle);
            }
        }

        public static T FromInternalPointer<T>(IntPtr pointer) where T : MNativeObject
        {
            return (T)GCHandle.FromIntPtr(pointer).Target;
        }
    }

    public class OnColor
    {
        private readonly int red, green, blue;

        public OnColor(int red, int green, int blue)
        {
            this.red = red;
            this.green = green;
            this.blue = blue;
        }

        public override string ToString()
        {
            return string.Format("({0}, {1}, {2})", red, green, blue);
        }
    }

    public class OnXform : MNativeObject
    {
    }

    public class OnBrep
    {
    }
}

namespace RMA.Rhino
{
    using RMA.OpenNURBS;

    public class MRhinoObject
    {
    }

    public class MRhinoBrepObject : MRhinoObject
    {
    }

    public class MRhinoGripObject : MRhinoObject
    {
    }

    public class MRhinoCurveObject : MRhinoObject, IDisposable
    {
        public MRhinoCurveObject(ValueType value)
        {
        }

        public IntPtr NativePointer { get; private set; }

        public bool IsConst { get; private set; }

        protected void SetNativePointers(IntPtr pointer, bool isConst)
        {
            NativePointer = pointer;
            IsConst = isConst;
        }

        public void Dispose()
        {
            Dispose(true);
        }

        protected virtual void Dispose(bool disposing)
        {
            NativePointer = IntPtr.Zero;
        }
    }

    public class MRhinoXformObjectList : MNativeObject
    {
    }

    public class MRhinoDoc : MNativeObject
    {
        /// <summary>What each call of Rhino's transform routine asked for, in call order.</summary>
        public List<(MRhinoXformObjectList Objects, OnXform Xform, bool Copy, bool AddUndo)> Transforms { get; } = new List<(MRhinoXformObjectList, OnXform, bool, bool)>();
    }
}
