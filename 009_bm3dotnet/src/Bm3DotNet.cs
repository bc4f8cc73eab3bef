/*
 * Wraps native pointers in disposable classes. Each handle keeps the pointer passed to its
 * constructor. Dispose() runs the protected Dispose(true) and then suppresses finalization.
 * UnmanagedBuffer releases its pointer through Module1.tp and Module1.delete, while UsbHostHandle
 * leaves release to acb or acc. CBm3Exception returns its stored message string.
 */
using System;
using System.Runtime.InteropServices;
using System.Runtime.ExceptionServices;
using System.Security;
namespace bm3dotnet {
public unsafe class UnmanagedBuffer : IDisposable {
	protected unsafe std.be* NativePointer;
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
	private void ReleaseOnDispose() {
		std.be* a;
		var b = NativePointer;
		if (b != null)
		{
			a = b;
			Module1.tp(a);
			// The pointer goes to Module1.tp before Module1.delete, which receives it with a size
			// of 12.
			Module1.delete(a, (uint)12);
			// Clearing the field lets a second Dispose() see null and skip the release.
			NativePointer = null;
		}
	}
	private void ReleaseOnFinalize() {
		std.be* a;
		var b = NativePointer;
		if (b != null)
		{
			a = b;
			Module1.tp(a);
			Module1.delete(a, (uint)12);
		}
	}
	/// <summary>
	/// Returns the stored pointer without giving up ownership, and returns null after Dispose().
	/// </summary>
	public unsafe std.be* unmanagedObjectRef() {
		return NativePointer;
	}
	public void Dispose() {
		this.Dispose(true);
		GC.SuppressFinalize(this);
	}
	public UnmanagedBuffer(std.be* instance) {
		NativePointer = instance;
	}
}
public unsafe partial class UsbHostHandle : IDisposable {
	protected unsafe UsbHost* UsbHostPointer;
	public UsbHostHandle(UsbHost* instance) {
		UsbHostPointer = instance;
	}
	[HandleProcessCorruptedStateExceptions]
	protected virtual void Dispose ([MarshalAs(UnmanagedType.U1)] bool disposing) {
		if (disposing) 
		{
			acb();
		}
		else
		{
			acc();
		}
	}
	public void Dispose() {
		this.Dispose(true);
		GC.SuppressFinalize(this);
	}
}
public unsafe partial class CUsbHost : UsbHostHandle {
	public void stop() {
	}
	public void waitCompleted() {
	}
}
public partial class CBm3Exception : Exception {
	private string msg;
	public string getMsg() {
		return this.msg;
	}
}
}
