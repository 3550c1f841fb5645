/*
 * Stand-in, compiled into the main plug-in as part of Module1, for the outside code that Module1
 * calls: the C/C++ runtime (its start-up, unload and exit machinery, locks, pointer encoding,
 * memory, BSTR and VARIANT copies, HRESULT raising) and Rhino's native routines, among them the
 * transform routine, which records on the stand-in's document what it was asked to do.
 */
using System;
using System.Collections.Generic;
using System.Runtime.InteropServices;
using System.Threading;
using RMA.OpenNURBS;
using RMA.Rhino;

internal partial class Module1
{
	internal static unsafe ColorStoreBlock* SharedColorStore;
	internal static uint kd = uint.MaxValue;
	internal static uint j7 = uint.MaxValue;
	internal static bool abb, abv, aei, abr, IsInitialized;
	internal static aja ka;
	internal static int ModuleCount, Loaded, UnloadStarted, RefCount;
	internal static anc.a PrimaryHandle, SecondaryHandle, TempHandle, CurrentHandle;
	internal static unsafe void* ContextPointer;
	internal static unsafe delegate*<void>* agm, agu, StartupCallback, ShutdownCallback;
	internal static uint afr, Flags;

	private static readonly object runtimeLock = new object();
	private static readonly List<IntPtr> exitCallbacks = new List<IntPtr>();
	private static readonly nint pointerCookie = new Random().Next(1, int.MaxValue);

	// Sessions and scopes: the runtime's lock, taken with 1 and released with 0. There is no
	// per-thread native context here, so a session never takes it.
	internal static int j()
	{
		return 0;
	}

	internal static unsafe acj* i()
	{
		return null;
	}

	internal static unsafe void a(acj* context, uint enter, int reserved)
	{
		if (enter != 0)
		{
			Monitor.Enter(runtimeLock);
		}
		else
		{
			Monitor.Exit(runtimeLock);
		}
	}

	internal static unsafe void b(acj* context, uint enter, int reserved)
	{
		a(context, enter, reserved);
	}

	// Start-up, unload and exit.
	internal static bool bx()
	{
		return AppDomain.CurrentDomain.IsDefaultAppDomain();
	}

	internal static bool bw()
	{
		return !bx();
	}

	internal static unsafe void d(aa4* module)
	{
		FailInitDefaultDomain(module);
		RegisterUnloadEvents(module);
		Loaded = 1;
	}

	/// <summary>Mono has one default appdomain, already running: there is nothing to start.</summary>
	internal static void bt()
	{
	}

	internal static void a(EventHandler handler)
	{
		AppDomain.CurrentDomain.DomainUnload += handler;
		AppDomain.CurrentDomain.ProcessExit += handler;
	}

	internal static unsafe void RegisterExitCallback(delegate*<void> callback)
	{
		lock (exitCallbacks)
		{
			exitCallbacks.Add((IntPtr)callback);
		}
	}

	/// <summary>Runs the registered exit callbacks, the last registered first, once each.</summary>
	internal static unsafe void RunExitCallbacks()
	{
		IntPtr[] callbacks;
		lock (exitCallbacks)
		{
			callbacks = exitCallbacks.ToArray();
			exitCallbacks.Clear();
		}
		for (int index = callbacks.Length - 1; index >= 0; index--)
		{
			((delegate*<void>)callbacks[index])();
		}
	}

	internal static void a7()
	{
		RunExitCallbacks();
	}

	internal static unsafe void bk()
	{
		Shutdown(null);
	}

	/// <summary>Nothing native was started that needs stopping.</summary>
	internal static void e()
	{
	}

	internal static void a(string message, Exception inner)
	{
		throw new Exception(message, inner);
	}

	internal static void a(Exception first, Exception nested)
	{
		throw new AggregateException("A nested exception occurred after the primary exception that caused the module to fail to load.", nested == null ? new[] { first } : new[] { first, nested });
	}

