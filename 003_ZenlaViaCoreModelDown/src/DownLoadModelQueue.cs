/*
 * Tracks two separate sets of string ids, cloud and bdip, through one lazily created shared
 * instance. Each set is a dictionary whose keys are the ids and whose values stay null. Add skips
 * ids already present, Remove skips absent ids, and Clear drops the whole dictionary.
 */
using System.Collections.Generic;

namespace ZenlaVia.Core.Model.Down
{
    public class DownLoadModelQueue
    {
        private static DownLoadModelQueue instance = null;
        /// <summary>
        /// The first get builds the instance. Setting it to null makes the next get build a fresh,
        /// empty one.
        /// </summary>
        public static DownLoadModelQueue Instance
        {
            get
            {
                if (instance == null) instance = new DownLoadModelQueue();
                return instance;
            }
            set
            {
                instance = value;
            }
        }
        private Dictionary<string, long?> cloudQueue = null;
        private Dictionary<string, long?> bdipQueue = null;

        /// <summary>
        /// Assigning null is allowed, but the next read replaces it with a new empty dictionary, so
        /// callers never get null.
        /// </summary>
        public Dictionary<string, long?> CloudQueue
        {
            get
            {
                if (cloudQueue == null)
                {
                    cloudQueue = new Dictionary<string, long?>();
                }
                return cloudQueue;
            }
            set
            {
                cloudQueue = value;
            }
        }
        public Dictionary<string, long?> BdipQueue
        {
            get
            {
                if (bdipQueue == null)
                {
                    bdipQueue = new Dictionary<string, long?>();
                }
                return bdipQueue;
            }
            set
            {
                bdipQueue = value;
            }
        }
        /// <summary>
        /// Nulling the field empties the queue. The next CloudQueue access starts from an empty
        /// dictionary.
        /// </summary>
        public void ClearCloudQueue(string id)
        {
            CloudQueue = null;
        }
        public void AddCloudQueue(string id)
        {
            // The check keeps Dictionary.Add from throwing on a duplicate id.
            if (!CloudQueue.ContainsKey(id))
            {
                CloudQueue.Add(id, null);
            }
        }
        public void RemoveCloudQueue(string id)
        {
            if (CloudQueue.ContainsKey(id))
            {
                CloudQueue.Remove(id);
            }
        }
        /// <summary>
        /// Works like ClearCloudQueue, but for the bdip set.
        /// </summary>
        public void ClearBdipQueue(string id)
        {
            BdipQueue = null;
        }
        public void AddBdipQueue(string id)
        {
            if (!BdipQueue.ContainsKey(id))
            {
                BdipQueue.Add(id, null);
            }
        }
        public void RemoveBdipQueue(string id)
        {
            if (BdipQueue.ContainsKey(id))
            {
                BdipQueue.Remove(id);
            }
        }
    }
}
