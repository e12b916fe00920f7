// Stand-in for the host's library GARRIMEX.GamePluginInterface: the plug-in contract and the helpers that
// the plug-in calls, with only the members that the project uses.
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Windows.Media.Imaging;
using GARRIMEX.Conversions;

namespace GARRIMEX.GamePluginInterface
{
	public enum PluginType { GameInfoPlugin }

	/// <summary>Marks the class that the host creates from a plug-in assembly.</summary>
	[AttributeUsage(AttributeTargets.Class)]
	public class PluginAttribute : Attribute
	{
		public PluginAttribute(PluginType pluginType) { PluginType = pluginType; }
		public PluginType PluginType { get; }
	}

	public enum PluginExecuteResult { NotExecuted, FileNotFoundFailure }

	/// <summary>Where the game was found, or the defaults when Found is False.</summary>
	public class AutoDetectedGameInfo
	{
		public string ExeToLaunch { get; set; }
		public string ExeToWaitOn { get; set; }
		public string LaunchExeFolder { get; set; }
		public string GameExeFolder { get; set; }
		public string Parameters { get; set; }
		public bool Found { get; set; }
	}

	public class GameSettingFile { }

	public class LocalGameDefinition { }

	public delegate void OnStart();
	public delegate void OnEnd();
	public delegate void OnProcessing();
	public delegate void OnExceptionOccurred();

	public interface IGameInfoPlugin
	{
		AutoDetectedGameInfo AutoDetectedGameInfo();
		string Description { get; }
		string GameName { get; }
		string CompatibilityKey { get; }
		Guid GUID { get; }
		bool IsSteamGame { get; }
		string PluginAuthor { get; }
		string PluginVersion { get; }
		PluginExecuteResult PreLaunchTasks(string strGameRootPath = null, string strXSimRootPath = null);
		List<string> WindowNames { get; }
		BitmapImage LargeImage { get; }
		BitmapImage SmallImage { get; }
		List<GameSettingFile> SettingFiles { get; }
		MotionData MotionData { get; }
		TelemetryData TelemetryData { get; }
		TelemConverterBase TelemConv { get; }
		MotionConverterBase MotionConv { get; }
		event OnStart EventStart;
		event OnEnd EventEnd;
		event OnProcessing EventProcessing;
		event OnExceptionOccurred EventExceptionOccurred;
		bool IsUDPForwardingEnabled { get; }
		void SetForwardingPort(int PortNumber);
	}

	public static class Utilities
	{
		/// <summary>Rewrites the file with every line that contains find replaced whole by replacement.</summary>
		public static void FindFileLineAndReplace(string path, string find, string replacement)
		{
			File.WriteAllLines(path, File.ReadAllLines(path).Select(line => line.Contains(find) ? replacement : line).ToArray());
		}

		public class Progress { }
	}
}
