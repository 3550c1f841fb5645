/*
 * Support routines called by the plug-in's managed entry points. They cover module load and unload
 * bookkeeping, GC handles kept in native words, a lazily built shared instance with a reference
 * count and monitor lock, and accessors over native structures addressed by byte offset.
 * LoadModule raises the shared ModuleCount and records a failure message in a handle before each
 * stage. OnDomainUnload and OnUnloadFailure lower that count and run final cleanup only when it
 * reaches zero. The growable native lists share one layout: base pointer at offset 4, count at 8
 * and capacity at 12, with element strides of 4, 48 or 416 bytes.
 */
using System;
using System.Diagnostics;
using System.Runtime.CompilerServices;
using System.Runtime.ConstrainedExecution;
using System.Runtime.InteropServices;
using System.Threading;
using RMA.OpenNURBS;

internal partial class Module1
{
	/// <summary>
	/// Fills a two-word session: the first word from j() and the second from i(). Only a nonzero
	/// first word triggers the call with 1. CloseSession repeats that test before making the
	/// matching call with 0 on the stored second word.
	/// </summary>
	internal static unsafe Session* OpenSession(Session* session)
	{
		*(int*)session = 0;
		*(int*)session = j();
		acj* context = i();
		*(int*)((nint)session + 4) = (int)context;
		if (*(int*)session != 0)
		{
			b(context, 1u, 0);
		}
		return session;
	}

	internal static unsafe void CloseSession(Session* session)
	{
		if (*(int*)session != 0)
		{
			b((acj*)*(int*)((nint)session + 4), 0u, 0);
		}
	}

	/// <summary>
	/// EnterScope and ExitScope, like InvokeGuarded and LeaveGuard, bracket work with the same
	/// call, taking 1 on entry and 0 on exit. The scope pointer is returned untouched.
	/// </summary>
	internal static unsafe Scope* EnterScope(Scope* scope)
	{
		a(null, 1u, 0);
		return scope;
	}

	internal static unsafe void ExitScope(Scope* scope)
	{
		a(null, 0u, 0);
	}

	internal static unsafe void InvokeGuarded()
	{
		a(null, 1u, 0);
		// InvokeGuarded makes only the opening call itself; the closing call lives in LeaveGuard,
		// whose address is passed on here.
		RegisterExitCallback((delegate*<void>)(&LeaveGuard));
	}

	internal static unsafe void LeaveGuard()
	{
		a(null, 0u, 0);
	}

	/// <summary>
	/// Returns true when kd holds any value other than uint.MaxValue; uint.MaxValue is the one
	/// value that yields false.
	/// </summary>
	[return: MarshalAs(UnmanagedType.U1)]
	internal static bool IsSet()
	{
		return kd != uint.MaxValue;
	}

	[return: MarshalAs(UnmanagedType.U1)]
	internal static bool IsStateOne()
	{
		return kd == 1;
	}

	[return: MarshalAs(UnmanagedType.U1)]
	internal static bool IsStateZero()
	{
		return kd == 0;
	}

	/// <summary>
	/// Same test as IsSet, applied to j7.
	/// </summary>
	[return: MarshalAs(UnmanagedType.U1)]
	internal static bool IsSecondSet()
	{
		return j7 != uint.MaxValue;
	}

	/// <summary>
	/// Returns true when kd equals uint.MaxValue or when j7 differs from it. Otherwise, with kd set
	/// and j7 at uint.MaxValue, it returns true only when kd is neither 0 nor 1. Example: kd = 2
	/// with j7 = uint.MaxValue gives true, while kd = 1 gives false.
	/// </summary>
	[return: MarshalAs(UnmanagedType.U1)]
	internal static bool IsIdle()
	{
		if (kd == uint.MaxValue)
		{
			return true;
		}
		if (j7 != uint.MaxValue)
		{
			return true;
		}
		return kd != 1 && kd != 0;
	}

	/// <summary>
	/// Ignores its argument and always returns 0.
	/// </summary>
	internal static unsafe int Touch(void* value)
	{
		return 0;
	}

