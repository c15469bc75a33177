// Stand-in for Microsoft.Xna.Framework.GamerServices, the Xbox sign-in, guide and marketplace
// service, which MonoGame does not have. One local profile is signed in on PlayerIndex.One under
// the OS user name: not signed in to LIVE, without online sessions, allowed to buy content. The
// game is unpaid: IsTrialMode is true unless a test's own call sets it, and the marketplace sells
// nothing.
using System;
using Microsoft.Xna.Framework;

namespace Microsoft.Xna.Framework.GamerServices
{
    /// <summary>
    /// The component a game registers for the gamer services; nothing here needs pumping.
    /// </summary>
    public class GamerServicesComponent : GameComponent
    {
        public GamerServicesComponent(Game game)
            : base(game)
        {
        }
    }

    public static class Guide
    {
        private static bool trialMode = true; // No licence was bought

        /// <summary>
        /// True while the game is unpaid or the trial is simulated. Only a test sets it.
        /// </summary>
        public static bool IsTrialMode
        {
            get { return trialMode || SimulateTrialMode; }
            set { trialMode = value; }
        }

        public static bool SimulateTrialMode { get; set; }

        /// <summary>
        /// No guide overlay is ever open.
        /// </summary>
        public static bool IsVisible
        {
            get { return false; }
        }

        /// <summary>
        /// There is no marketplace: it says so and returns, and the game stays unpaid.
        /// </summary>
        public static void ShowMarketplace(PlayerIndex player)
        {
            Console.WriteLine("Marketplace (stand-in) for player " + player + ": nothing can be bought here, the game stays in trial mode.");
        }
    }

    public class GamerPrivileges
    {
        public bool AllowOnlineSessions { get; internal set; }
        public bool AllowPurchaseContent { get; internal set; }
    }

    public abstract class Gamer
    {
        private static readonly SignedInGamerCollection signedInGamers = new SignedInGamerCollection();

        public string Gamertag { get; protected set; }

        public static SignedInGamerCollection SignedInGamers
        {
            get { return signedInGamers; }
        }
    }

    public class SignedInGamer : Gamer
    {
        private readonly GamerPrivileges privileges = new GamerPrivileges();

        /// <summary>
        /// A local profile: no guest, not on LIVE, no online sessions, may buy content.
        /// </summary>
        public SignedInGamer(string gamertag)
        {
            Gamertag = gamertag;
            privileges.AllowOnlineSessions = false;
            privileges.AllowPurchaseContent = true;
        }

        public bool IsGuest
        {
            get { return false; }
        }

        public bool IsSignedInToLive
        {
            get { return false; }
        }

        public GamerPrivileges Privileges
        {
            get { return privileges; }
        }
    }

    public class SignedInGamerCollection
    {
        private readonly SignedInGamer[] gamers = new SignedInGamer[4];

        public SignedInGamerCollection()
        {
            gamers[(int)PlayerIndex.One] = new SignedInGamer(Environment.UserName);
        }

        /// <summary>
        /// The gamer signed in on that controller, or null.
        /// </summary>
        public SignedInGamer this[PlayerIndex index]
        {
            get { return gamers[(int)index]; }
        }
    }
}
