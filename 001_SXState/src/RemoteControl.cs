/*
 * Passes three parameterless remote-control signals (move setups left, move setups right, launch
 * the selected setup) from callers of the Raise methods to every subscribed handler. Each event
 * stores its handlers in a private delegate field, and a Raise method invokes that field's current
 * list.
 */
using System.Runtime.CompilerServices;

namespace SXState
{
	public class RemoteControl
	{
		public delegate void MoveSimSetupsLeftEventEventHandler();
		private MoveSimSetupsLeftEventEventHandler MoveSimSetupsLeftEventEvent;
		public event MoveSimSetupsLeftEventEventHandler MoveSimSetupsLeftEvent
		{
			// Synchronized locks this instance while adding, so concurrent subscribes and
			// unsubscribes cannot lose a handler.
			[MethodImpl(MethodImplOptions.Synchronized)]
			add
			{
				MoveSimSetupsLeftEventEvent += value;
			}
			[MethodImpl(MethodImplOptions.Synchronized)]
			remove
			{
				MoveSimSetupsLeftEventEvent -= value;
			}
		}
		public delegate void MoveSimSetupsRightEventEventHandler();
		private MoveSimSetupsRightEventEventHandler MoveSimSetupsRightEventEvent;
		public event MoveSimSetupsRightEventEventHandler MoveSimSetupsRightEvent
		{
			[MethodImpl(MethodImplOptions.Synchronized)]
			add
			{
				MoveSimSetupsRightEventEvent += value;
			}
			[MethodImpl(MethodImplOptions.Synchronized)]
			remove
			{
				MoveSimSetupsRightEventEvent -= value;
			}
		}
		
		public delegate void LaunchSelectedSimSetupEventEventHandler();
		private LaunchSelectedSimSetupEventEventHandler LaunchSelectedSimSetupEventEvent;
		public event LaunchSelectedSimSetupEventEventHandler LaunchSelectedSimSetupEvent
		{
			[MethodImpl(MethodImplOptions.Synchronized)]
			add
			{
				LaunchSelectedSimSetupEventEvent += value;
			}
			[MethodImpl(MethodImplOptions.Synchronized)]
			remove
			{
				LaunchSelectedSimSetupEventEvent -= value;
			}
		}
		
		public void RaiseMoveSimSetupsLeftEvent()
		{
			// Copying to a local first means an unsubscribe on another thread after the null check
			// cannot null the delegate being called; with no subscribers the raise does nothing.
			MoveSimSetupsLeftEventEventHandler handler = this.MoveSimSetupsLeftEventEvent;
			if (handler != null)
			{
				handler();
			}
		}
		
		public void RaiseMoveSimSetupsRightEvent()
		{
			MoveSimSetupsRightEventEventHandler handler = this.MoveSimSetupsRightEventEvent;
			if (handler != null)
			{
				handler();
			}
		}
		
		
		public void RaiseLaunchSelectedSimSetupEvent()
		{
			LaunchSelectedSimSetupEventEventHandler handler = this.LaunchSelectedSimSetupEventEvent;
			if (handler != null)
			{
				handler();
			}
		}
		
	}
}
