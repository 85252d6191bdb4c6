using System;
using System.Runtime.InteropServices;

namespace CCVPlugin
{
	namespace CategoryRegistrar
	{
		/// <summary>
		/// The COM component categories manager's ICatRegister (slots in their COM order).
		/// </summary>
		[ComImport, Guid("0002E012-0000-0000-C000-000000000046"), InterfaceType(ComInterfaceType.InterfaceIsIUnknown)]
		public interface ICatRegister
		{
			void RegisterCategories(int cCategories, IntPtr rgCategoryInfo);
			void UnRegisterCategories(int cCategories, [MarshalAs(UnmanagedType.LPArray)] Guid[] rgcatid);
			void RegisterClassImplCategories([In] ref Guid rclsid, int cCategories, [In, MarshalAs(UnmanagedType.LPArray)] Guid[] rgcatid);
			void UnRegisterClassImplCategories([In] ref Guid rclsid, int cCategories, [In, MarshalAs(UnmanagedType.LPArray)] Guid[] rgcatid);
		}
	}

	/// <summary>
	/// The COM class of the standard component categories manager.
	/// </summary>
	[ComImport, Guid("0002E005-0000-0000-C000-000000000046")]
	class StdComponentCategoriesMgr
	{
	}
}
