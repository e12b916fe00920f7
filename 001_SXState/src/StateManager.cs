/*
 * Holds one shared State and RemoteControl, both created before first use of either.
 */
using Microsoft.VisualBasic.CompilerServices;

namespace SXState
{
	[StandardModule]
	sealed public class StateManager
	{
		public static State State;
		public static RemoteControl RemoteControl;
		
		static StateManager()
		{
			State = new State();
			RemoteControl = new RemoteControl();
		}
	}
}