	/// <summary>
	/// True when bx() holds while abb is clear, or when bw() holds while abv is clear and ka is
	/// zero. Shutdown clears abb and abv, and clears ka when aei was set, so afterwards this can
	/// report true again.
	/// </summary>
	[return: MarshalAs(UnmanagedType.U1)]
	internal static bool NeedsReinit()
	{
		return bx() && !abb || bw() && !abv && ka == 0;
	}

	[return: MarshalAs(UnmanagedType.U1)]
	internal static bool GetFlag()
	{
		return abr;
	}

	/// <summary>
	/// Zeroing Loaded makes OnDomainUnload do nothing. ResetGate below zeroes UnloadStarted so that
	/// the once-only path there can be taken again.
	/// </summary>
	internal static void ResetLoaded()
	{
		Loaded = 0;
	}

	internal static void ResetGate()
	{
		UnloadStarted = 0;
	}

	internal static void ClearPending()
	{
		IsInitialized = false;
	}

	internal static void ResetSecondaryHandle()
	{
		SecondaryHandle = (anc.a)0;
	}

	internal static void ResetPrimaryHandle()
	{
		PrimaryHandle = (anc.a)0;
	}

	internal static void ResetTempHandle()
	{
		TempHandle = (anc.a)0;
	}

	internal static void ResetCurrentHandle()
	{
		CurrentHandle = (anc.a)0;
	}

	/// <summary>
	/// Each start-up step first records its own message in the module handle, so the text read back
	/// on failure names the stage that was running.
	/// </summary>
	internal static unsafe void FailInitDefaultDomain(aa4* module)
	{
		SetHandleTarget((iu*)module, "The C++ module failed to load while attempting to initialize the default appdomain.\n");
		bt();
	}

	[DebuggerStepThrough]
	internal static unsafe void RegisterUnloadEvents(aa4* module)
	{
		SetHandleTarget((iu*)module, "The C++ module failed to load during registration for the unload events.\n");
		// OnDomainUnload is wrapped in an EventHandler and passed on only after the message is
		// set.
		a(new EventHandler(OnDomainUnload));
	}

	/// <summary>
	/// Forwards to RunExitCallbacks, the same call OnDomainUnload makes.
	/// </summary>
	internal static void Finish()
	{
		RunExitCallbacks();
	}

	/// <summary>
	/// Always returns 0, and abb and abv are always cleared. The e() call and the reset of ka
	/// happen only when aei is set, and aei is cleared with them, so a repeated call skips that
	/// step.
	/// </summary>
	internal static unsafe int Shutdown(void* cookie)
	{
		a7();
		abb = false;
		if (aei)
		{
			e();
			ka = (aja)0;
			aei = false;
		}
		abv = false;
		return 0;
	}

	[PrePrepareMethod]
	[ReliabilityContract(Consistency.WillNotCorruptState, Cer.Success)]
	internal static void OnDomainUnload(object sender, EventArgs args)
	{
		if (Loaded != 0 && Interlocked.Exchange(ref UnloadStarted, 1) == 0)
		{
			bool flag = Interlocked.Decrement(ref ModuleCount) == 0;
			RunExitCallbacks();
			if (flag)
			{
				bk();
			}
		}
	}

	[ReliabilityContract(Consistency.WillNotCorruptState, Cer.Success)]
	[DebuggerStepThrough]
	internal static unsafe void OnUnloadFailure(aa4* module, Exception exception)
	{
		try
		{
			bool flag = Interlocked.Decrement(ref ModuleCount) == 0;
			Finish();
			if (flag)
			{
				bk();
			}
		}
		catch (Exception ex)
		{
			a(exception, ex);
		}
		catch
		{
			a(exception, (Exception)null);
		}
	}

