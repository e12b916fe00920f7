using System;
using System.ComponentModel;
using System.Runtime.CompilerServices;

namespace SXState
{
	/// <summary>
	/// Shared launch and run state; property changes to the two flags are announced to bound
	/// listeners.
	/// </summary>
	public class State : INotifyPropertyChanged
	{
		
		private PropertyChangedEventHandler PropertyChangedEvent;
		public event PropertyChangedEventHandler PropertyChanged
		{
			[MethodImpl(MethodImplOptions.Synchronized)]
			add
			{
				this.PropertyChangedEvent += value;
			}
			[MethodImpl(MethodImplOptions.Synchronized)]
			remove
			{
				this.PropertyChangedEvent -= value;
			}
		}
		
		private void NotifyPropertyChanged(string info)
		{
			// Local copy guards against the last handler unsubscribing between the null test and
			// the call.
			PropertyChangedEventHandler handler = this.PropertyChangedEvent;
			if (handler != null)
			{
				handler(this, new PropertyChangedEventArgs(info));
			}
		}
		
		private GARRIMEX.SimSetupButtons.SimSetupButton _objLaunchingSSB;
		public virtual GARRIMEX.SimSetupButtons.SimSetupButton objLaunchingSSB
		{
			get
			{
				return this._objLaunchingSSB;
			}
			[MethodImpl(MethodImplOptions.Synchronized)]
			set
			{
				this._objLaunchingSSB = value;
			}
		}
		
		private GARRIMEX.GamePluginInterface.LocalGameDefinition _objLaunchingLocalGameDef;
		public virtual GARRIMEX.GamePluginInterface.LocalGameDefinition objLaunchingLocalGameDef
		{
			get
			{
				return this._objLaunchingLocalGameDef;
			}
			[MethodImpl(MethodImplOptions.Synchronized)]
			set
			{
				this._objLaunchingLocalGameDef = value;
			}
		}
		
		private GARRIMEX.GamePluginInterface.IGameInfoPlugin __objLaunchingGamePlugin;
		private GARRIMEX.GamePluginInterface.IGameInfoPlugin _objLaunchingGamePlugin
		{
			get
			{
				return this.__objLaunchingGamePlugin;
			}
			[MethodImpl(MethodImplOptions.Synchronized)]
			set
			{
				this.__objLaunchingGamePlugin = value;
			}
		}
		
		//Instance of the GDS class in the UMI which captures telemetry from running games.
		private GARRIMEX.GameDataServer.Server _GDS;
		
		//Handle to the game window, if there is one
		public IntPtr hwndWindowHandleOfRunningGame = IntPtr.Zero;
		
		//Process ID of running game (if there is one)
		public int intProcessIDOfRunningGame = 0;
		
		//True from the time the user presses the launch button up to the point when a new motion stream is received from the UMI
		//The motion platform will not be brought out of ground mode until this flag is cleared
		private bool _IsGameLaunching;
		
		//True when we're receiving motion frames from the UMI's GDS
		private bool _IsGameRunning;
		
		public State()
		{
			
			//Set initial state
			this._IsGameLaunching = false;
			this._IsGameRunning = false;
			
		}
		
		
		
		//GamePluginLoader passes the GDS object in here so the State class can do what
		//is needed to keep the flow of telemetry moving.
		public void SetGDS(object InboundGDS)
		{
			// The cast throws InvalidCastException if InboundGDS isn't a Server; a null passes
			// through and stored as null.
			this.GDS = (GARRIMEX.GameDataServer.Server)InboundGDS;
		}
		
		private GARRIMEX.GameDataServer.Server GDS
		{
			get
			{
				return _GDS;
			}
			set
			{
				_GDS = value;
			}
		}
		
		/// <summary>
		/// Requires SetGDS first; until then GDS is null and these motion-flow members throw
		/// NullReferenceException.
		/// </summary>
		public void StartGameDataMotionFlow()
		{
			
			this.GDS.IsMotionStreamPaused = false;
			
		}
		
		
		public void StopGameDataMotionFlow()
		{
			this.GDS.IsMotionStreamPaused = true;
		}
		
		public bool IsMotionStreamPaused
		{
			get
			{
				return GDS.IsMotionStreamPaused;
			}
		}
		
		public GARRIMEX.GamePluginInterface.IGameInfoPlugin objLaunchingGamePlugin
		{
			get
			{
				return this._objLaunchingGamePlugin;
			}
			set
			{
				this._objLaunchingGamePlugin = value;
			}
		}
		
		public bool IsGameLaunching
		{
			get
			{
				return _IsGameLaunching;
			}
			set
			{
				// Raises a change notice on every assignment, even when the value is unchanged.
				this._IsGameLaunching = value;
				this.NotifyPropertyChanged("IsGameLaunching");
			}
		}
		
		public bool IsGameRunning
		{
			get
			{
				return _IsGameRunning;
			}
			set
			{
				this._IsGameRunning = value;
				this.NotifyPropertyChanged("IsGameRunning");
			}
		}
		
		/// <summary>
		/// Resets everything tied to one launch. Both flags go false through their setters, so
		/// listeners get two change notices. The window handle, process ID and GDS pause state are
		/// left as they were.
		/// </summary>
		public void ClearLaunchingObjects()
		{
			this.objLaunchingGamePlugin = null;
			this.objLaunchingLocalGameDef = null;
			this.objLaunchingSSB = null;
			
			this.IsGameLaunching = false;
			this.IsGameRunning = false;
			
		}
		
	}
}
