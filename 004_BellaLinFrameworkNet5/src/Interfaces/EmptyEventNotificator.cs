using System.Threading.Tasks;

namespace BellaLin.Framework.Net5.Interfaces
{
	/// <summary>
	/// Event notifier that keeps no subscribers and raises nothing.
	/// </summary>
	public class EmptyEventNotificator<TEventArgs> : IEventNotification<TEventArgs>
		where TEventArgs : System.EventArgs
	{
		public void Subscribe(IGlobalEventConsumer<TEventArgs> subscriber)
		{
		}

		public void Unsubscribe(IGlobalEventConsumer<TEventArgs> subscriber)
		{
		}

		/// <summary>
		/// Returns a completed Task, so awaiting the result finishes immediately.
		/// </summary>
		public Task Notify(TEventArgs args) => Task.CompletedTask;
	}
}