	[ReliabilityContract(Consistency.WillNotCorruptState, Cer.Success)]
	[DebuggerStepThrough]
	internal static unsafe void LoadModule(aa4* module)
	{
		bool flag = false;
		RuntimeHelpers.PrepareConstrainedRegions();
		try
		{
			SetHandleTarget((iu*)module, "The C++ module failed to load.\n");
			RuntimeHelpers.PrepareConstrainedRegions();
			try
			{
			}
			finally
			{
				Interlocked.Increment(ref ModuleCount);
				flag = true;
			}
			// A failure before the increment leaves flag false, so only failures from this point
			// on are undone through OnUnloadFailure.
			d(module);
		}
		catch (Exception ex)
		{
			if (flag)
			{
				OnUnloadFailure(module, ex);
			}
			a(GetHandleTarget((iu*)module), ex);
		}
		catch
		{
			if (flag)
			{
				OnUnloadFailure(module, (Exception)null);
			}
			a(GetHandleTarget((iu*)module), (Exception)null);
		}
	}

	/// <summary>
	/// CreateModuleHandle and FreeModuleHandle forward to AllocHandle and FreeHandle on the
	/// module's first word.
	/// </summary>
	internal static unsafe aa4* CreateModuleHandle(aa4* module)
	{
		AllocHandle((iu*)module);
		return module;
	}

	internal static unsafe void FreeModuleHandle(aa4* module)
	{
		FreeHandle((iu*)module);
	}

	[DebuggerStepThrough]
	internal static unsafe iu* AllocHandle(iu* handle)
	{
		*(int*)handle = (int)((IntPtr)GCHandle.Alloc(null)).ToPointer();
		return handle;
	}

	[DebuggerStepThrough]
	internal static unsafe void FreeHandle(iu* handle)
	{
		GCHandle gcHandle = (GCHandle)new IntPtr(*(int*)handle);
		gcHandle.Free();
		*(int*)handle = 0;
	}

	[DebuggerStepThrough]
	internal static unsafe iu* SetHandleTarget(iu* handle, string text)
	{
		GCHandle gcHandle = (GCHandle)new IntPtr(*(int*)handle);
		gcHandle.Target = text;
		return handle;
	}

	/// <summary>
	/// Casts the target to string; these helpers store only strings through SetHandleTarget.
	/// </summary>
	internal static unsafe string GetHandleTarget(iu* handle)
	{
		GCHandle gcHandle = (GCHandle)new IntPtr(*(int*)handle);
		return (string)gcHandle.Target;
	}

	[DebuggerStepThrough]
	internal static unsafe ValueType GetStoredValue()
	{
		if (ContextPointer != null)
		{
			IntPtr value = new IntPtr(ContextPointer);
			return GCHandle.FromIntPtr(value);
		}
		return null;
	}

	[DebuggerStepThrough]
	internal static unsafe void StoreValue(object value)
	{
		ContextPointer = null;
		StoreSharedInstance(value);
	}

	[DebuggerStepThrough]
	[return: MarshalAs(UnmanagedType.U1)]
	internal static bool HasInstance()
	{
		return GetSharedInstance() != null;
	}

	[DebuggerStepThrough]
	internal static unsafe void EnsureInstance()
	{
		if (!HasInstance())
		{
			object value = new object();
			ContextPointer = null;
			StoreSharedInstance(value);
			RefCount = 0;
		}
		RefCount++;
	}

	[DebuggerStepThrough]
	internal static void DecrementRefCount()
	{
		RefCount--;
		if (RefCount == 0)
		{
			FreeSharedInstance();
		}
	}

	[DebuggerStepThrough]
	internal static void LockInstance()
	{
		Monitor.Enter(GetSharedInstance());
	}

	[DebuggerStepThrough]
	internal static void UnlockInstance()
	{
		Monitor.Exit(GetSharedInstance());
	}

	[DebuggerStepThrough]
	[return: MarshalAs(UnmanagedType.U1)]
	internal static bool TryLockInstance()
	{
		bool result = false;
		if (HasInstance())
		{
			Monitor.Enter(GetSharedInstance());
			result = true;
		}
		return result;
	}

