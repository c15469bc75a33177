namespace Landenex
{
    /// <summary>
    /// Anything that buttons and image players send their messages to: the screens and popups.
    /// </summary>
    public class Messenger
    {
        // A button of this type was clicked by clicker
        public virtual void ButtonClicked(int button, Messenger clicker)
        {
        }

        // A timing button was hit (or missed, with a score below zero)
        public virtual void TimingButtonClicked(TimingButton button, int type, Messenger owner, float score, float percFull, bool auto)
        {
        }
    }
}