	// The shared instance, kept in a GC handle.
	internal static unsafe void StoreSharedInstance(object value)
	{
		ContextPointer = GCHandle.ToIntPtr(GCHandle.Alloc(value)).ToPointer();
	}

	internal static unsafe object GetSharedInstance()
	{
		return ContextPointer == null ? null : GCHandle.FromIntPtr(new IntPtr(ContextPointer)).Target;
	}

	internal static unsafe void FreeSharedInstance()
	{
		if (ContextPointer != null)
		{
			GCHandle.FromIntPtr(new IntPtr(ContextPointer)).Free();
			ContextPointer = null;
		}
	}

	internal static unsafe void* _encode_pointer(void* pointer)
	{
		return (void*)((nint)pointer ^ pointerCookie);
	}

	// Memory.
	internal static unsafe void* malloc(uint size)
	{
		return Marshal.AllocHGlobal((int)size).ToPointer();
	}

	internal static unsafe void free(void* block)
	{
		Marshal.FreeHGlobal(new IntPtr(block));
	}

	internal static unsafe void* realloc(void* block, uint size)
	{
		return (block == null ? Marshal.AllocHGlobal((int)size) : Marshal.ReAllocHGlobal(new IntPtr(block), new IntPtr(size))).ToPointer();
	}

	internal static unsafe void memmove(void* destination, void* source, uint size)
	{
		Buffer.MemoryCopy(source, destination, size, size);
	}

	// BSTR and VARIANT copies, and HRESULT raising.
	internal static unsafe uint a(uint text)
	{
		return *(uint*)((nint)text - 4);
	}

	internal static unsafe char* a(int text, uint length)
	{
		byte* copy = (byte*)malloc(length + 6);
		if (copy == null)
		{
			return null;
		}
		*(uint*)copy = length;
		Buffer.MemoryCopy((void*)(nint)text, copy + 4, length, length);
		*(char*)(copy + 4 + length) = '\0';
		return (char*)(copy + 4);
	}

	internal static unsafe int a(o2* target, o2* source)
	{
		Buffer.MemoryCopy(source, target, 16, 16);
		return 0;
	}

	internal static void c()
	{
		throw new OutOfMemoryException();
	}

	internal static void aqx(int hresult)
	{
		Marshal.ThrowExceptionForHR(hresult);
	}

	// Rhino's native routines.
	internal static unsafe void* b()
	{
		return null;
	}

	/// <summary>Rhino registers the native object with its application; the stand-in has no
	/// native application to hold it, and nothing reads the registration back.</summary>
	internal static unsafe void a(void* application, ado* instance)
	{
	}

	internal static unsafe void a(NativeDoc* doc, NativeXformObjectList* objects, NativeXform* xform, bool copy, bool addUndo)
	{
		MNativeObject.FromInternalPointer<MRhinoDoc>((IntPtr)doc).Transforms.Add((MNativeObject.FromInternalPointer<MRhinoXformObjectList>((IntPtr)objects), MNativeObject.FromInternalPointer<OnXform>((IntPtr)xform), copy, addUndo));
	}

	/// <summary>The curve's base processing: a stand-in curve has nothing more to process.</summary>
	internal static unsafe bool a(k8* curve, c4* context, bool first, bool second)
	{
		return true;
	}

	internal static unsafe void a(td* target, int first, int second)
	{
		*(int*)target = first;
		*(int*)((nint)target + 4) = second;
	}

	/// <summary>A stand-in tile's base part never changes, so there is nothing to commit.</summary>
	internal static unsafe bool a(TileBase* tile)
	{
		return false;
	}

	internal static unsafe void ars(TileBase* tile)
	{
	}

	/// <summary>The stand-in has no regions.</summary>
	internal static unsafe Region* asa(int region)
	{
		return null;
	}

	/// <summary>The stand-in's block holds nothing at offset 20 to reset.</summary>
	internal static unsafe void b(p3* block)
	{
	}
}
