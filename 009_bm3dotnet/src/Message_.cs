/*
 * Wraps a native bm3.host.Message pointer. MessageHandle owns the pointer and releases it, and
 * CMessage reads the data length, data packet and check code through Module1 calls.
 */
using System;
using System.Runtime.InteropServices;
using System.Runtime.ExceptionServices;
using System.Security;
namespace bm3dotnet {
	public unsafe class MessageHandle : IDisposable {
		protected unsafe bm3.host.Message* MessagePointer;
		public unsafe MessageHandle(bm3.host.Message* instance) {
			MessagePointer = instance;
		}
		private void ReleaseOnDispose() {
			bm3.host.Message* a;
			var b = MessagePointer;
			if (b != null)
			{
				a = b;
				// The address 8 bytes into the block goes to Module1.tp before the whole block is
				// passed to Module1.delete with a size of 24.
				Module1.tp((std.be*)((byte*)a + 8));
				Module1.delete(a, (uint)24);
				// Setting the field to null makes a repeated Dispose() do nothing.
				MessagePointer = null;
			}
		}
		private void ReleaseOnFinalize() {
			bm3.host.Message* a;
			var b = MessagePointer;
			if (b != null)
			{
				a = b;
				Module1.tp((std.be*)((byte*)a + 8));
				Module1.delete(a, (uint)24);
			}
		}
		[HandleProcessCorruptedStateExceptions]
		protected virtual void Dispose ([MarshalAs(UnmanagedType.U1)] bool disposing) {
			if (disposing) 
			{
				ReleaseOnDispose();
			}
			else
			{
				ReleaseOnFinalize();
			}
		}
		public void Dispose() {
			this.Dispose(true);
			GC.SuppressFinalize(this);
		}
	}
	public unsafe partial class CMessage : MessageHandle {
		public ushort getDatalen() {
			// The result of Module1.abs is narrowed to ushort, so any bits above 16 are dropped.
			return (ushort)Module1.abs(MessagePointer);
		}
		public CDataPacket getData() {
			// Each call builds a new CDataPacket around the pointer that Module1.abt returns.
			return new CDataPacket(Module1.abt(MessagePointer));
		}
		public ushort getCheckCode() {
			return (ushort)Module1.abu(MessagePointer);
		}
	}
}