	[DebuggerStepThrough]
	[return: MarshalAs(UnmanagedType.U1)]
	internal static bool TryUnlockInstance()
	{
		bool result = false;
		if (HasInstance())
		{
			Monitor.Exit(GetSharedInstance());
			result = true;
		}
		return result;
	}

	[DebuggerStepThrough]
	[return: MarshalAs(UnmanagedType.U1)]
	internal static bool EnsureAndCheck()
	{
		EnsureInstance();
		return HasInstance();
	}

	[DebuggerStepThrough]
	internal static void ReleaseRef()
	{
		RefCount--;
		if (RefCount == 0)
		{
			FreeSharedInstance();
		}
	}

	[DebuggerStepThrough]
	internal static unsafe int InitEncodedPointerA()
	{
		int num = 0;
		if (EnsureAndCheck())
		{
			agm = (delegate*<void>*)_encode_pointer(Marshal.AllocHGlobal(128).ToPointer());
			agu = agm;
			afr = 32u;
			num = 1;
		}
		return num;
	}

	[DebuggerStepThrough]
	internal static unsafe int InitEncodedPointerB()
	{
		if (EnsureAndCheck())
		{
			ShutdownCallback = (delegate*<void>*)_encode_pointer(Marshal.AllocHGlobal(128).ToPointer());
			StartupCallback = ShutdownCallback;
			Flags = 32u;
		}
		return 1;
	}

	[DebuggerStepThrough]
	internal static ModuleHandle GetModuleHandle()
	{
		return typeof(d7).Module.ModuleHandle;
	}

	[DebuggerStepThrough]
	internal static unsafe delegate*<void*> ResolveFunctionPointer(delegate*<void*> method)
	{
		IntPtr functionPointer = GetModuleHandle().ResolveMethodHandle((int)method).GetFunctionPointer();
		return (delegate*<void*>)functionPointer.ToPointer();
	}

	internal static unsafe void NoOp(fa* value)
	{
	}

	internal static void ThrowIfHResult(int hresult)
	{
		if (hresult == -2147024882)
		{
			c();
		}
		aqx(hresult);
	}

	[SpecialName]
	internal static unsafe aox* CopyString(aox* target, aox* source)
	{
		char* value;
		uint num = (uint)(*(int*)source);
		if (num == 0)
		{
			value = null;
		}
		else
		{
			value = a(*(int*)source, a(num));
		}
		*(int*)target = (int)value;
		if (*(int*)source != 0 && value == null)
		{
			ThrowIfHResult(-2147024882);
		}
		return target;
	}

	/// <summary>
	/// Same copy as CopyString but without the failure check; a zero word gives null.
	/// </summary>
	internal static unsafe char* GetStringChars(aox* text)
	{
		uint num = (uint)(*(int*)text);
		if (num == 0)
		{
			return null;
		}
		return a(*(int*)text, a(num));
	}

	[return: MarshalAs(UnmanagedType.U1)]
	internal static unsafe bool IsNullString(aox* text)
	{
		return *(int*)text == 0;
	}

	[SpecialName]
	internal static unsafe acc* CopyResult(acc* target, acc* source)
	{
		*(short*)target = 0;
		int num = a((o2*)target, (o2*)source);
		if (num < 0)
		{
			*(short*)target = 10;
			*(int*)((nint)target + 8) = num;
			ThrowIfHResult(num);
		}
		return target;
	}

	/// <summary>
	/// Returns the raw result of the copy, with no tag update or raise.
	/// </summary>
	internal static unsafe int CompareResult(acc* target, o2* source)
	{
		return a((o2*)target, source);
	}

	/// <summary>
	/// Same error handling as CopyResult, but the tag is not cleared first.
	/// </summary>
	internal static unsafe void AssignResult(acc* target, o2* source)
	{
		int num = a((o2*)target, source);
		if (num < 0)
		{
			*(short*)target = 10;
			*(int*)((nint)target + 8) = num;
			ThrowIfHResult(num);
		}
	}

