/*
 * xUnit tests for the managed layer. They check that StoreColors reuses one shared native block,
 * that clearing an object's colour drops only that object's callback, and that grip deletion
 * reaches subscribers only while they are subscribed. They also check that NativeCurveObject wraps
 * a raw curve block as const or owned and writes its flag byte only when owned, and that
 * TransformBridge passes each transform request to the document in call order. Native blocks are
 * allocated with Marshal and their fields are read by byte offset.
 */
using System;
using System.Collections.Generic;
using System.Runtime.InteropServices;
using RMA.OpenNURBS;
using RMA.Rhino;
using Xunit;

public class ColorStoreTests
{
	[Fact]
	public unsafe void StoreColorsKeepsColoursAndModeInTheSharedInstance()
	{
		OnColor first = new OnColor(1, 2, 3), second = new OnColor(4, 5, 6), third = new OnColor(7, 8, 9);
		ColorStore.StoreColors(first, second, third, 5);
		ColorStoreBlock* instance = Module1.SharedColorStore;
		// The second call must reuse the block captured from the first call; a fresh block would
		// fail the pointer comparison.
		ColorStore.StoreColors(third, second, first, 6);
		Assert.True(instance == Module1.SharedColorStore);
		// Assert.Same proves the handles keep the very OnColor instances that were passed in,
		// swapped into reverse order.
		Assert.Same(third, Module1.ReadColor((ColorHandle*)((nint)instance + 20)));
		Assert.Same(second, Module1.ReadColor((ColorHandle*)((nint)instance + 24)));
		Assert.Same(first, Module1.ReadColor((ColorHandle*)((nint)instance + 28)));
		Assert.Equal(6, *(int*)((nint)instance + 32));
	}

	[Fact]
	public void ClearObjectColorDropsTheObjectsCallback()
	{
		MRhinoObject kept = new MRhinoObject(), cleared = new MRhinoObject();
		TransformBridge.BrepCallback callback = (obj, brep, flag) => { };
		Assert.True(ColorStore.SetCallback(kept, callback));
		Assert.True(ColorStore.SetCallback(cleared, callback));
		Assert.True(ColorStore.ClearObjectColor(cleared));
		Assert.False(ColorStore.Callbacks.TryGetValue(cleared, out _));
		// The other object's entry survives and still holds the same delegate.
		Assert.True(ColorStore.Callbacks.TryGetValue(kept, out TransformBridge.BrepCallback stillKept));
		Assert.Same(callback, stillKept);
	}
}

public class GripDeletionEventsTests
{
	[Fact]
	public void SubscriberIsToldOfDeletedGripsUntilRemoved()
	{
		var brep = new MRhinoBrepObject();
		var grip = new MRhinoGripObject();
		var grips = new List<MRhinoGripObject> { grip, new MRhinoGripObject() };
		var told = new List<(object Sender, GripDeletedEventArgs Args)>();
		EventHandler<GripDeletedEventArgs> handler = (sender, e) => told.Add((sender, e));
		GripDeletionEvents._Deleted += handler;
		GripDeletionEvents.NotifyGripsDeleted(brep, grips, grip);
		GripDeletionEvents._Deleted -= handler;
		// After removal this call must reach no handler, so exactly one notification is recorded.
		GripDeletionEvents.NotifyGripsDeleted(brep, grips, grip);
		Assert.Single(told);
		Assert.Same(brep, told[0].Sender);
		Assert.Same(grip, told[0].Args.Grip);
		Assert.Equal(grips, told[0].Args._Deleted);
	}
}

public unsafe class NativeCurveObjectTests : IDisposable
{
	/// <summary>
	/// xUnit builds a new instance for each test, so every test gets two fresh 324-byte blocks,
	/// which Dispose frees.
	/// </summary>
	private readonly IntPtr curve = Marshal.AllocHGlobal(324), other = Marshal.AllocHGlobal(324);

	public NativeCurveObjectTests()
	{
		*(byte*)((nint)curve + 320) = 0;
	}

	public void Dispose()
	{
		Marshal.FreeHGlobal(curve);
		Marshal.FreeHGlobal(other);
	}

