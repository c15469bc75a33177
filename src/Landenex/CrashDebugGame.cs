using System;
using System.Collections.Generic;
using System.Reflection;
using Microsoft.Xna.Framework;
using Microsoft.Xna.Framework.Graphics;
using Microsoft.Xna.Framework.Input;

namespace Landenex
{
    /// <summary>
    /// The game Program runs when LandenexGame throws: it shows the exception until Back or Escape
    /// is pressed. The text also goes to the error output.
    /// </summary>
    public class CrashDebugGame : Game
    {
        private Exception exception;
        private GraphicsDeviceManager graphics;
        private SpriteBatch batch;
        private SpriteFont font;

        public CrashDebugGame(Exception e)
        {
            exception = e;
            graphics = new GraphicsDeviceManager(this);
            graphics.PreferredBackBufferWidth = ScreenSize.ScreenWidth;
            graphics.PreferredBackBufferHeight = ScreenSize.ScreenHeight;
            Content.RootDirectory = "Content";

            Console.Error.WriteLine("Landenex crashed:");
            Console.Error.WriteLine(exception);

            ForgetContextsOfGameThatThrew();
        }

        // MonoGame (DesktopGL) leaves the GL context of a disposed game in a list that the next
        // game's loop deletes; by then the display it was made on is closed, and deleting it
        // crashes the process. The context went with that display, so the list is emptied.
        private static void ForgetContextsOfGameThatThrew()
        {
            FieldInfo field = typeof(GraphicsDevice).GetField("_disposeContexts", BindingFlags.Static | BindingFlags.NonPublic);
            List<IntPtr> contexts = field == null ? null : field.GetValue(null) as List<IntPtr>;
            if (contexts != null)
                lock (contexts)
                    contexts.Clear();
        }

        protected override void LoadContent()
        {
            batch = new SpriteBatch(GraphicsDevice);
            font = Content.Load<SpriteFont>("Fonts/mainFont");
        }

        protected override void Update(GameTime gameTime)
        {
            if (GamePad.GetState(PlayerIndex.One).Buttons.Back == ButtonState.Pressed
                || Keyboard.GetState().IsKeyDown(Keys.Escape))
                Exit();

            base.Update(gameTime);
        }

        protected override void Draw(GameTime gameTime)
        {
            GraphicsDevice.Clear(Color.Black);

            batch.Begin();
            batch.DrawString(font, "**** CRASH LOG (Back or Escape to quit) ****", new Vector2(50, 40), Color.White);
            batch.DrawString(font, exception.GetType().Name + ": " + exception.Message, new Vector2(50, 80), Color.White, 0, Vector2.Zero, 0.6f, SpriteEffects.None, 0);
            batch.DrawString(font, exception.StackTrace ?? "", new Vector2(50, 120), Color.White, 0, Vector2.Zero, 0.6f, SpriteEffects.None, 0);
            batch.End();

            base.Draw(gameTime);
        }
    }
}
