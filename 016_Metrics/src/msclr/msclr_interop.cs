/*
 * Holds unmanaged string buffers in disposable node objects and lets a marshal_context release a
 * group of them at once. WideStringNode copies a managed string into HGlobal memory as UTF-16,
 * hands the pointer out through the caller's char* slot, and frees that memory when disposed.
 * marshal_context.Dispose goes through its cleanup list and disposes each entry that implements
 * IDisposable.
 */
using System;
using System.Collections.Generic;
using System.Runtime.ExceptionServices;
using System.Runtime.InteropServices;

namespace msclr {
namespace interop {

	class context_node_base
	{
		public context_node_base() { }

		public static bool _Needs_Context = true;
	}
}
}
namespace msclr {
namespace interop {

	/// <summary>
	/// Dispose(true) passes _ptr to Module1.vo and then nulls it; Dispose(false) passes it on
	/// through FinalizeNode without clearing it.
	/// </summary>
	unsafe class AnsiStringNode : context_node_base, IDisposable {
		void DestroyNode() {
			Module1.vo(_ptr);
			GC.KeepAlive(this);
		  }
		void FinalizeNode() {
			Module1.vo(_ptr);
			GC.KeepAlive(this);
		  }
		[HandleProcessCorruptedStateExceptions]
		protected virtual void Dispose( [MarshalAs(UnmanagedType.U1)] bool disposing ) {
			if ( disposing ) {
				Module1.vo(_ptr);
				_ptr = null;
				GC.KeepAlive(this);
			}
			else
				FinalizeNode();
		  }
		public void Dispose() {
			Dispose( true );
			GC.SuppressFinalize(this);
			GC.KeepAlive(this);
		  }

		private sbyte* _ptr;
	}
}
}
namespace msclr {
namespace interop {

	unsafe class WideStringNode : context_node_base, IDisposable {
		/// <summary>
		/// The pointer written for the caller points into memory this node owns, so it stays valid
		/// only until the node is disposed.
		/// </summary>
		public WideStringNode(char** _to_object, string _from_object) {
			_ip = Marshal.StringToHGlobalUni(_from_object);
			*_to_object = (char*)_ip.ToPointer();
			// GC.KeepAlive keeps this node reachable until the pointer has been written.
			GC.KeepAlive(this);
		  }
		void DestroyNode() {
			FreeNode();
		  }
		/// <summary>
		/// A second call frees nothing, because _ip is zeroed after freeing and checked first.
		/// </summary>
		void FreeNode() {
			if (_ip != IntPtr.Zero)
			  Marshal.FreeHGlobal(_ip);
			_ip = IntPtr.Zero;
			GC.KeepAlive(this);
		  }
		[HandleProcessCorruptedStateExceptions]
		protected virtual void Dispose( [MarshalAs(UnmanagedType.U1)] bool disposing ) {
			if ( disposing ) {
				DestroyNode();
			  }
			else
				FreeNode();
		  }
		public void Dispose() {
			Dispose( true );
			GC.SuppressFinalize(this);
			GC.KeepAlive(this);
		  }

		private IntPtr _ip;
	}
}
}
namespace msclr {
namespace interop {

	class marshal_context : IDisposable
	{
		public class ContextTag {
			public ContextTag() { }
		}
		void CleanUp() {
			// Entries that are not IDisposable are skipped. The list is not emptied, so a second
			// Dispose would dispose each node again.
			foreach (object o in _clean_up_list)
			{
				IDisposable d = o as IDisposable;
				if (d != null)
					d.Dispose();
			}
			GC.KeepAlive(this);
		  }
		protected virtual void Dispose( [MarshalAs(UnmanagedType.U1)] bool disposing ) {
			if ( disposing ) {
				CleanUp();
			  }
		  }
		public void Dispose() {
			Dispose( true );
			GC.SuppressFinalize(this);
			GC.KeepAlive(this);
		  }
		public marshal_context()
		{
		}

		internal readonly LinkedList<object> _clean_up_list = new LinkedList<object>();
	}
}
}
