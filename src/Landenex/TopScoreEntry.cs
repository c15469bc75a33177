using System;

namespace Landenex
{
    /// <summary>
    /// One row of a score table: who played, the time they survived (in centiseconds, so a
    /// higher score ranks higher) and whether it may be shared with other consoles.
    /// </summary>
    public class TopScoreEntry
    {
        protected String gamertag;
        protected long score;
        protected bool share;
        protected bool local; // Made on this machine, rather than read in from another console
        protected int rankAtLastPageFill;

        public TopScoreEntry(String gamertag, long score, bool share)
        {
            this.gamertag = gamertag;
            this.score = score;
            this.share = share;
            local = true;
            rankAtLastPageFill = 0;
        }

        public String Gamertag
        {
            get { return gamertag; }
        }

        public long Score
        {
            get { return score; }
        }

        public bool Share
        {
            get { return share; }
        }

        public bool Local
        {
            get { return local; }
            set { local = value; }
        }

        /// <summary>
        /// The 1-based rank the last page fill gave this entry, in the list that page was filled
        /// from.
        /// </summary>
        public int RankAtLastPageFill
        {
            get { return rankAtLastPageFill; }
            set { rankAtLastPageFill = value; }
        }
    }
}
