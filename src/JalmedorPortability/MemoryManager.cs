using System;
using System.Runtime.InteropServices;

namespace Jalmedor.Portability
{
	/// <summary>
	/// Native heap blocks handed to the SDK libraries: zero-filled on allocation (like LocalAlloc
	/// with LPTR), released with FreeHeap.
	/// </summary>
	public sealed class MemoryManager
	{
		private MemoryManager()
		{
		}

		public static IntPtr AllocHeap(int i_Size)
		{
			IntPtr Ptr = Marshal.AllocHGlobal(i_Size);
			Marshal.Copy(new byte[i_Size], 0, Ptr, i_Size);
			return Ptr;
		}

		public static void FreeHeap(IntPtr i_Ptr)
		{
			Marshal.FreeHGlobal(i_Ptr);
		}
	}
}
