/*
 * Groups file paths by the time they were seen and keeps a sliding window of per-time counts, so
 * callers can ask how many paths arrived within the last inlimit seconds. obj_SecFItemsA holds the
 * groups in a SortedList keyed by DateTime, with each value an obj_SecFItems listing that time's
 * paths. Accumulator is bound to one such list through init. AddFitemList feeds the list.
 * updateInLimitSecFromSecFItemsA trims the queue of obj_CountInSec entries, copies in-window
 * counts from the list and drops groups that have aged out. obj_CountInSec_getTotalCountBySecLimit
 * sums the queue against a check time. A boolean flag guarded by one lock object keeps adds from
 * running while an update pass runs.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using System.Threading;

namespace Obsaza.Utility
{
    /// <summary>
    /// Keys are exact DateTime values, so two paths whose times differ by one millisecond land in
    /// separate groups. Any rounding to whole seconds has to happen before the call.
    /// </summary>
    class obj_SecFItemsA
    {
        /// <summary>
        /// SortedList keeps its keys in ascending order. The update pass relies on this when it
        /// walks from the last index down to reach the newest times first.
        /// </summary>
        public SortedList FItemList = new SortedList();
        public void _inter_AddFitemList(System.DateTime time, string Path)
        {
            try
            {
                // The non-generic SortedList indexer yields null for a missing key instead of
                // throwing, which sends a new time into the first branch. Exceptions from either
                // branch are swallowed, so a failed add is silently lost.
                obj_SecFItems tmpTFileItem = (obj_SecFItems)FItemList[time];
                if (tmpTFileItem == null)
                {
                    tmpTFileItem = new obj_SecFItems();
                    tmpTFileItem.Time = time;
                    tmpTFileItem.Files.Add(Path);
                    FItemList.Add(time, tmpTFileItem);
                }
                else
                {
                    tmpTFileItem.Files.Add(Path);
                    FItemList[time] = tmpTFileItem;
                }
            }
            catch { }
        }

        /// <summary>
        /// Returns how many paths were recorded at exactly this time, or 0 when the time is absent
        /// or the lookup throws.
        /// </summary>
        public int GetCountInTime(System.DateTime time)
        {
            try
            {
                obj_SecFItems tmpTFileItem = null;
                tmpTFileItem = (obj_SecFItems)FItemList[time];

                if (tmpTFileItem != null)
                {
                    return tmpTFileItem.FItemCount;
                }
            }
            catch { }

            return 0;
        }
    }

    class obj_SecFItems
    {
        private System.DateTime time;
        public System.DateTime Time
        {
            get { return time; }
            set { time = value; }
        }
        public ArrayList Files = new ArrayList();

        public int FItemCount
        {
            get
            {
                return Files.Count;
            }
        }
    }

    class obj_CountInSec
    {
        private System.DateTime time;
        public System.DateTime Time
        {
            get { return time; }
            set { time = value; }
        }
        private Int32 count;
        public Int32 Count
        {
            get { return count; }
            set { count = value; }
        }
    }

    class Accumulator
    {
        /// <summary>
        /// Holds obj_CountInSec entries in insertion order; trimming only ever removes entries from
        /// its head.
        /// </summary>
        private Queue window = new Queue();
        /// <summary>
        /// Window width in seconds, compared against TimeSpan.TotalSeconds, so fractional ages
        /// count: an age of 10.5 seconds is outside a limit of 10.
        /// </summary>
        private int inlimit;
        private obj_SecFItemsA inosfiA;

        public int Limit
        {
            get { return inlimit; }
            set { inlimit = value; }
        }

        /// <summary>
        /// Only the first call, made while no list is bound, binds osfiA and clears the window.
        /// Later calls change the limit but keep the bound list and the window. AddFitemList
        /// dereferences the bound list, so init must run before it.
        /// </summary>
        public void init(int limit,ref obj_SecFItemsA osfiA)
        {
            inlimit = limit;
            if (inosfiA == null)
            {
                inosfiA = osfiA;
                window.Clear();
            }

        }
	    private void update(Object value) 
        {		
		    window.Enqueue(value);
	    }
        /// <summary>
        /// Polls every 50 ms while an update pass holds the flag. It then adds under the same lock
        /// that guards the flag, so a pass cannot start halfway through an add.
        /// </summary>
        public void AddFitemList(System.DateTime time, string Path)
        {
            while (true)
            {
                lock (updateInLimitSecFromSecFItemsA_Sync)
                {
                    if (!updateInLimitSecFromSecFItemsA_Lock)
                    {
                        inosfiA._inter_AddFitemList(time, Path);
                        return;
                    }
                }
                Thread.Sleep(50);
            }
        }
        private readonly object updateInLimitSecFromSecFItemsA_Sync = new object();
        private bool updateInLimitSecFromSecFItemsA_Lock;
        public void updateInLimitSecFromSecFItemsA(System.DateTime Time)
        {
            // The flag is set inside the lock, but the pass itself runs outside it. A second
            // caller that finds the flag already set returns at once and does no work.
            lock (updateInLimitSecFromSecFItemsA_Sync)
            {
                if (updateInLimitSecFromSecFItemsA_Lock) { return; };
                updateInLimitSecFromSecFItemsA_Lock = true;
            }
            try
            {
                obj_CountInSec tmpCountInSec = null;
                if (window.Count > 0)
                {
                    tmpCountInSec = (obj_CountInSec)window.Peek();
                }
                if (tmpCountInSec != null)
                {
                    // Drops head entries older than inlimit seconds and stops at the first one
                    // still inside. Example with inlimit 10 and Time 12:00:30: a head at 12:00:15
                    // (age 15) is removed, then a head at 12:00:22 (age 8) stops the loop.
                    while (new TimeSpan(Time.Ticks - tmpCountInSec.Time.Ticks).TotalSeconds > inlimit)
                    {
                        window.Dequeue();

                        tmpCountInSec = null;
                        if (window.Count > 0)
                        {
                            tmpCountInSec = (obj_CountInSec)window.Peek();
                        }
                        if (tmpCountInSec == null)
                        {
                            break;
                        }
                    }
                }

                // Walking from the last index down means Remove on the current entry shifts only
                // indexes that were already visited.
                for (int i = inosfiA.FItemList.Count - 1; i >= 0; i--)
                {
                    obj_SecFItems tmpSecItems = (obj_SecFItems)inosfiA.FItemList.GetByIndex(i);

                    // A group time later than Time gives a negative age and so counts as inside
                    // the window.
                    if (new TimeSpan(Time.Ticks - tmpSecItems.Time.Ticks).TotalSeconds <= inlimit)
                    {
                        bool isbad = false;
                        // A second enters the window only once. Later files added for the same
                        // time update its count there.
                        foreach (obj_CountInSec window_item in window)
                        {
                            if (tmpSecItems.Time == window_item.Time)
                            {
                                window_item.Count = tmpSecItems.FItemCount;
                                isbad = true;
                                break;
                            }
                        }
                        if (!isbad)
                        {
                            //嘗試將 Time 前 Fitemllist 數量進入 window
                            obj_CountInSec ts233 = new obj_CountInSec();
                            ts233.Time = tmpSecItems.Time;
                            ts233.Count = tmpSecItems.FItemCount;
                            update(ts233);
                        }
                    }
                    else
                    {
                        // Groups older than the window leave the list for good, so GetCountInTime
                        // returns 0 for them afterwards.
                        inosfiA.FItemList.Remove(tmpSecItems.Time);
                    }
                }

            }
            catch { }

            // Every exception is caught above, so this line always runs and waiting AddFitemList
            // calls can proceed.
            updateInLimitSecFromSecFItemsA_Lock = false;
        }

        /// <summary>
        /// Sums the window entries whose age at checkTime is within inlimit. Example with inlimit
        /// 10 and checkTime 12:00:30: an entry at 12:00:25 with 3 and one at 12:00:18 with 2 give a
        /// total of 3.
        /// </summary>
        public Int32 obj_CountInSec_getTotalCountBySecLimit(System.DateTime checkTime)
        {
            if (window.Count == 0) { return 0; }
            Int32 Total = 0;
            foreach (obj_CountInSec ssss in window)
	        {
                if (new TimeSpan(checkTime.Ticks - ssss.Time.Ticks).TotalSeconds <= inlimit)
                {
                    Total += ssss.Count;
                }
	        }
            return Total;
        }
        private int int_getTotalCount()
        {
            if (window.Count == 0) { return 0; }
            int Total = 0;
            
            foreach (int ssss in window)
            {
                Total += ssss;
            }
            return Total;
        }
    }
}
