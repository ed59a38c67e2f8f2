using System;
using System.Runtime.InteropServices;

namespace Jalmedor.Portability
{
	/// <summary>
	/// A null-terminated ANSI copy of a string in native memory, passed to the SDK as a char*.
	/// </summary>
	public sealed class AnsiStringPtr
	{
		private IntPtr m_Pointer;

		public AnsiStringPtr(string i_String)
		{
			m_Pointer = Marshal.StringToHGlobalAnsi(i_String);
		}

		public IntPtr Pointer
		{
			get { return m_Pointer; }
		}

		public void Free()
		{
			if (m_Pointer != IntPtr.Zero)
			{
				Marshal.FreeHGlobal(m_Pointer);
				m_Pointer = IntPtr.Zero;
			}
		}
	}
}
