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
		/// Returns a null Task, not a completed one, so awaiting the result throws.
		/// </summary>
		public Task Notify(TEventArgs args) => null;
	}
}
