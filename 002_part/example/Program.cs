/*
 * Calls each public job of the main plug-in's managed layer on the Rhino stand-in and prints
 * what came back.
 */
using System;
using System.Collections.Generic;
using System.Runtime.InteropServices;
using RMA.OpenNURBS;
using RMA.Rhino;

/// <summary>
/// Each step runs once, in order, and prints a line, so the output shows every job in sequence.
/// </summary>
public static class Program
{
	public static unsafe void Main()
	{
		// The colours go into the shared block's handles at offsets 20, 24 and 28, and the mode
		// goes at offset 32, matching the layout that BuildColorStore lays down.
		ColorStore.StoreColors(new OnColor(255, 0, 0), new OnColor(0, 128, 0), new OnColor(0, 0, 255), 2);
		Console.WriteLine("StoreColors: shared instance keeps {0}, {1}, {2}, mode {3}",
			Module1.ReadColor((ColorHandle*)((nint)Module1.SharedColorStore + 20)), Module1.ReadColor((ColorHandle*)((nint)Module1.SharedColorStore + 24)), Module1.ReadColor((ColorHandle*)((nint)Module1.SharedColorStore + 28)), *(int*)((nint)Module1.SharedColorStore + 32));

		var curveObject = new MRhinoObject();
		ColorStore.SetCallback(curveObject, (obj, brep, flag) => { });
		// ClearObjectColor drops the callback that SetCallback just stored, so the second value
		// printed is false.
		Console.WriteLine("ClearObjectColor: {0}, callback kept afterwards: {1}", ColorStore.ClearObjectColor(curveObject), ColorStore.Callbacks.TryGetValue(curveObject, out _));

		GripDeletionEvents._Deleted += (sender, e) => Console.WriteLine("Grips deleted from {0}: {1} grips", sender.GetType().Name, e._Deleted.Count);
		GripDeletionEvents.NotifyGripsDeleted(new MRhinoBrepObject(), new List<MRhinoGripObject> { new MRhinoGripObject(), new MRhinoGripObject() }, new MRhinoGripObject());

		var doc = new MRhinoDoc();
		// 324 bytes hold the 320-byte curve base plus the flag byte at offset 320, which is zeroed
		// before any wrapper exists.
		IntPtr curve = Marshal.AllocHGlobal(324);
		*(byte*)((nint)curve + 320) = 0;
		// The const pass leaves the flag at 0; the owned pass then writes 1.
		foreach (bool noOwner in new[] { true, false })
		{
			using (NativeCurveObject wrapped = NativeCurveObject.Wrap(curve, noOwner, false))
			{
				wrapped.UpdateDocumentFlag(doc, true);
				Console.WriteLine("Wrap {0}: curve pointer set {1}, owned pointer set {2}, flag after UpdateDocumentFlag {3}",
					noOwner ? "as const" : "as owned", wrapped.CurvePointer != null, wrapped.OwnedCurvePointer != null, *(byte*)((nint)curve + 320));
			}
		}
		// Freed only after both wrappers are disposed, because each wrapper points into this
		// block.
		Marshal.FreeHGlobal(curve);

		var objects = new MRhinoXformObjectList();
		TransformBridge.TransformObjects(doc, objects, new OnXform(), true, false);
		// Indexing [0] relies on TransformObjects having appended exactly one entry to the fresh
		// document.
		Console.WriteLine("TransformObjects: document recorded {0} transform(s), copy {1}, undo {2}", doc.Transforms.Count, doc.Transforms[0].Copy, doc.Transforms[0].AddUndo);
	}
}