	[Fact]
	public void WrapAsConstSetsOnlyTheCurvePointerAndAsOwnedBoth()
	{
		NativeCurveObject constant = NativeCurveObject.Wrap(curve, true, true), owned = NativeCurveObject.Wrap(curve, false, false);
		Assert.True(constant.CurvePointer == (NativeCurve*)curve && constant.OwnedCurvePointer == null);
		Assert.True(owned.CurvePointer == (NativeCurve*)curve && owned.OwnedCurvePointer == (NativeCurve*)curve);
		// The owned wrapper also hands the curve address to the base class as its NativePointer.
		Assert.Equal(curve, owned.NativePointer);
		Assert.False(owned.IsConst);
		Assert.True(constant.IsConst);
	}

	[Fact]
	public void ZeroPointerWrapsToNull()
	{
		Assert.Null(NativeCurveObject.Wrap(IntPtr.Zero, false, false));
	}

	[Fact]
	public void PointersAreAssignedOnceOnly()
	{
		NativeCurveObject wrapped = NativeCurveObject.Wrap(curve, true, false);
		// A second assignment must leave the first pointers in place.
		wrapped.AssignNativePointers((NativeCurve*)other, (NativeCurve*)other);
		Assert.True(wrapped.CurvePointer == (NativeCurve*)curve && wrapped.OwnedCurvePointer == null);
	}

	[Fact]
	public void UpdateDocumentFlagWritesOnlyAnOwnedCurvesFlag()
	{
		var doc = new MRhinoDoc();
		// A const wrapper leaves the flag at 0 even when asked to set it; only owned wrappers
		// write it, both to 1 and back to 0.
		NativeCurveObject.Wrap(curve, true, false).UpdateDocumentFlag(doc, true);
		Assert.Equal(0, *(byte*)((nint)curve + 320));
		NativeCurveObject.Wrap(curve, false, false).UpdateDocumentFlag(doc, true);
		Assert.Equal(1, *(byte*)((nint)curve + 320));
		NativeCurveObject.Wrap(curve, false, false).UpdateDocumentFlag(doc, false);
		Assert.Equal(0, *(byte*)((nint)curve + 320));
	}

	[Fact]
	public void SetDirtyWritesTheRequestedFlag()
	{
		// SetDirty writes the flag byte directly, with null as its second argument.
		Module1.SetDirty((NativeCurve*)curve, null, true);
		Assert.Equal(1, *(byte*)((nint)curve + 320));
		Module1.SetDirty((NativeCurve*)curve, null, false);
		Assert.Equal(0, *(byte*)((nint)curve + 320));
	}

	[Fact]
	public void DisposeClearsThePointers()
	{
		NativeCurveObject wrapped = NativeCurveObject.Wrap(curve, false, false);
		wrapped.Dispose();
		Assert.True(wrapped.CurvePointer == null && wrapped.OwnedCurvePointer == null);
		// Dispose also clears the base class's NativePointer.
		Assert.Equal(IntPtr.Zero, wrapped.NativePointer);
	}
}

public class TransformBridgeTests
{
	[Fact]
	public void TransformObjectsHandsDocumentListTransformAndFlagsToRhino()
	{
		var doc = new MRhinoDoc();
		var objects = new MRhinoXformObjectList();
		var xform = new OnXform();
		TransformBridge.TransformObjects(doc, objects, xform, true, false);
		TransformBridge.TransformObjects(doc, objects, xform, false, true);
		// Tuple equality compares the list and transform by reference, because MNativeObject does
		// not override Equals, and compares the two flags by value, in call order.
		Assert.Equal(new[] { (objects, xform, true, false), (objects, xform, false, true) }, doc.Transforms);
	}

	[Fact]
	public unsafe void ToGuidReadsTheFieldsInGuidOrder()
	{
		byte[] bytes = { 0x04, 0xd4, 0xb1, 0xeb, 0x13, 0xd8, 0x99, 0x44, 0x94, 0x9a, 0x2b, 0x5c, 0x41, 0x2d, 0x02, 0x6a };
		fixed (byte* data = bytes)
		{
			// The expected value is given in Guid string form, which fixes the byte order that
			// ToGuid must use.
			Assert.Equal(new Guid("ebb1d404-d813-4499-949a-2b5c412d026a"), TransformBridge.ToGuid((NativeGuid*)data));
		}
	}
}