	[SpecialName]
	internal static unsafe hz* CopyLong(hz* target, hz* source)
	{
		*(long*)target = *(long*)source;
		return target;
	}

	internal static int ReturnZero()
	{
		return 0;
	}

	[SpecialName]
	internal static unsafe e2* ResetBlock(e2* target, e2* source)
	{
		b((p3*)((nint)target + 20));
		return target;
	}

	[SpecialName]
	internal static unsafe sc* CopyIdentity(sc* target, sc* source)
	{
		return target;
	}

	/// <summary>
	/// Skips self-assignment. Otherwise it copies the base part and then the flag byte at offset
	/// 320, which HasFlag and TryProcess read.
	/// </summary>
	internal static unsafe NativeCurve* CopyState(NativeCurve* target, NativeCurve* source)
	{
		if ((nint)source != (nint)target)
		{
			a((CurveBase*)target, (CurveBase*)source);
			*(byte*)((nint)target + 320) = *(byte*)((nint)source + 320);
		}
		return target;
	}

	internal static unsafe void SetDirty(NativeCurve* curve, NativeDoc* doc, [MarshalAs(UnmanagedType.U1)] bool value)
	{
		if (*(byte*)((nint)curve + 320) != (value ? 1 : 0))
		{
			*(sbyte*)((nint)curve + 320) = (sbyte)(value ? 1 : 0);
		}
	}

	[return: MarshalAs(UnmanagedType.U1)]
	internal static unsafe bool IsReady(NativeCurve* curve)
	{
		return true;
	}

	[return: MarshalAs(UnmanagedType.U1)]
	internal static unsafe bool TryProcess(NativeCurve* curve, c4* context, [MarshalAs(UnmanagedType.U1)] bool first, [MarshalAs(UnmanagedType.U1)] bool second)
	{
		if (*(byte*)((nint)curve + 320) != 0)
		{
			return a((k8*)curve, context, first, second);
		}
		return true;
	}

	[return: MarshalAs(UnmanagedType.U1)]
	internal static unsafe bool HasFlag(NativeCurve* curve)
	{
		return *(byte*)((nint)curve + 320) != 0;
	}

	/// <summary>
	/// A tile is 416 bytes: the base part is copied first, then an int at 384, doubles at 392 and
	/// 400, and ints at 408 and 412.
	/// </summary>
	internal static unsafe Tile* CopyTile(Tile* target, Tile* source)
	{
		a((TileBase*)target, (TileBase*)source);
		*(int*)((nint)target + 384) = *(int*)((nint)source + 384);
		*(double*)((nint)target + 392) = *(double*)((nint)source + 392);
		*(double*)((nint)target + 400) = *(double*)((nint)source + 400);
		*(int*)((nint)target + 408) = *(int*)((nint)source + 408);
		*(int*)((nint)target + 412) = *(int*)((nint)source + 412);
		return target;
	}

	/// <summary>
	/// GetBlockHeader and GetBlockData both return the same pointer, read from offset 352.
	/// </summary>
	internal static unsafe TileBlock* GetBlockHeader(Tile* tile)
	{
		return (TileBlock*)*(int*)((nint)tile + 352);
	}

	internal static unsafe TileBlock* GetBlockData(Tile* tile)
	{
		return (TileBlock*)*(int*)((nint)tile + 352);
	}

	/// <summary>
	/// Passes the ints at 408 and 412 on and returns the one at 408.
	/// </summary>
	internal static unsafe int ProcessTile(Tile* tile, td* target)
	{
		a(target, *(int*)((nint)tile + 408), *(int*)((nint)tile + 412));
		return *(int*)((nint)tile + 408);
	}

	internal static unsafe double GetTileValue(Tile* tile)
	{
		return *(double*)((nint)tile + 392);
	}

	[return: MarshalAs(UnmanagedType.U1)]
	internal static unsafe bool IsTileChanged(Tile* tile)
	{
		return a((TileBase*)tile) || *(double*)((nint)tile + 392) != *(double*)((nint)tile + 400);
	}

