/*
 * Stores three colours and a mode in the lazily created shared instance, and clears an object's
 * colour by passing it with a null callback.
 */
using System;
using System.Runtime.InteropServices;
using RMA.OpenNURBS;
using RMA.Rhino;

public partial class ColorStore
{
	[return: MarshalAs(UnmanagedType.U1)]
	public static bool ClearObjectColor(MRhinoObject obj)
	{
		return a(obj, (TransformBridge.BrepCallback)null);
	}

	public unsafe static void StoreColors(OnColor first, OnColor second, OnColor third, int mode)
	{
		Module1.InitializeSingleton();
		IntPtr intPtr = new IntPtr(*(int*)((nint)Module1.jp + 20));
		GCHandle handle = (GCHandle)intPtr;
		handle.Target = first;
		intPtr = new IntPtr(*(int*)((nint)Module1.jp + 24));
		handle = (GCHandle)intPtr;
		handle.Target = second;
		intPtr = new IntPtr(*(int*)((nint)Module1.jp + 28));
		handle = (GCHandle)intPtr;
		handle.Target = third;
		*(int*)((nint)Module1.jp + 32) = mode;
	}
}
