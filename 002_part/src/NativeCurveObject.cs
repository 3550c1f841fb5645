/*
 * Wraps a native curve in a curve object and tracks two pointers. CurvePointer is set for every
 * wrapped curve, while OwnedCurvePointer is set only when the curve is assigned as non-const.
 * Pointers can be set only once, through TryAssignPointers. Disposing the object clears them
 * before the base object is disposed.
 */
using System;
using System.Runtime.InteropServices;
using RMA.Rhino;

public partial class NativeCurveObject : MRhinoCurveObject, IDeletable
{
    unsafe internal NativeCurve* OwnedCurvePointer;
    
    unsafe internal NativeCurve* CurvePointer;
    
    unsafe protected NativeCurveObject(ValueType value) : base(value)
    {
        bool succeeded = false;
        
        try
        {
            OwnedCurvePointer = null;
            CurvePointer = null;
            succeeded = true;
        }
        finally
        {
            // The flag is still false only if a step in the try block threw, so the base object is
            // disposed before the exception leaves the constructor.
            if (!succeeded)
            {
                base.Dispose(true);
            }
        }
    }
    
    unsafe internal void AssignNativePointers(NativeCurve* curve, NativeCurve* owner)
    {
        // A null owner becomes isConst true. For example, passing owner 0 sets only CurvePointer
        // and leaves OwnedCurvePointer null.
        this.TryAssignPointers(new IntPtr(curve), owner == null);
    }
    
    [return: MarshalAs(UnmanagedType.U1)]
    protected unsafe bool TryAssignPointers(IntPtr pointer, [MarshalAs(UnmanagedType.U1)] bool isConst)
    {
        // Assignment succeeds only while both pointers are still null and the new pointer is
        // non-zero. A second call after a successful one returns false and changes nothing.
        if (this.CurvePointer == null && this.OwnedCurvePointer == null && pointer != IntPtr.Zero)
        {
            CurvePointer = (NativeCurve*)pointer.ToPointer();
            if (!isConst)
            {
                this.OwnedCurvePointer = (NativeCurve*)pointer.ToPointer();
            }
            
            base.SetNativePointers(pointer, isConst);
            return true;
        }
        
        return false;
    }
    
    unsafe private void ClearPointers()
    {
        this.OwnedCurvePointer = null;
        this.CurvePointer = null;
    }
    
    unsafe public static NativeCurveObject Wrap(IntPtr pointer, [MarshalAs(UnmanagedType.U1)] bool noOwner, [MarshalAs(UnmanagedType.U1)] bool option)
    {
        if (pointer == IntPtr.Zero)
        {
            return null;
        }
        
        // With noOwner set, the two-argument constructor is used and option is ignored.
        if (noOwner)
        {
            return new NativeCurveObject((NativeCurve*)pointer.ToPointer(), null);
        }
        
        return new NativeCurveObject((NativeCurve*)pointer.ToPointer(), option, null);
    }
    
    unsafe public void UpdateDocumentFlag(MRhinoDoc doc, [MarshalAs(UnmanagedType.U1)] bool value)
    {
        IntPtr docPointer = doc.InternalPointer;
        // Only an owned curve is written to. When OwnedCurvePointer is null, the call returns
        // without effect.
        if (this.OwnedCurvePointer != null)
        {
            Module1.SetDirty(this.OwnedCurvePointer, (NativeDoc*)docPointer.ToPointer(), value);
        }
    }
    
    public bool _Deleted
    {
        [return: MarshalAs(UnmanagedType.U1)]
        get
        {
            return true;
        }
    }
    
    protected override void Dispose([MarshalAs(UnmanagedType.U1)] bool disposing)
    {
        if (disposing)
        {
            // The base Dispose runs in finally, so it still runs if clearing the pointers throws.
            try
            {
                this.ClearPointers();
                
            }
            finally
            {
                base.Dispose(true);
            }
        }
        else 
        {
            // When disposing is false, the pointer fields are left as they are and only the base
            // object is disposed.
            base.Dispose(false);
        }
        
    }
}
