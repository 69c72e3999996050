/*
 * Wraps a zeroed 52-byte unmanaged block holding an ANSI application key. The setter converts the
 * string into a temporary unmanaged buffer, which Module copies before the buffer is freed.
 */
using System;
using System.Runtime.InteropServices;
using System.Reflection;

namespace Fenritia.Security
{
	public class RegistrationCode
	{
		unsafe private CRegCode *m_pCode;

		/// <summary>
		/// Creates and initializes the registration code.
		/// </summary>
		unsafe public RegistrationCode()
		{
			void *pMem;
			CRegCode *pCode;
			bool constructed=false;

			pMem=Module.@new(52);
			try
			{
				if(pMem!=null)
					pCode=Module.ConstructRegCode((CRegCode*)pMem);
				else
					pCode=null;
				constructed=true;
			}
			finally
			{
				// constructed becomes true only after ConstructRegCode returns, so pMem is freed
				// only if construction throws.
				if(!constructed)
					Module.delete(pMem);
			}
			m_pCode=pCode;
		}
		
		/// <summary>
		/// Get/set the application key.
		/// </summary>
		unsafe public string ApplicationKey
		{
			get
			{
				// Before any key is set, the pointer is null and this returns an empty string.
				return new string(Module.GetApplicationKey(m_pCode));
			}
			set
			{
				IntPtr ptr;
				sbyte *pKey;
				
				ptr=Marshal.StringToHGlobalAnsi(value);
				pKey=(sbyte*)ptr.ToPointer();
				Module.SetApplicationKey(m_pCode,pKey);
				Marshal.FreeHGlobal(new IntPtr(pKey));
			}
		}
	}
}
