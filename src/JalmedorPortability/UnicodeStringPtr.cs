using System;
using System.Runtime.InteropServices;

namespace Jalmedor.Portability
{
	/// <summary>
	/// A zero-filled native buffer of a number of UTF-16 characters that the SDK writes a
	/// null-terminated wide string into; ToString reads it back.
	/// </summary>
	public sealed class UnicodeStringPtr
	{
		private IntPtr m_Pointer;

		public UnicodeStringPtr(int i_Size)
		{
			m_Pointer = MemoryManager.AllocHeap(i_Size * 2);
		}

		public IntPtr Pointer
		{
			get { return m_Pointer; }
		}

		public override string ToString()
		{
			return Marshal.PtrToStringUni(m_Pointer);
		}

		public void Free()
		{
			if (m_Pointer != IntPtr.Zero)
			{
				MemoryManager.FreeHeap(m_Pointer);
				m_Pointer = IntPtr.Zero;
			}
		}
	}
}