	/// <summary>
	/// The copy from 400 into 392 happens before ars is called on the same tile.
	/// </summary>
	internal static unsafe void CommitTile(Tile* tile)
	{
		*(double*)((nint)tile + 392) = *(double*)((nint)tile + 400);
		ars((TileBase*)tile);
	}

	internal static unsafe int GetCount(TileList* list)
	{
		return *(int*)((nint)list + 8);
	}

	/// <summary>
	/// No bounds check, unlike TryGetTileAt: index 3 gives base + 1248 (3 × 416).
	/// </summary>
	internal static unsafe Tile* GetItemAt(TileList* list, int index)
	{
		return (Tile*)((nint)index * 416L + *(int*)((nint)list + 4));
	}

	/// <summary>
	/// Unchecked 48-byte stride: index 2 gives base + 96.
	/// </summary>
	internal static unsafe iy* GetEntryAt(z1* list, int index)
	{
		return (iy*)((nint)index * 48L + *(int*)((nint)list + 4));
	}

	internal static unsafe TileBase* FindCell(TileBlock* block, int row, int column)
	{
		int num = *(int*)((nint)block + 120);
		int num2 = *(int*)((nint)block + 124);
		TileBase* result = null;
		if (row >= 0 && row < num && column >= 0 && column < num2)
		{
			int num3 = num2 * num;
			if (num3 == a((IntList*)((nint)block + 268)))
			{
				int num4 = a((TilePointerList*)((nint)block + 4));
				if (num4 > 0 && num4 == *(int*)((nint)block + 240))
				{
					int num5 = *(int*)((nint)block + 124) * row + column;
					if (num5 >= 0 && num5 < num3)
					{
						int num6 = *a((IntList*)((nint)block + 268), num5);
						if (num6 >= 0 && num6 < num4)
						{
							result = (TileBase*)*(int*)a((TilePointerList*)((nint)block + 4), num6);
						}
					}
				}
			}
		}
		return result;
	}

	/// <summary>
	/// Returns a pointer into the block at offset 88, not a copy.
	/// </summary>
	internal static unsafe Bounds* GetBounds(TileBlock* block)
	{
		return (Bounds*)((nint)block + 88);
	}

	/// <summary>
	/// Same formula as FindCell, without any range check.
	/// </summary>
	internal static unsafe int ComputeIndex(TileBlock* block, int row, int column)
	{
		return *(int*)((nint)block + 124) * row + column;
	}

	internal static unsafe Region* GetRegion(TileBlock* block)
	{
		return asa(*(int*)((nint)block + 64));
	}

	/// <summary>
	/// Casts the handle's target to OnColor; a target of any other type raises
	/// InvalidCastException.
	/// </summary>
	internal static unsafe OnColor ReadColor(ColorHandle* handle)
	{
		return (OnColor)((GCHandle)new IntPtr(*(int*)handle)).Target;
	}

	internal static unsafe TransformBridge.BrepCallback ReadCallback(CallbackHandle* handle)
	{
		return (TransformBridge.BrepCallback)((GCHandle)new IntPtr(*(int*)handle)).Target;
	}

	/// <summary>
	/// Slots are 4 bytes wide; an index outside 0 to count - 1 gives null. Example: with count 5,
	/// index 5 gives null.
	/// </summary>
	internal static unsafe ry** GetSlot(SlotList* list, int index)
	{
		ry** result;
		if (index >= 0 && index < *(int*)((nint)list + 8))
		{
			result = (ry**)((nint)index * 4L + *(int*)((nint)list + 4));
		}
		else
		{
			result = null;
		}
		return result;
	}

	/// <summary>
	/// The byte size is count &lt;&lt; 2, so 6 slots ask for 24 bytes.
	/// </summary>
	internal static unsafe ry** Reallocate(SlotList* list, ry** items, int count)
	{
		return (ry**)realloc((void*)items, (uint)(count << 2));
	}

