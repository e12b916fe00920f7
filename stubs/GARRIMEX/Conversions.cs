// Stand-in for the host's library GARRIMEX.Conversions: the telemetry and motion objects that a plug-in
// fills, and the converter bases, with only the members that the project uses.
using System;

namespace GARRIMEX.Conversions
{
	public class TelemetryData
	{
		public bool IsEventDriven { get; set; }
		public DateTime Time { get; set; }
		public double Brake { get; set; }
		public int Gear { get; set; }
		public double RPM { get; set; }
		public double Throttle { get; set; }
		public double RawSpeed { get; set; }
		public double Steering { get; set; }
		public double Clutch { get; set; }
		public int Laps { get; set; }
		public double CurrentLapTime { get; set; }
		public double RawFrontLeftSpeed { get; set; }
		public double RawFrontRightSpeed { get; set; }
		public double RawRearLeftSpeed { get; set; }
		public double RawRearRightSpeed { get; set; }
		public double FrontLeftSuspensionPosition { get; set; }
		public double FrontRightSuspensionPosition { get; set; }
		public double RearLeftSuspensionPosition { get; set; }
		public double RearRightSuspensionPosition { get; set; }

		public virtual void Initialize() { }
		public virtual void GetNextSample() { }
		public virtual void UnInitialize() { }
	}

	public class MotionData
	{
		public bool IsEventDriven { get; set; }
		public DateTime Time { get; set; }
		public double VelocityX { get; set; }
		public double VelocityY { get; set; }
		public double VelocityZ { get; set; }
		public double RollVectorX { get; set; }
		public double RollVectorY { get; set; }
		public double RollVectorZ { get; set; }
		public double PitchVectorX { get; set; }
		public double PitchVectorY { get; set; }
		public double PitchVectorZ { get; set; }
		public double LateralGForce { get; set; }
		public double LongitudinalGForce { get; set; }

		public virtual void Initialize() { }
		public virtual void GetNextSample() { }
		public virtual void UnInitialize() { }
	}

	public abstract class TelemConverterBase { }

	public abstract class MotionConverterBase { }
}
