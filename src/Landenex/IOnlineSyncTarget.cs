using Microsoft.Xna.Framework;
using Microsoft.Xna.Framework.Graphics;
using Microsoft.Xna.Framework.Input;
using Microsoft.Xna.Framework.Net;
using Microsoft.Xna.Framework.GamerServices;

namespace Landenex
{
    /// <summary>
    /// Required Interface that allows the OnlineSync system to communicate with a target object, either a GameState or a GameObject.
    /// </summary>
    public interface IOnlineSyncTarget
    {
        void startSynchronization();

        void endSynchronization();

        void prepareForSending();

        bool writeTransferRecord(PacketWriter writer);

        /// <summary>
        /// Must read fields in the same order writeTransferRecord wrote them, since the packet
        /// carries no field names.
        /// </summary>
        bool readTransferRecord(PacketReader reader);
    }
  
    
}
