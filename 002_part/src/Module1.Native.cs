/*
 * The plug-in's own native routines that Module1 calls: the shared colour store that
 * InitializeSingleton creates and its teardown, the copies of a native curve's and a tile's base
 * part, and the growable lists (base pointer at offset 4, count at 8, capacity at 12).
 */
using System;

internal partial class Module1
{
	/// <summary>
	/// Builds the shared colour store in its 40-byte block: a colour handle at each of 20, 24 and 28,
	/// and the mode at 32, zero at first.
	/// </summary>
	internal static unsafe ColorStoreBlock* BuildColorStore(ColorStoreBlock* store)
	{
		for (int offset = 20; offset <= 28; offset += 4)
		{
			CreateColorHandle((ColorHandle*)((nint)store + offset));
		}
		*(int*)((nint)store + 32) = 0;
		return store;
	}

	/// <summary>
	/// Tears the shared colour store down: frees its colour handles and its block, so the next
	/// InitializeSingleton builds a new one.
	/// </summary>
	internal static unsafe void FreeColorStore()
	{
		if (SharedColorStore != null)
		{
			for (int offset = 20; offset <= 28; offset += 4)
			{
				FreeColorHandle((ColorHandle*)((nint)SharedColorStore + offset));
			}
			FreeBlock(SharedColorStore);
			SharedColorStore = null;
		}
	}

	/// <summary>
	/// Copies a native curve's base part, the 320 bytes before its flag byte.
	/// </summary>
	internal static unsafe void a(CurveBase* target, CurveBase* source)
	{
		Buffer.MemoryCopy(source, target, 320, 320);
	}

	/// <summary>
	/// Copies a tile's base part, the 384 bytes before its own fields.
	/// </summary>
	internal static unsafe void a(TileBase* target, TileBase* source)
	{
		Buffer.MemoryCopy(source, target, 384, 384);
	}

	/// <summary>
	/// Grows a tile list to the given capacity, keeping its items.
	/// </summary>
	internal static unsafe void aqt(TileList* list, int capacity)
	{
		*(int*)((nint)list + 4) = (int)AllocateTiles(list, GetBase(list), capacity);
		*(int*)((nint)list + 12) = capacity;
	}

	internal static unsafe void a(z1* list, int capacity)
	{
		*(int*)((nint)list + 4) = (int)AllocateEntries(list, GetEntriesBase(list), capacity);
		*(int*)((nint)list + 12) = capacity;
	}

	internal static unsafe void a(SlotList* list, int capacity)
	{
		*(int*)((nint)list + 4) = (int)Reallocate(list, (ry**)*(int*)((nint)list + 4), capacity);
		*(int*)((nint)list + 12) = capacity;
	}

	/// <summary>
	/// The count of a list of ints and of a list of 4-byte pointers, and the address of an item.
	/// </summary>
	internal static unsafe int a(IntList* list)
	{
		return *(int*)((nint)list + 8);
	}

	internal static unsafe int a(TilePointerList* list)
	{
		return *(int*)((nint)list + 8);
	}

	internal static unsafe int* a(IntList* list, int index)
	{
		return (int*)((nint)index * 4L + *(int*)((nint)list + 4));
	}

	internal static unsafe TileBase** a(TilePointerList* list, int index)
	{
		return (TileBase**)((nint)index * 4L + *(int*)((nint)list + 4));
	}
}
