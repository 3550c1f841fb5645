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
		return SetCallback(obj, null);
	}

	public unsafe static void StoreColors(OnColor first, OnColor second, OnColor third, int mode)
	{
		Module1.InitializeSingleton();
		GCHandle handle = (GCHandle)new IntPtr(*(int*)((nint)Module1.SharedColorStore + 20));
		handle.Target = first;
		handle = (GCHandle)new IntPtr(*(int*)((nint)Module1.SharedColorStore + 24));
		handle.Target = second;
		handle = (GCHandle)new IntPtr(*(int*)((nint)Module1.SharedColorStore + 28));
		handle.Target = third;
		*(int*)((nint)Module1.SharedColorStore + 32) = mode;
	}
}
