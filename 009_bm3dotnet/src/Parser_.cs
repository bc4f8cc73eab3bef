using System;
using System.Runtime.InteropServices;
using System.Runtime.ExceptionServices;
using System.Security;
namespace bm3dotnet {
	public partial class ParserHandle : IDisposable {
		/// <summary>
		/// The pointer is taken at construction. Release goes to acl when disposing is true and to
		/// acm when it is false.
		/// </summary>
		protected unsafe bm3.host.Parser* ParserPointer;
		public unsafe ParserHandle(bm3.host.Parser* instance) {
			ParserPointer = instance;
		}
		[HandleProcessCorruptedStateExceptions]
		protected virtual void Dispose ([MarshalAs(UnmanagedType.U1)] bool disposing) {
			if (disposing) 
			{
				acl();
			}
			else
			{
				acm();
			}
		}
		public void Dispose() {
			this.Dispose(true);
			GC.SuppressFinalize(this);
		}
	}
	public partial class CParser : ParserHandle {
		public unsafe string getVersion() {
			// The result of Module1.aby is cast to int and returned as decimal text, so 3 gives
			// "3".
			int a = (int)Module1.aby(ParserPointer);
			return a.ToString();
		}
	}
}
