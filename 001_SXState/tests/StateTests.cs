/*
 * Exercises the program-wide StateManager: its RemoteControl request events, the PropertyChanged
 * notices of State's flags, ClearLaunchingObjects, and the pause switch that State passes on to a
 * game data server. Every test works on the same State object, and each test that subscribes a
 * handler removes it again, so the names a later test records come from its own steps.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using GARRIMEX.GameDataServer;
using GARRIMEX.GamePluginInterface;
using GARRIMEX.SimSetupButtons;
using Xunit;

namespace SXState.Tests
{
	// One class, so the tests of the program-wide State run one after another.
	public class StateTests
	{
		[Fact]
		public void EachRemoteControlRequestReachesOnlyItsOwnSubscribers()
		{
			var heard = new List<string>();
			RemoteControl.MoveSimSetupsLeftEventEventHandler left = () => heard.Add("left");
			RemoteControl.MoveSimSetupsRightEventEventHandler right = () => heard.Add("right");
			RemoteControl.LaunchSelectedSimSetupEventEventHandler launch = () => heard.Add("launch");
			StateManager.RemoteControl.MoveSimSetupsLeftEvent += left;
			StateManager.RemoteControl.MoveSimSetupsRightEvent += right;
			StateManager.RemoteControl.LaunchSelectedSimSetupEvent += launch;

			// Raising in an order different from the subscriptions shows that each Raise call runs
			// only its own event's handlers, so launch, left, right gives exactly those three
			// entries.
			StateManager.RemoteControl.RaiseLaunchSelectedSimSetupEvent();
			StateManager.RemoteControl.RaiseMoveSimSetupsLeftEvent();
			StateManager.RemoteControl.RaiseMoveSimSetupsRightEvent();
			Assert.Equal(new[] { "launch", "left", "right" }, heard);

			StateManager.RemoteControl.MoveSimSetupsLeftEvent -= left;
			StateManager.RemoteControl.MoveSimSetupsRightEvent -= right;
			StateManager.RemoteControl.LaunchSelectedSimSetupEvent -= launch;
			// With all three handlers removed, raising again must add nothing, and the count stays
			// at the 3 recorded above.
			StateManager.RemoteControl.RaiseMoveSimSetupsLeftEvent();
			StateManager.RemoteControl.RaiseMoveSimSetupsRightEvent();
			StateManager.RemoteControl.RaiseLaunchSelectedSimSetupEvent();
			Assert.Equal(3, heard.Count);
		}

		[Fact]
		public void EveryFlagAssignmentAnnouncesItsName()
		{
			var names = new List<string>();
			PropertyChangedEventHandler handler = (sender, e) => names.Add(e.PropertyName);
			StateManager.State.PropertyChanged += handler;
			StateManager.State.IsGameLaunching = true;
			// Assigning the value already held still raises PropertyChanged, so two identical
			// assignments record the name twice.
			StateManager.State.IsGameLaunching = true;
			StateManager.State.IsGameRunning = true;
			StateManager.State.PropertyChanged -= handler;

			Assert.Equal(new[] { "IsGameLaunching", "IsGameLaunching", "IsGameRunning" }, names);
			Assert.True(StateManager.State.IsGameLaunching && StateManager.State.IsGameRunning);
		}

		[Fact]
		public void ClearLaunchingObjectsEmptiesTheLaunchAndClearsBothFlags()
		{
			State state = StateManager.State;
			state.objLaunchingLocalGameDef = new LocalGameDefinition();
			state.objLaunchingSSB = new SimSetupButton();
			// Both flags are set before the handler is subscribed, so only ClearLaunchingObjects'
			// notices are recorded and each flag has a true value to clear.
			state.IsGameLaunching = true;
			state.IsGameRunning = true;
			var names = new List<string>();
			PropertyChangedEventHandler handler = (sender, e) => names.Add(e.PropertyName);
			state.PropertyChanged += handler;
			state.ClearLaunchingObjects();
			state.PropertyChanged -= handler;

			Assert.Null(state.objLaunchingGamePlugin);
			Assert.Null(state.objLaunchingLocalGameDef);
			Assert.Null(state.objLaunchingSSB);
			Assert.False(state.IsGameLaunching || state.IsGameRunning);
			// The launching flag is cleared and announced before the running flag.
			Assert.Equal(new[] { "IsGameLaunching", "IsGameRunning" }, names);
		}

		[Fact]
		public void MotionFlowPausesAndResumesTheGdsStream()
		{
			var gds = new Server();
			// The stop and start calls below set the pause flag on this server as well as State's
			// own copy, and both are checked.
			StateManager.State.SetGDS(gds);
			StateManager.State.StopGameDataMotionFlow();
			Assert.True(gds.IsMotionStreamPaused && StateManager.State.IsMotionStreamPaused);
			StateManager.State.StartGameDataMotionFlow();
			Assert.False(gds.IsMotionStreamPaused || StateManager.State.IsMotionStreamPaused);

			// SetGDS accepts a string at compile time but throws InvalidCastException at run time
			// when given a value that is not a Server.
			Assert.Throws<InvalidCastException>(() => StateManager.State.SetGDS("not a server"));
		}
	}
}
