using Microsoft.Xna.Framework;
using Microsoft.Xna.Framework.Graphics;

namespace Landenex
{
    /// <summary>
    /// One image in a ParticleManager layer list. It moves in a straight line from its start to
    /// its end point over its lifetime while its size goes from startSize to endSize, fades out,
    /// and takes itself out of LandenexGame.ParticleManager when its time is up. A size is half
    /// the drawn width, as BUTTON_SIZE is for the buttons.
    /// </summary>
    public class Particle
    {
        private Vector2 startPosition;
        private Vector2 endPosition;
        private float lifeTime;
        private float age;
        private Texture2D image;
        private float startSize;
        private float endSize;
        private Color tint;
        private int layer;
        private Particle next;

        /// <summary>
        /// The layer list this particle is in, or -1 when it is in none.
        /// </summary>
        public int Layer
        {
            get { return layer; }
            set { layer = value; }
        }

        public Particle Next
        {
            get { return next; }
            set { next = value; }
        }

        public Color Tint
        {
            get { return tint; }
            set { tint = value; }
        }

        public Particle(Vector2 position, Vector2 endPosition, float lifeTime, Texture2D image, float startSize, float endSize)
        {
            this.startPosition = position;
            this.endPosition = endPosition;
            this.lifeTime = lifeTime;
            this.image = image;
            this.startSize = startSize;
            this.endSize = endSize;
            age = 0f;
            tint = Color.White;
            layer = -1;
            next = null;
        }

        // How far through its life the particle is, from 0 to 1
        private float Progress
        {
            get
            {
                if (lifeTime <= 0f) return 1f;
                float progress = age / lifeTime;
                if (progress > 1f) progress = 1f;
                return progress;
            }
        }

        public void Update(float elapsed)
        {
            age += elapsed;
            if (age >= lifeTime)
            {
                LandenexGame.ParticleManager.RemoveParticle(this);
            }
        }

        public void Render(SpriteBatch batch)
        {
            float progress = Progress;
            Vector2 pos = Vector2.Lerp(startPosition, endPosition, progress);
            float size = MathHelper.Lerp(startSize, endSize, progress);
            Rectangle dest = new Rectangle((int)(pos.X - size), (int)(pos.Y - size), (int)(size * 2f), (int)(size * 2f));

            // Fades out over its life; the tint's own alpha is the starting alpha.
            byte alpha = (byte)(tint.A * (1f - progress));
            batch.Draw(image, dest, new Color(tint.R, tint.G, tint.B, alpha));
        }
    }
}