	/// <summary>
	/// Zeroes the count, the capacity and the base pointer.
	/// </summary>
	internal static unsafe void ResetList(TileList* list)
	{
		*(int*)((nint)list + 8) = 0;
		*(int*)((nint)list + 12) = 0;
		*(int*)((nint)list + 4) = 0;
	}

	internal static unsafe Tile* GetTileAt(TileList* list, int index)
	{
		return (Tile*)((nint)index * 416L + *(int*)((nint)list + 4));
	}

	internal static unsafe Tile* TryGetTileAt(TileList* list, int index)
	{
		Tile* result;
		if (index >= 0 && index < *(int*)((nint)list + 8))
		{
			result = (Tile*)((nint)index * 416L + *(int*)((nint)list + 4));
		}
		else
		{
			result = null;
		}
		return result;
	}

	/// <summary>
	/// Only grows: aqt is called only when the capacity at 12 is smaller than requested.
	/// </summary>
	internal static unsafe void EnsureCapacity(TileList* list, int capacity)
	{
		if (*(int*)((nint)list + 12) < capacity)
		{
			aqt(list, capacity);
		}
	}

	/// <summary>
	/// The byte size is count × 416, so 3 tiles ask for 1248 bytes.
	/// </summary>
	internal static unsafe Tile* AllocateTiles(TileList* list, Tile* items, int count)
	{
		return (Tile*)realloc((void*)items, (uint)(count * 416));
	}

	internal static unsafe Tile* GetBase(TileList* list)
	{
		return (Tile*)*(int*)((nint)list + 4);
	}

	internal static unsafe void SetCount(TileList* list, int count)
	{
		if (count >= 0 && count <= *(int*)((nint)list + 12))
		{
			*(int*)((nint)list + 8) = count;
		}
	}

	internal static unsafe int GetLength(z1* list)
	{
		return *(int*)((nint)list + 8);
	}

	internal static unsafe void EnsureEntryCapacity(z1* list, int capacity)
	{
		if (*(int*)((nint)list + 12) < capacity)
		{
			a(list, capacity);
		}
	}

	/// <summary>
	/// The byte size is count × 48; SetEntryCount below keeps the same range rule as SetCount.
	/// </summary>
	internal static unsafe iy* AllocateEntries(z1* list, iy* items, int count)
	{
		return (iy*)realloc((void*)items, (uint)(count * 48));
	}

	internal static unsafe iy* GetEntriesBase(z1* list)
	{
		return (iy*)*(int*)((nint)list + 4);
	}

	internal static unsafe void SetEntryCount(z1* list, int count)
	{
		if (count >= 0 && count <= *(int*)((nint)list + 12))
		{
			*(int*)((nint)list + 8) = count;
		}
	}

	internal static unsafe void MoveSlots(SlotList* list, int destination, int source, int count)
	{
		if (count > 0 && source >= 0 && destination >= 0 && source != destination)
		{
			int num = *(int*)((nint)list + 8);
			if (source + count <= num && destination <= num)
			{
				int num2 = destination + count;
				int num3 = *(int*)((nint)list + 12);
				if (num2 > num3)
				{
					int num4 = num3 * 2;
					if (num2 < num4)
					{
						num2 = num4;
					}
					a(list, num2);
				}
				// The base pointer is read only after any growth call, so the copy uses the block
				// as it stands then.
				int num5 = *(int*)((nint)list + 4);
				memmove((void*)((nint)destination * 4L + num5), (void*)((nint)source * 4L + num5), (uint)(count << 2));
			}
		}
	}

	/// <summary>
	/// Same rules as MoveSlots, with 48-byte entries.
	/// </summary>
	internal static unsafe void MoveEntries(z1* list, int destination, int source, int count)
	{
		if (count > 0 && source >= 0 && destination >= 0 && source != destination)
		{
			int num = *(int*)((nint)list + 8);
			if (source + count <= num && destination <= num)
			{
				int num2 = destination + count;
				int num3 = *(int*)((nint)list + 12);
				if (num2 > num3)
				{
					int num4 = num3 * 2;
					if (num2 < num4)
					{
						num2 = num4;
					}
					a(list, num2);
				}
				int num5 = *(int*)((nint)list + 4);
				memmove((void*)((nint)destination * 48L + num5), (void*)((nint)source * 48L + num5), (uint)(count * 48));
			}
		}
	}

