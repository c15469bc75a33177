using System;

namespace Landenex
{
    static class Program
    {
        /// <summary>
        /// The main entry point for the application.
        /// </summary>
        static void Main(string[] args)
        {
            //If the error handler is switched off, just run the game normally
            if (LandenexGame.EXCEPTION_HANDLER_OFF)
            {
                using (LandenexGame game = new LandenexGame())
                {
                    LandenexGame.TheGame = game;
                    game.Run();
                }
            }
            else
            {
                try
                {
                    using (LandenexGame game = new LandenexGame())
                    {
                        LandenexGame.TheGame = game;
                        game.Run();
                    }
                }
                catch (Exception e)
                {
                    using (CrashDebugGame crash = new CrashDebugGame(e))
                        crash.Run();
                }
            }
        }
    }
}
