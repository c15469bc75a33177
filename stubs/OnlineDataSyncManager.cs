// Stand-in for the online score sync: the game component that swapped high score tables with
// other consoles over Xbox LIVE while a signed-in gamer played. LIVE can't be had here, so no
// other console is ever found and no entry is sent or received. It keeps the calls LandenexGame
// makes: start tells the target a sync has started, stop tells it the sync has ended and then
// runs the callback it is given.
using Microsoft.Xna.Framework;
using Microsoft.Xna.Framework.GamerServices;

namespace Landenex
{
    public class OnlineDataSyncManager : GameComponent
    {
        private IOnlineSyncTarget target;

        /// <param name="id">Names the tables to sync with on other consoles; unused, as none is found</param>
        public OnlineDataSyncManager(int id, Game game)
            : base(game)
        {
            target = null;
        }

        public void start(SignedInGamer gamer, IOnlineSyncTarget syncTarget)
        {
            if (target != null)
                target.endSynchronization();

            target = syncTarget;
            if (target != null)
                target.startSynchronization();
        }

        /// <param name="afterStop">Run once the sync has stopped (may be null)</param>
        /// <param name="bExitGame">The game exits after this; with no transfer in flight it changes nothing</param>
        public void stop(AfterStopDelegate afterStop, bool bExitGame)
        {
            if (target != null)
                target.endSynchronization();
            target = null;

            if (afterStop != null)
                afterStop();
        }
    }
}
