using System;

namespace BellaLin.Framework.Net5.Interfaces
{
	/// <summary>
	/// An implementation of IErrorHandler that does nothing.
	/// </summary>
	public class EmptyAsyncCommandErrorHandler : IErrorHandler
	{
		/// <summary>
		/// Swallows every error, so callers carry on as if nothing failed.
		/// </summary>
		public void HandleError(object sender, Exception ex)
		{
		}
	}
}
