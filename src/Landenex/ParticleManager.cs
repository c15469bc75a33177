/*
 * Keeps particles in one singly linked list per layer: the array holds each layer's head, and each
 * particle's Next points onward. Adding appends at the tail and sets the particle's Layer.
 * Removing unlinks it and sets Layer to -1, which later removes treat as already gone. Update and
 * render walk one layer from head to tail, in the order the particles were added.
 */
using Microsoft.Xna.Framework;
using Microsoft.Xna.Framework.Graphics;

namespace Landenex
{
    //! Manage & draw particles
    public class ParticleManager
    {
        /// <summary>
        /// Head of each layer's list, indexed by layer number; null while that layer is empty.
        /// </summary>
        protected Particle[] particleList;
        protected int numLayers;

        /// <param name="layers">Number of layers to use. More layers will reduce texture context switches</param>
        public ParticleManager(int layers)
        {
            particleList = new Particle[layers];
            numLayers = layers;
        }

        
        public void RemoveParticle(Particle particle)
        {
            int layer = particle.Layer;
            if (layer < 0) return;
            // Setting -1 before unlinking makes a repeated remove of the same particle return at
            // once.
            particle.Layer = -1;

            if (particleList[layer] == particle)
            {
                particleList[layer] = particle.Next;
                particle.Next = null;
                return;
            }

            // Stops at the node before the particle; for A->B->C, removing B sets A.Next to C.
            for (Particle p = particleList[layer]; p.Next != null; p = p.Next)
            {
                if (p.Next == particle)
                {
                    p.Next = particle.Next;
                    particle.Next = null;
                    return;
                }
            }
        }

        public void RemoveAllParticles()
        {
            for (int layer = 0; layer < numLayers; layer++)
            {
                RemoveAllParticles(layer);
            }
        }

        public void RemoveAllParticles(int layer)
        {
            // Next is saved first because RemoveParticle clears p.Next.
            for (Particle p = particleList[layer], next; p != null; p = next)
            {
                next = p.Next;
                RemoveParticle(p);
            }
        }

        public void AddParticle(Particle particle, int layer)
        {
            // If empty list, just put it on top.
            if (particleList[layer] == null)
            {
                particleList[layer] = particle;
            }
            // Otherwise, run to end of layer and insert.
            else
            {
                Particle list = particleList[layer];
                // Appending walks the whole layer to find the tail.
                while (list.Next != null)
                {
                    list = list.Next;
                }
                list.Next = particle;
            }
            particle.Layer = layer;
        }

        public void UpdateAllParticles(float elapsed)
        {
            for (int layer = 0; layer < numLayers; layer++)
            {
                UpdateParticles(layer, elapsed);
            }
        }

        public void UpdateParticles(int layer, float elapsed)
        {
            // Next is read before Update, so the walk does not rely on p.Next after the call.
            for (Particle p = particleList[layer], next; p != null; p = next)
            {
                next = p.Next;
                p.Update(elapsed);
            }
        }

        public void RenderParticles(int layer, SpriteBatch batch)
        {
            for (Particle p = particleList[layer], next; p != null; p = next)
            {
                next = p.Next;
                p.Render(batch);
            }
        }
    }
}