	[DebuggerStepThrough]
	internal static unsafe ColorHandle* CreateColorHandle(ColorHandle* handle)
	{
		*(int*)handle = (int)((IntPtr)GCHandle.Alloc(null)).ToPointer();
		return handle;
	}

	[DebuggerStepThrough]
	internal static unsafe void FreeColorHandle(ColorHandle* handle)
	{
		GCHandle gcHandle = (GCHandle)new IntPtr(*(int*)handle);
		gcHandle.Free();
		*(int*)handle = 0;
	}

	[DebuggerStepThrough]
	internal static unsafe CallbackHandle* CreateCallbackHandle(CallbackHandle* handle)
	{
		*(int*)handle = (int)((IntPtr)GCHandle.Alloc(null)).ToPointer();
		return handle;
	}

	[DebuggerStepThrough]
	internal static unsafe void FreeCallbackHandle(CallbackHandle* handle)
	{
		GCHandle gcHandle = (GCHandle)new IntPtr(*(int*)handle);
		gcHandle.Free();
		*(int*)handle = 0;
	}

	internal static unsafe sg* Identity(sg* value)
	{
		return value;
	}

	internal static unsafe void InitializeSingleton()
	{
		if (SharedColorStore == null)
		{
			ColorStoreBlock* ptr = (ColorStoreBlock*)malloc(40u);
			bool flag = false;
			ColorStoreBlock* instance;
			try
			{
				if (ptr != null)
				{
					instance = BuildColorStore(ptr);
					flag = true;
				}
				else
				{
					instance = null;
					flag = true;
				}
			}
			finally
			{
				if (!flag)
				{
					FreeBlock((void*)ptr);
				}
			}
			SharedColorStore = instance;
			a(b(), (ado*)instance);
		}
	}

	internal static unsafe ColorStoreBlock* GetSingleton()
	{
		return SharedColorStore;
	}

	internal static unsafe void RegisterCallback()
	{
		RegisterExitCallback((delegate*<void>)(&FreeColorStore));
	}

	[DebuggerStepThrough]
	internal static unsafe ColorHandle* WriteColor(ColorHandle* handle, OnColor color)
	{
		GCHandle gcHandle = (GCHandle)new IntPtr(*(int*)handle);
		gcHandle.Target = color;
		return handle;
	}

	[DebuggerStepThrough]
	internal static unsafe CallbackHandle* WriteCallback(CallbackHandle* handle, TransformBridge.BrepCallback callback)
	{
		GCHandle gcHandle = (GCHandle)new IntPtr(*(int*)handle);
		gcHandle.Target = callback;
		return handle;
	}

	/// <summary>
	/// AllocateRaw and AllocateBlock are identical wrappers, as are FreeRaw and FreeBlock.
	/// </summary>
	internal static unsafe void* AllocateRaw(uint size)
	{
		return malloc(size);
	}

	internal static unsafe void FreeRaw(void* block)
	{
		free(block);
	}

	internal static unsafe void* AllocateBlock(uint size)
	{
		return malloc(size);
	}

	internal static unsafe void FreeBlock(void* block)
	{
		free(block);
	}

	internal static unsafe CallbackHandle* AllocateCallbackHandle(CallbackHandle* handle, TransformBridge.BrepCallback callback)
	{
		IntPtr value = (IntPtr)GCHandle.Alloc(callback);
		*(int*)handle = (int)value.ToPointer();
		return handle;
	}

	internal static unsafe TransformBridge.BrepCallback ReadCallbackTarget(CallbackHandle* handle)
	{
		return (TransformBridge.BrepCallback)((GCHandle)new IntPtr(*(int*)handle)).Target;
	}
}
