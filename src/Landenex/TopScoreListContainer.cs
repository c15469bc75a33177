using System;
using System.IO;
using System.Collections.Generic;
using Microsoft.Xna.Framework.Net;
using Microsoft.Xna.Framework.GamerServices;

namespace Landenex
{
    /// <summary>
    /// A set of score lists, each kept in rank order (the highest score first) and cut to a
    /// maximum number of entries. It is saved to and loaded from the highscore file, filled into
    /// pages for the Hiscores screen, and is the target the online sync swaps entries with.
    /// </summary>
    public class TopScoreListContainer : IOnlineSyncTarget
    {
        protected List<TopScoreEntry>[] lists;
        protected int maxEntries;

        // Where writeTransferRecord goes on from: the list and the entry in it
        protected int sendList;
        protected int sendIndex;

        public TopScoreListContainer(int numLists, int maxEntriesPerList)
        {
            maxEntries = maxEntriesPerList;
            lists = new List<TopScoreEntry>[numLists];
            for (int i = 0; i < numLists; ++i)
                lists[i] = new List<TopScoreEntry>();
        }

        /// <summary>
        /// Reads back what save wrote. A short or broken file throws.
        /// </summary>
        public TopScoreListContainer(BinaryReader reader)
        {
            int numLists = reader.ReadInt32();
            maxEntries = reader.ReadInt32();
            lists = new List<TopScoreEntry>[numLists];
            for (int i = 0; i < numLists; ++i)
            {
                int count = reader.ReadInt32();
                lists[i] = new List<TopScoreEntry>();
                for (int j = 0; j < count; ++j)
                {
                    TopScoreEntry entry = new TopScoreEntry(reader.ReadString(), reader.ReadInt64(), reader.ReadBoolean());
                    entry.Local = reader.ReadBoolean();
                    lists[i].Add(entry);
                }
            }
        }

        public void save(BinaryWriter writer)
        {
            writer.Write(lists.Length);
            writer.Write(maxEntries);
            foreach (List<TopScoreEntry> list in lists)
            {
                writer.Write(list.Count);
                foreach (TopScoreEntry entry in list)
                {
                    writer.Write(entry.Gamertag);
                    writer.Write(entry.Score);
                    writer.Write(entry.Share);
                    writer.Write(entry.Local);
                }
            }
        }

        /// <summary>
        /// Puts the entry in rank order, after any equal score already there, and drops whatever
        /// falls past the list's limit. Entries reach other consoles when the sync manager next
        /// sends this container, so the manager needs no word here.
        /// </summary>
        public void addEntry(int list, TopScoreEntry entry, OnlineDataSyncManager syncManager)
        {
            List<TopScoreEntry> l = lists[list];

            int i = 0;
            while (i < l.Count && l[i].Score >= entry.Score)
                ++i;
            l.Insert(i, entry);

            if (l.Count > maxEntries)
                l.RemoveRange(maxEntries, l.Count - maxEntries);
        }

        public int getFullListSize(int list)
        {
            return lists[list].Count;
        }

        public bool containsEntryForGamertag(int list, String gamertag)
        {
            return indexOfGamertag(lists[list], gamertag) >= 0;
        }

        /// <summary>
        /// Fills page number pageNumber (0 is the top page) of the list; slots past the end are
        /// null.
        /// </summary>
        public void fillPageFromFullList(int list, int pageNumber, TopScoreEntry[] page)
        {
            fillPage(lists[list], pageNumber, page);
        }

        /// <summary>
        /// Fills the page holding the gamer's best entry and returns its number (0 is the top
        /// page). Without such an entry the top page is filled.
        /// </summary>
        public int fillPageThatContainsGamertagFromFullList(int list, TopScoreEntry[] page, String gamertag)
        {
            return fillPageThatContains(lists[list], page, gamertag);
        }

        /// <summary>
        /// As above, over only the entries made on this machine; the ranks are those within them.
        /// </summary>
        public int fillPageThatContainsGamertagFromFilteredList(int list, TopScoreEntry[] page, SignedInGamer gamer)
        {
            List<TopScoreEntry> filtered = lists[list].FindAll(delegate(TopScoreEntry e) { return e.Local; });
            return fillPageThatContains(filtered, page, gamer.Gamertag);
        }

        protected static int indexOfGamertag(List<TopScoreEntry> l, String gamertag)
        {
            return l.FindIndex(delegate(TopScoreEntry e) { return e.Gamertag == gamertag; });
        }

        protected static int fillPageThatContains(List<TopScoreEntry> l, TopScoreEntry[] page, String gamertag)
        {
            int pageNumber = 0;
            int index = indexOfGamertag(l, gamertag);
            if (index >= 0)
                pageNumber = index / page.Length;

            fillPage(l, pageNumber, page);
            return pageNumber;
        }

        protected static void fillPage(List<TopScoreEntry> l, int pageNumber, TopScoreEntry[] page)
        {
            for (int i = 0; i < page.Length; ++i)
            {
                int index = pageNumber * page.Length + i;
                if (index < l.Count)
                {
                    page[i] = l[index];
                    page[i].RankAtLastPageFill = index + 1;
                }
                else
                {
                    page[i] = null;
                }
            }
        }

        #region IOnlineSyncTarget

        // Entries are merged as they arrive, so a sync needs no set-up or clear-up here
        public void startSynchronization()
        {
        }

        public void endSynchronization()
        {
        }

        // Start sending from the top of the first list again
        public void prepareForSending()
        {
            sendList = 0;
            sendIndex = 0;
        }

        /// <summary>
        /// Writes the next entry that may be shared: its list, gamertag and score. Returns false
        /// when none is left.
        /// </summary>
        public bool writeTransferRecord(PacketWriter writer)
        {
            for (; sendList < lists.Length; ++sendList, sendIndex = 0)
            {
                while (sendIndex < lists[sendList].Count)
                {
                    TopScoreEntry entry = lists[sendList][sendIndex++];
                    if (entry.Share)
                    {
                        writer.Write(sendList);
                        writer.Write(entry.Gamertag);
                        writer.Write(entry.Score);
                        return true;
                    }
                }
            }
            return false;
        }

        /// <summary>
        /// Reads one record writeTransferRecord wrote and merges it into its list. Returns false
        /// when the list already holds that entry, so nothing is doubled.
        /// </summary>
        public bool readTransferRecord(PacketReader reader)
        {
            int list = reader.ReadInt32();
            TopScoreEntry entry = new TopScoreEntry(reader.ReadString(), reader.ReadInt64(), true);
            entry.Local = false;

            if (lists[list].Exists(delegate(TopScoreEntry e) { return e.Gamertag == entry.Gamertag && e.Score == entry.Score; }))
                return false;

            addEntry(list, entry, null);
            return true;
        }

        #endregion
    }
}
