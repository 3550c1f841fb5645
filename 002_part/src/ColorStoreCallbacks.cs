/*
 * Keeps each object's colour callback.
 */
using System.Runtime.CompilerServices;
using RMA.Rhino;

public partial class ColorStore
{
	internal static readonly ConditionalWeakTable<MRhinoObject, TransformBridge.BrepCallback> Callbacks = new ConditionalWeakTable<MRhinoObject, TransformBridge.BrepCallback>();

	/// <summary>
	/// Keeps the object's colour callback, or drops it when the callback is null. Fails only
	/// without an object.
	/// </summary>
	internal static bool SetCallback(MRhinoObject obj, TransformBridge.BrepCallback callback)
	{
		if (obj == null)
		{
			return false;
		}
		Callbacks.Remove(obj);
		if (callback != null)
		{
			Callbacks.Add(obj, callback);
		}
		return true;
	}
}
