using Microsoft.Xna.Framework.Input;
using Microsoft.Xna.Framework;

namespace Landenex
{
	/// <summary>
	///  Inputs to poll from the gamepad forme input manager
	/// </summary>
	public enum GamePadKeys
	{
		Start,
		Back,
		A,
		B,
		X,
		Y,
		Up,
		Down,
		Left,
		Right,
		LeftTrigger,
		RightTrigger,
		LeftShoulder,
		RightShoulder,
		/// <summary>
		/// Each thumbstick axis has separate Min and Max entries, so each direction is polled as
		/// its own input.
		/// </summary>
		ThumbstickLeftXMin,
		ThumbstickLeftXMax,
		ThumbstickLeftYMin,
		ThumbstickLeftYMax,
		ThumbstickRightXMin,
		ThumbstickRightXMax,
		ThumbstickRightYMin,
		ThumbstickRightYMax,
	}	
}
