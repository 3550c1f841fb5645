/*
 * The constructors that Wrap calls: the two-argument one wraps the curve as const, the
 * three-argument one as owned.
 */
using System;

public partial class NativeCurveObject
{
	unsafe internal NativeCurveObject(NativeCurve* curve, ValueType value) : this(value)
	{
		AssignNativePointers(curve, null);
	}

	unsafe internal NativeCurveObject(NativeCurve* curve, bool option, ValueType value) : this(value)
	{
		AssignNativePointers(curve, curve);
	}
}
