using Microsoft.Xna.Framework.GamerServices;

namespace Landenex
{
    /// <summary>
    /// Questions about the player in control (LandenexGame.ControllerIdx).
    /// </summary>
    public static class PlayerIndexExtensions
    {
        // A storage device is selected and connected, and the player is a signed-in gamer, not a guest
        public static bool CanSaveOrLoadGame()
        {
            if (LandenexGame.StorageDevice == null || !LandenexGame.StorageDevice.IsConnected)
                return false;

            SignedInGamer gamer = Gamer.SignedInGamers[LandenexGame.ControllerIdx];
            return gamer != null && !gamer.IsGuest;
        }

        // The player is a gamer who may buy content
        public static bool ShowBuy()
        {
            SignedInGamer gamer = Gamer.SignedInGamers[LandenexGame.ControllerIdx];
            return gamer != null && gamer.Privileges.AllowPurchaseContent;
        }
    }
}
