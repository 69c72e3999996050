using System;
using System.Runtime.CompilerServices;
using System.Runtime.InteropServices;
using System.Security;

internal class Module
{
	/// <summary>
	/// Implemented here in managed code on blocks from the unmanaged heap; the block starts with
	/// no key.
	/// </summary>
	[SpecialName]
	public static unsafe CRegCode* ConstructRegCode(CRegCode* p0)
	{
		p0->m_pApplicationKey = null;
		return p0;
	}

	public static unsafe void* @new(uint p0)
	{
		byte* p = (byte*)Marshal.AllocHGlobal((int)p0).ToPointer();
		for (uint i = 0; i < p0; i++)
			p[i] = 0;
		return p;
	}

	public static unsafe void delete(void* p0)
	{
		if (p0 != null)
			Marshal.FreeHGlobal(new IntPtr(p0));
	}

	/// <summary>
	/// Keeps its own copy of the key, since the caller frees its copy right after the call.
	/// </summary>
	public static unsafe void SetApplicationKey(CRegCode* p0, sbyte* p1)
	{
		int n = 0;
		while (p1[n] != 0)
			n++;
		sbyte* copy = (sbyte*)Marshal.AllocHGlobal(n + 1).ToPointer();
		for (int i = 0; i <= n; i++)
			copy[i] = p1[i];
		delete(p0->m_pApplicationKey);
		p0->m_pApplicationKey = copy;
	}

	/// <summary>
	/// Returns a null-terminated native string, which the getter copies into a managed string.
	/// </summary>
	public static unsafe sbyte* GetApplicationKey(CRegCode* p0)
	{
		return p0->m_pApplicationKey;
	}

	// No caller; the native helpers are not part of this build.
	public static unsafe uint NativeHelper1(int p0, sbyte* p1)
	{
		throw new NotSupportedException();
	}

	public static unsafe int NativeHelper2(void* p0, uint p1, void* p2)
	{
		throw new NotSupportedException();
	}
}
