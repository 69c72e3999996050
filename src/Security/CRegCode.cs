using System.Runtime.InteropServices;

/// <summary>
/// The registration code block that RegistrationCode asks Module.@new(52) for. It holds the
/// block's own copy of the application key as a null-terminated ANSI string.
/// </summary>
[StructLayout(LayoutKind.Sequential, Size = 52)]
internal unsafe struct CRegCode
{
	public sbyte* m_pApplicationKey;
}
