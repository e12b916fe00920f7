// Stand-in for the host program Commander3, which is not rebuilt. It does the host's part and no more:
// loads the game plug-ins named on the command line, hands a game data server to the shared State,
// handles RemoteControl's requests, and runs the plug-in's jobs from commands read one a line.
using System;
using System.Collections.Generic;
using System.Reflection;
using GARRIMEX.GamePluginInterface;
using SXState;

static class Program
{
	static readonly List<IGameInfoPlugin> Plugins = new List<IGameInfoPlugin>();
	static int Selected;

	static void Main(string[] args)
	{
		foreach (string path in args)
			foreach (Type type in Assembly.LoadFrom(path).GetTypes())
			{
				var mark = (PluginAttribute)Attribute.GetCustomAttribute(type, typeof(PluginAttribute));
				if (mark == null || mark.PluginType != PluginType.GameInfoPlugin) continue;
				var plugin = (IGameInfoPlugin)Activator.CreateInstance(type);
				Plugins.Add(plugin);
				foreach (string name in new[] { "GameName", "Description", "CompatibilityKey", "GUID", "IsSteamGame", "PluginAuthor", "PluginVersion", "IsUDPForwardingEnabled", "MotionConv", "TelemConv" })
					Console.WriteLine(name + " = " + typeof(IGameInfoPlugin).GetProperty(name).GetValue(plugin));
			}

		State state = StateManager.State;
		state.SetGDS(new GARRIMEX.GameDataServer.Server());
		state.PropertyChanged += (sender, e) => Console.WriteLine(e.PropertyName + " = " + typeof(State).GetProperty(e.PropertyName).GetValue(state));
		StateManager.RemoteControl.MoveSimSetupsLeftEvent += () => Step(-1);
		StateManager.RemoteControl.MoveSimSetupsRightEvent += () => Step(1);
		StateManager.RemoteControl.LaunchSelectedSimSetupEvent += Launch;

		string line;
		while ((line = Console.ReadLine()) != null && line.Trim() != "quit")
		{
			string[] words = line.Trim().Split(' ');
			try
			{
				IGameInfoPlugin plugin = Plugins.Count > 0 ? Plugins[Selected] : null;
				switch (words[0])
				{
					case "left": StateManager.RemoteControl.RaiseMoveSimSetupsLeftEvent(); break;
					case "right": StateManager.RemoteControl.RaiseMoveSimSetupsRightEvent(); break;
					case "launch": StateManager.RemoteControl.RaiseLaunchSelectedSimSetupEvent(); break;
					case "forward":
						plugin.SetForwardingPort(int.Parse(words[1]));
						Console.WriteLine("forwarding to port " + words[1]);
						break;
					case "sample":
						if (state.IsGameLaunching)
						{
							state.IsGameLaunching = false;
							state.IsGameRunning = true;
						}
						plugin.TelemetryData.GetNextSample();
						PrintValues(plugin.TelemetryData);
						if (state.IsMotionStreamPaused)
							Console.WriteLine("motion stream is paused");
						else
						{
							plugin.MotionData.GetNextSample();
							PrintValues(plugin.MotionData);
						}
						break;
					case "pause":
						state.StopGameDataMotionFlow();
						Console.WriteLine("IsMotionStreamPaused = " + state.IsMotionStreamPaused);
						break;
					case "resume":
						state.StartGameDataMotionFlow();
						Console.WriteLine("IsMotionStreamPaused = " + state.IsMotionStreamPaused);
						break;
					case "images":
						Console.WriteLine("LargeImage = " + plugin.LargeImage.StreamSource.Length + " bytes");
						Console.WriteLine("SmallImage = " + plugin.SmallImage.StreamSource.Length + " bytes");
						break;
					case "stop":
						plugin.TelemetryData.UnInitialize();
						plugin.MotionData.UnInitialize();
						state.ClearLaunchingObjects();
						break;
					default:
						Console.WriteLine("commands: left, right, launch, forward N, sample, pause, resume, images, stop, quit");
						break;
				}
			}
			catch (Exception ex)
			{
				Console.WriteLine("error: " + ex.Message);
			}
		}
	}

	static void Step(int by)
	{
		if (Plugins.Count == 0) return;
		Selected = (Selected + by + Plugins.Count) % Plugins.Count;
		Console.WriteLine("selected: " + Plugins[Selected].GameName);
	}

	static void Launch()
	{
		IGameInfoPlugin plugin = Plugins[Selected];
		State state = StateManager.State;
		state.objLaunchingGamePlugin = plugin;
		state.objLaunchingLocalGameDef = new LocalGameDefinition();
		state.objLaunchingSSB = new GARRIMEX.SimSetupButtons.SimSetupButton();
		state.IsGameLaunching = true;
		AutoDetectedGameInfo info = plugin.AutoDetectedGameInfo();
		PrintValues(info);
		Console.WriteLine("PreLaunchTasks = " + plugin.PreLaunchTasks(info.LaunchExeFolder));
		plugin.TelemetryData.Initialize();
		plugin.MotionData.Initialize();
		state.StartGameDataMotionFlow();
	}

	static void PrintValues(object values)
	{
		foreach (PropertyInfo property in values.GetType().GetProperties())
			Console.WriteLine(property.Name + " = " + property.GetValue(values));
	}
}
