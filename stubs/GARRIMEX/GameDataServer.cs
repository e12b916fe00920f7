// Stand-ins for the host's libraries GARRIMEX.GameDataServer (its game data server, which only needs
// to hold whether its motion stream is paused here) and GARRIMEX.SimSetupButtons.
namespace GARRIMEX.GameDataServer
{
	public class Server
	{
		public bool IsMotionStreamPaused { get; set; }
	}
}

namespace GARRIMEX.SimSetupButtons
{
	public class SimSetupButton { }
}
