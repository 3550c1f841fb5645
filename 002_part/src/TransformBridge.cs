/*
 * Unwraps the managed document, transform list and transform into their internal pointers and
 * hands them to the native transform routine. It also converts native 16-byte identifiers into
 * Guid values.
 */
using System;
using System.Runtime.InteropServices;
using RMA.OpenNURBS;
using RMA.Rhino;

public class TransformBridge
{
	public delegate void BrepCallback(MRhinoObject p0, OnBrep p1, [MarshalAs(UnmanagedType.U1)] bool p2);

	/// <summary>
	/// Reads the 16 bytes in Guid field order: a uint, two ushorts, then eight single bytes copied
	/// as they are.
	/// </summary>
	internal static unsafe Guid ToGuid(NativeGuid* data)
	{
		return new Guid(*(uint*)data, *(ushort*)((nint)data + 4), *(ushort*)((nint)data + 6), ((byte*)data)[8], ((byte*)data)[9], ((byte*)data)[10], ((byte*)data)[11], ((byte*)data)[12], ((byte*)data)[13], ((byte*)data)[14], ((byte*)data)[15]);
	}

	public unsafe static void TransformObjects(MRhinoDoc doc, MRhinoXformObjectList objects, OnXform xform, [MarshalAs(UnmanagedType.U1)] bool copy, [MarshalAs(UnmanagedType.U1)] bool addUndo)
	{
		Module1.a((NativeDoc*)doc.InternalPointer.ToPointer(), (NativeXformObjectList*)objects.InternalPointer.ToPointer(), (NativeXform*)xform.InternalPointer.ToPointer(), copy, addUndo);
	}
}
