namespace Landenex
{
    /// <summary>
    /// The back buffer size LandenexGame asks for.
    /// </summary>
    public static class ScreenSize
    {
        public const int ScreenWidth = 1280;
        public const int ScreenHeight = 720;
    }
}
