namespace Landenex
{
	/// <summary>
	/// These delegates are defined for special cases, when exit conditions need to be fired in the event of a gamestate going off the stack.
	/// </summary>
	public delegate void AfterStopDelegate();
}
