/*
 * The native structures that the managed layer addresses through pointers. They are opaque here:
 * their fields are read and written by byte offset.
 */
internal struct Tile { }
/// <summary>
/// NativeCurve has its flag byte at offset 320, straight after the 320-byte CurveBase.
/// </summary>
internal struct NativeCurve { }
internal struct TileList { }
internal struct CallbackHandle { }
internal struct z1 { }
internal struct aa4 { }
internal struct ColorHandle { }
internal struct iu { }
internal struct TileBlock { }
internal struct aox { }
internal struct acc { }
internal struct iy { }
internal struct sc { }
internal struct ry { }
internal struct Scope { }
internal struct Session { }
internal struct hz { }
internal struct e2 { }
internal struct SlotList { }
internal struct sg { }
internal struct o2 { }
internal struct NativeGuid { }
internal struct td { }
internal struct Region { }
internal struct Bounds { }
/// <summary>
/// ColorStoreBlock is the 40-byte block with colour handles at 20, 24 and 28 and the mode at 32.
/// </summary>
internal struct ColorStoreBlock { }
internal struct fa { }
internal struct c4 { }
internal struct NativeDoc { }
/// <summary>
/// TileBase is the 384-byte part that the tile copy moves.
/// </summary>
internal struct TileBase { }
internal struct acj { }
internal struct NativeXformObjectList { }
internal struct NativeXform { }
internal struct p3 { }
internal struct CurveBase { }
internal struct k8 { }
/// <summary>
/// IntList and TilePointerList keep their base address at offset 4 and their count at offset 8,
/// with 4-byte items.
/// </summary>
internal struct IntList { }
internal struct TilePointerList { }
internal struct ado { }
internal struct d7 { }

/// <summary>
/// Type of Module1.ka.
/// </summary>
internal enum aja { }

internal struct anc
{
	/// <summary>
	/// Type of Module1's PrimaryHandle, SecondaryHandle, TempHandle and CurrentHandle fields.
	/// </summary>
	internal enum a { }
}
