/*
 * The native structures that the managed layer addresses through pointers. They are opaque here:
 * their fields are read and written by byte offset.
 */
internal struct te { }
internal struct NativeCurve { }
internal struct bi { }
internal struct ae7 { }
internal struct z1 { }
internal struct aa4 { }
internal struct p9 { }
internal struct iu { }
internal struct aeb { }
internal struct aox { }
internal struct acc { }
internal struct iy { }
internal struct sc { }
internal struct ry { }
internal struct nd { }
internal struct mw { }
internal struct hz { }
internal struct e2 { }
internal struct ake { }
internal struct sg { }
internal struct o2 { }
internal struct xx { }
internal struct td { }
internal struct rh { }
internal struct lo { }
internal struct kl { }
internal struct fa { }
internal struct c4 { }
internal struct agk { }
internal struct abj { }
internal struct acj { }
internal struct ano { }
internal struct cz { }
internal struct p3 { }
internal struct aaw { }
internal struct k8 { }
internal struct uo { }
internal struct a7 { }
internal struct ado { }
internal struct d7 { }

internal enum aja { }

internal struct anc
{
	internal enum a { }
}
