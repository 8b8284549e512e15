/*
 * Holds NE107 sizes, data-model table names and fixed simulation values used by the NE107Info
 * types.
 */
using System;

namespace NE107Info
{
    public class Constants
    {
        public const int COUNT_GROUP = 32;
        /// <summary>
        /// This sizes each EventGroup's event array, so event IDs 0 to 31 are valid.
        /// </summary>
        public const int COUNT_EVENT = 32;
        public const int MAX_CATEGORY_BITPOS = 8;

        public const string DATAMODEL_GROUPTABLE_NAME = "NE107_EVENT_GROUPS";
        public const string DATAMODEL_CATEGORYTABLE_NAME = "NE107_CATEGORIES";

        public static readonly ulong[] SIM_STATUS_GROUP_INDICES = { 18 };
        public static readonly ulong[] SIM_STATUS_EVENT_INDICES = { 31 };
        public const Boolean SIM_STATUS = false;
    }
}
