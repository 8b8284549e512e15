using System;
using System.Collections;
using System.Windows.Forms;
using System.IO;
using System.Drawing;
using System.Runtime.Serialization.Formatters.Binary;
using System.Reflection;
using IXRIRIO.TurboDataSet;
using Methods;
using Language;

namespace NE107Info
{
    /// <summary>
    /// Represents a complete set of categories and event groups that belongs to the DTMDataModel.xml. 
    /// </summary>
    [Serializable]
    public class InformationSet
    {
        /// <summary>
        /// Deep-copies the InformationSet object by serializing it into a stream in memory and deserializing it again.
        /// </summary>
        public InformationSet DeepClone()
        {
            try
            {
                using (MemoryStream ms = new MemoryStream())
                {
                    BinaryFormatter bf = new BinaryFormatter();
                    bf.Serialize(ms, this);
                    ms.Position = 0;
                    InformationSet returnValue = (InformationSet)(bf.Deserialize(ms));
                    return returnValue;
                }
            }
            catch (Exception exc)
            {
                CNE107Methods.ShowExceptionMessage(exc, System.Reflection.MethodBase.GetCurrentMethod());
                return null;
            }
        }



        #region private Members
        private ArrayList m_categories;
        private EventGroup[] m_eventGroups;
        #endregion // private Members

        /// <summary>
        /// Nested helper class for sorting, to achieve reverse comparison 
        /// </summary>
        private class reverseIntComparer : IComparer
        {
            #region IComparer Members

            public int Compare(object x, object y)
            {
                int a_arg1 = (int)x;
                int a_arg2 = (int)y;
               

                if (a_arg1 > a_arg2)
                {
                    return -1;
                }
                else if (a_arg1 < a_arg2)
                {
                    return 1;
                }
                else
                {
                    return 0;
                }
            }
            #endregion
        }

        /// <summary>
        /// Nested helper class for sorting, to compare EventGroup objects 
        /// </summary>
        private class GroupPriorityComparer_Obj : IComparer
        {
            protected InformationSet m_statusInfo;
            public GroupPriorityComparer_Obj(InformationSet a_statusInfo)
            {
                m_statusInfo = a_statusInfo;
            }

            #region IComparer Members
            public virtual int Compare(object x, object y)
            {
                EventGroup a_arg1 = (EventGroup)x;
                EventGroup a_arg2 = (EventGroup)y;

                if (a_arg1 == null)
                {
                    if (a_arg2 == null)                    
                        return 0;                    
                    else
                        return 1;
                }
                else if (a_arg2 == null)
                {
                    return -1;
                }
                else
                {
                    Category a_category1 = m_statusInfo.GetHighestPriorityCategory(a_arg1.ID);
                    Category a_category2 = m_statusInfo.GetHighestPriorityCategory(a_arg2.ID);
                    if (a_category1 == null && a_category2 != null)
                    {
                        return 1;
                    }
                    else if (a_category1 != null && a_category2 == null)
                    {
                        return -1;
                    }
                    else if (a_category1 != null && a_category1.ID < a_category2.ID)
                    {
                        return 1;
                    }
                    else if (a_category1 != null && a_category1.ID > a_category2.ID)
                    {
                        return -1;
                    }
                    else if (a_arg1.ID < a_arg2.ID)
                    {
                        return 1;
                    }
                    else if (a_arg1.ID > a_arg2.ID)
                    {
                        return -1;
                    }
                    else
                    {
                        return 0;
                    }
                }
            }
            #endregion
        }

        /// <summary>
        /// Nested helper class for sorting, to compare EventGroup indices 
        /// </summary>
        private class GroupPriorityComparer_Idx : GroupPriorityComparer_Obj
        {
            public GroupPriorityComparer_Idx(InformationSet a_statusInfo) : base(a_statusInfo)
            {
            }
            #region IComparer Members
            public override int Compare(object x, object y)
            {
                ulong a_ID_x = (ulong)x;
                ulong a_ID_y = (ulong)y;

                EventGroup a_group_x = m_statusInfo.GetEventGroup(a_ID_x);
                EventGroup a_group_y = m_statusInfo.GetEventGroup(a_ID_y);

                return base.Compare(a_group_x, a_group_y);
            }
            #endregion
        }

        

        /// <summary>
        /// Constructor only invokes the initializing of the main arrays
        /// </summary>
        public InformationSet()
        {            
            m_categories = new ArrayList();
            m_eventGroups = new EventGroup[32];

        }

        /// <summary>
        /// Loads the categories from the datamodel and initializes the category array
        /// </summary>
        /// <param name="a_appPath">The application path that contains the datamodel folder</param>
        /// <returns>Returns true on success</returns>
        public bool LoadCategories(string a_appPath)
        {
            string datamodelFileName = Path.Combine(a_appPath, "XMLData");
            datamodelFileName = Path.Combine(datamodelFileName, "DTMDataModel.xml");
            
            CTurboDataSet a_dataset = new CTurboDataSet();
            CTurboDataTable a_table = new CTurboDataTable();

            a_dataset.readXml(datamodelFileName);

            a_table = a_dataset.getTable("NE107_CATEGORIES");

            int n_categories = a_table.getRowCount();

            for (int i = 0; i < n_categories; i++)
            {
                ulong category_id;
                ulong maskvalue;
                string name, description, lettersymbol, iconname, symbolname;

                category_id = Convert.ToUInt64(a_table.getItem("ID", i));

                string a_strvalue = a_table.getItem("MaskBit", i); ;
                maskvalue = a_strvalue.Length > 0 ? Convert.ToUInt64(a_strvalue) : 0;

                name = a_table.getItem("Name", i);

                description = a_table.getItem("Description", i);

                lettersymbol = a_table.getItem("LetterSymbol", i);

                iconname = a_table.getItem("IconFile", i);      

                symbolname = a_table.getItem("SymbolFile", i);
                
                if (name == "")
                {
                    continue;
                }

                Category a_category = new Category(lettersymbol, name, description, iconname, symbolname, maskvalue, category_id);

                m_categories.Add(a_category);
            }

            return true;
        }

        /// <summary>
        /// Loads the event group definitions from the datamodel and initializes the event group array
        /// </summary>
        /// <param name="a_appPath">The application path that contains the datamodel folder</param>
        /// <returns>Returns true on success</returns>
        public bool LoadGroupsAndEvents(string a_appPath)
        {
            string datamodelFileName = Path.Combine(a_appPath, "XMLData");
            datamodelFileName = Path.Combine(datamodelFileName, "DTMDataModel.xml");

            CTurboDataSet a_dataset = new CTurboDataSet();

            a_dataset.readXml(datamodelFileName);
            
            CTurboDataTable a_table = a_dataset.getTable("NE107_EVENT_GROUPS");
            if (a_table == null)
            {
                throw new Exception("Table " + "NE107_EVENT_GROUPS".ToString() + " is not present.");
            }

            int n_groups = a_table.getRowCount();            

            if (n_groups != 32)
            {
                throw new Exception("Event group count in data model table " + "NE107_EVENT_GROUPS".ToString() + " is " + n_groups.ToString() + ", but should be " + 32.ToString() + ".");
            }

            for (int i = 0; i < n_groups; i++)
            {
                ulong group_id;
                string tablename;

                group_id = Convert.ToUInt64(a_table.getItem("ID", i));

                tablename = a_table.getItem("TableDetails", i); 
                 
                string groupName = a_table.getItem("Name", i); ;

                if (groupName != "")
                {
                    string groupDescription = a_table.getItem("Description", i); 

                    string groupAdvice = a_table.getItem("MeasuresToSolve", i);

                    string a_strvalue;
                    a_strvalue = a_table.getItem("CategoryMapping", i);
                    ulong groupCategory = a_strvalue.Length > 0 ? Convert.ToUInt64(a_strvalue) : 0;

                    string a_fixstr = a_table.getItem("MappingConstant", i);
                    bool fixValue = (a_fixstr.ToLower() == "true");

                    m_eventGroups[i] = new EventGroup(groupName, groupDescription, groupAdvice, group_id, tablename);
                    m_eventGroups[i].mappingFixed = fixValue;
                    m_eventGroups[i].categoryMask = groupCategory;
                    CTurboDataTable a_eventTable = a_dataset.getTable(tablename);
                    if (a_eventTable == null)
                    {
                        throw new Exception("Table " + tablename.ToString() + " is not present.");
                    }
                    int n_events = a_eventTable.getRowCount();
                    if (n_events != 32)
                    {
                        throw new Exception("Event count in datamodel table " + tablename.ToString() + " is " + n_events.ToString() + ", but should be " + 32.ToString() + ".");
                    }
                    for (int j = 0; j < n_events; j++)
                    {
                        ulong eventId;
                        string a_strval;

                        a_strval = a_eventTable.getItem("ID", j);
                        eventId = (ulong)(a_strval.Length > 0 ? Convert.ToUInt64(a_strval) : 0);

                        string eventname = a_eventTable.getItem("Name", j);

                        if (eventname != "")
                        {
                            string eventdescription = a_eventTable.getItem("Description", j);

                            string eventadvice = a_eventTable.getItem("MeasuresToSolve", j);

                            Event a_event = new Event(eventname, eventdescription, eventadvice, eventId);

                            m_eventGroups[i].CreateEvent(a_event);
                        }                       
                    }
                }
            }
            return true;
        }

        /// <summary>
        /// Loads the icon bitmaps for the categories into an imagelist. 
        /// </summary>
        /// <param name="a_appPath">The path where the bitmaps are located</param>
        /// <returns></returns>
        public ImageList LoadIcons(string a_appPath)
        {

            string a_fname;
            int counter = 0;
            ImageList a_imagelist = new ImageList();

            foreach (Category a_category in m_categories)
            {
                if (a_category.iconName.Length == 0)
                {
                    a_category.iconIndex = -1;
                    continue;
                }
                a_fname = System.IO.Path.Combine(a_appPath, a_category.iconName);
                a_imagelist.Images.Add(Image.FromFile(a_fname));
                a_category.iconIndex = counter;
                counter++;
            }
            return a_imagelist;
        }

        /// <summary>
        /// Resets the status of all events to the specified value
        /// </summary>
        public void ResetStatus(bool a_statusValue)
        {
            foreach (EventGroup a_group in m_eventGroups)
            {
                if (a_group == null)
                {
                    continue;
                }
                for (ulong i = 0; i < 32; i++)
                {
                    Event a_event = a_group.GetEvent(i);
                    if (a_event == null)
                    {
                        continue;
                    }
                    a_event.raised = a_statusValue;
                }
            }
        }

        /// <summary>
        /// Computes the overall category mask over all categories
        /// </summary>
        /// <returns>Returns a mask where every bit is set where a category mask bit is set</returns>
        public ulong GetOverallCategoryMask()
        {
            ulong overallMask = 0;
            foreach (Category a_cat in m_categories)
            {
                if (a_cat == null)
                {
                    continue;
                }

                overallMask |= a_cat.mask;
            }
            return overallMask;
        }

        /// <summary>
        /// Accumulates the category masks of all raised events and returns a list of raised categories that represents those category bits which are set in the accumulated mask
        /// </summary>
        /// <returns>A list with Category objects</returns>
        public ArrayList GetRaisedCategories()
        {
            ArrayList a_returnValue = new ArrayList();
            ulong accumulatedMask = 0;

            foreach (EventGroup a_group in m_eventGroups)
            {
                if (a_group == null)
                {
                    continue;
                }
                if (a_group.GetRaisedEvents().Count == 0)
                {
                    continue;
                }
                accumulatedMask |= a_group.categoryMask;
            }
            for (int i=7;i>=0;i--)
            {
                ulong bit = (ulong)Math.Pow(2, i);
                if ((accumulatedMask & bit) != 0)
                {
                    foreach (Category a_cat in m_categories)
                    {
                        if (a_cat.mask == bit)
                        {
                            a_returnValue.Add(a_cat);
                        }
                    }
                }
            }
            a_returnValue.Sort();
            return a_returnValue;
        }

        /// <summary>
        /// Creates a sorted list of EventGroups that are assigned to a specified category and have raised events
        /// </summary>
        /// <param name="categoryID">The ID of the category</param>
        /// <returns>An sorted list of EventGroup objects</returns>
        public ArrayList GetRaisedGroups(ulong categoryID)
        {
            ArrayList returnval = new ArrayList();
            Category a_category = GetCategory(categoryID);
            if (a_category == null)
            {
                return null;
            }
            foreach (EventGroup a_group in m_eventGroups)
            {
                if (a_group == null)
                {
                    continue;
                }
                if (((long)a_group.categoryMask & (1L << (int)a_category.maskBit)) == 0)
                {
                    continue;
                }
                if (a_group.GetRaisedEvents().Count == 0)
                {
                    continue;
                }
                returnval.Add(a_group);
            }
            returnval.Sort();
            return returnval;
        }

        /// <summary>
        /// Creates a sorted list of EventGroups that have raised events, independent of their category assignment
        /// </summary>
        /// <returns>An sorted list of EventGroup objects</returns>
        public ArrayList GetRaisedGroups()
        {
            ArrayList returnval = new ArrayList();
            foreach (EventGroup a_group in m_eventGroups)
            {
                if (a_group == null)
                {
                    continue;
                }
                if (a_group.categoryMask == 0)
                {
                    continue;
                }
                if (a_group.GetRaisedEvents().Count == 0)
                {
                    continue;
                }
                returnval.Add(a_group);
            }
            returnval.Sort(new GroupPriorityComparer_Obj(this));
            return returnval;
        }

        /// <summary>
        /// Creates a list of raised events of a specified group
        /// </summary>
        /// <param name="a_eventGroupID">The ID of the event group</param>
        /// <returns>A list of event objects, sortet by priority</returns>
        public ArrayList GetRaisedEvents(ulong a_eventGroupID)
        {
            if (a_eventGroupID >= 32)
            {
                return null;
            }
            EventGroup grp = m_eventGroups[a_eventGroupID];
            if (grp != null && grp.categoryMask == 0)
            {
                grp = null;
            }
            if (grp == null)
            {
                return null;
            }
            return grp.GetRaisedEvents();
        }

        /// <summary>
        /// Get a count of currently raised events.
        /// </summary>
        /// <returns>Returns the count of raised events</returns>
        public Int32 GetRaisedEventCount()
        {
            Int32 count = 0;
            foreach (EventGroup a_group in m_eventGroups)
            {
                if (a_group == null)
                {
                    continue;
                }
                if (a_group.categoryMask == 0)
                {
                    continue;
                }
                for (ulong i = 0; i < 32; i++)
                {
                    Event a_event = a_group.GetEvent(i);
                    if (a_event == null)
                    {
                        continue;
                    }
                    if (!a_event.raised)
                    {
                        continue;
                    }
                    count++;
                }

            }
            return count;
        }

        /// <summary>
        /// Creates a list of event objects of a specifed eventGroup and sorts in the same manner like the message board shows them
        /// </summary>
        /// <param name="a_eventGroupID">The ID of the event group</param>
        /// <returns>A list of Event objects</returns>
        public ArrayList GetAllEvents(ulong a_eventGroupID)
        {
            if (a_eventGroupID >= 32)
            {
                return null;
            }
            EventGroup grp = m_eventGroups[a_eventGroupID];
            if (grp == null)
            {
                return null;
            }
            return grp.GetAllEvents();
        }

        /// <summary>
        /// Retrieves a specified category object
        /// </summary>
        /// <param name="a_ID">The ID of the category</param>
        /// <returns>the category object</returns>
        public Category GetCategory(ulong a_ID)
        {
            foreach (Category a_cat in m_categories)
            {
                if (a_cat.ID == a_ID)
                {
                    return a_cat;
                }
            }
            return null;
        }

        /// <summary>
        /// returns sorted list of categories
        /// </summary>
        /// <returns></returns>
        public ArrayList GetCategories()
        {
            ArrayList returnval = new ArrayList();
            foreach (Category a_cat in m_categories)
            {
                returnval.Add(a_cat);
            }
            returnval.Sort();
            return returnval;
        }

        /// <summary>
        /// Retrieves a specified event group
        /// </summary>
        /// <param name="a_groupID">The ID of the event group</param>
        /// <returns>The event group</returns>
        public EventGroup GetEventGroup(ulong a_groupID)
        {
            if (a_groupID >= 32)
            {
                return null;
            }
            return m_eventGroups[a_groupID];
        }

        /// <summary>
        /// Returns the sorted list of event groups
        /// </summary>
        /// <returns>The list of event groups</returns>
        public ArrayList GetEventGroups(bool sortByCategoryPriority)
        {
            ArrayList returnval = new ArrayList();
            foreach (EventGroup a_grp in m_eventGroups)
            {
                returnval.Add(a_grp);
            }
            if (sortByCategoryPriority)
            {
                returnval.Sort(new GroupPriorityComparer_Obj(this));
            }
            else
            {
                returnval.Sort();
            }
            return returnval;
        }

        /// <summary>
        /// Retrieves the category object that has the highest priority of all the categories in the category mask of a specified event group
        /// </summary>
        /// <param name="a_groupID">The ID of the event group</param>
        /// <returns>The category object with the highest priority</returns>
        public Category GetHighestPriorityCategory(ulong a_groupID)
        {
            if (m_eventGroups[a_groupID] == null)
            {
                return null;
            }
            ArrayList cats = new ArrayList();
            foreach (Category c in m_categories)
            {
                if ((m_eventGroups[a_groupID].categoryMask & c.mask) != 0)
                {
                    cats.Add(c);
                }
            }
            cats.Sort();
            if (cats.Count <= 0)
            {
                return null;
            }
            return (Category)cats[0];
        }

        /// <summary>
        /// Serves as a value getter for the generic representation
        /// </summary>
        /// <param name="a_groupID">The index of the event group</param>
        /// <param name="a_eventID">The index of the event</param>
        /// <returns>The event object or null if one of the parameters is invalid</returns>
        public Event GetEvent(ulong a_groupID, ulong a_eventID)
        {
            EventGroup a_group = GetEventGroup(a_groupID);
            if (a_group == null)
            {
                return null;
            }
            return a_group.GetEvent(a_eventID);
        }

        /// <summary>
        /// Determines if a message board should at all display measurement info because there are events that can contribute to a measurement error
        /// </summary>
        /// <param name="a_highestPriorityCategoryID">The category mask of the highest priority category in the list of categories</param>
        /// <returns>true if the measurement cannot be critical, because only diagnosis events are raised</returns>
        public bool MeasurementValueMeaningful(ulong a_highestPriorityCategoryID)
        {
            return a_highestPriorityCategoryID <= 3;
        }

        /// <summary>
        /// Supportive function, sets the mapping of event groups to category masks. 
        /// </summary>
        /// <param name="a_rawDataString">Device string (16 hex numbers)</param>
        /// <param name="a_quiet"></param>
        /// <returns></returns>
        public bool SetMapping(string a_rawDataString, bool a_quiet)
        {
            if (a_rawDataString.Length != 16 * 4)
            {
                if (!a_quiet)
                {
                    CNE107Methods.ShowError("The mapping data received from device has incorrect length.");
                }
                return false;
            }
            ulong actualRange = GetOverallCategoryMask();
            for (int i = 0; i < 32; i++)
            {
                if (m_eventGroups[i] == null)
                {
                    continue;
                }


                string val = "" + a_rawDataString[i * 2] + a_rawDataString[i * 2 + 1];
                ulong value = Convert.ToUInt64(val, 16);

                if ((value & actualRange) != value)
                {
                    if (!a_quiet)
                    {
                        CNE107Methods.ShowError("The mapping data received from device is incompatible. Bits are set to which no category belongs.");

                    }
                    return false;
                }
                m_eventGroups[i].categoryMask = value;
            }
            return true;
        }

        /// <summary>
        /// Supportive function, returns the mapping of event groups to category masks. 
        /// </summary>
        /// <returns>Device string (16 hex numbers)</returns>
        public string GetMapping()
        {
            string a_returnval = "";
            foreach (EventGroup a_grp in m_eventGroups)
            {
                if (a_grp != null)
                {
                    Int16 a_value = (Int16)a_grp.categoryMask;
                    string append = Convert.ToString(a_value, 16);
                    if (append.Length == 1)
                    {
                        append = "0" + append;
                    }
                    a_returnval += append;
                }
                else
                {
                    a_returnval += "00";
                }
            }
            if (a_returnval.Length != 16 * 4)
            {
                return null;
            }
            return a_returnval;
        }

        /// <summary>
        /// Supportive function, parses and interprets an ArrayList of group indices which have raised events from raw data.
        /// </summary>
        /// <param name="a_rawDataString">The raw data received from the device.</param>
        /// <param name="raisedGroups">Out value. The list created from raw data.</param>
        /// <returns>True if success.</returns>
        public bool ExtractRaisedGroupIndices(string a_rawDataString, out ArrayList raisedGroups)
        {
            raisedGroups = new ArrayList();
            int nhexpairs = a_rawDataString.Length;
            int nbytes = (int)Math.Ceiling((double)32 / 8);
            if (nhexpairs != nbytes * 2)
            {
                CNE107Methods.ShowError("The group status received from the device has incorrect length.");
                return false;
            }
            int groupoffset = 0;
            for (int i = 0; i < nbytes; i++)
            {
                string val = "" + a_rawDataString[i * 2] + a_rawDataString[i * 2 + 1];
                int value = (int)Convert.ToUInt32(val, 16);
                for (int j = 0; j < 8; j++)
                {
                    if ((value & (1 << j)) != 0)
                    {
                        raisedGroups.Add((ulong)(j + groupoffset));
                    }
                }

                groupoffset += 8;
            }
            raisedGroups.Sort(new GroupPriorityComparer_Idx(this));
            return true;
        }
        /// <summary>
        /// Supportive function, interprets the raw data string into status information for all events of the specified event group
        /// </summary>
        /// <param name="groupID">The event group</param>
        /// <param name="a_rawDataString">The raw data received from the device</param>
        /// <returns>True if success</returns>
        public bool SetGroupStatus(ulong groupID, string a_rawDataString)
        {
            if ((groupID < 0) || (groupID >= 32) || (m_eventGroups[groupID] == null))
            {
                CNE107Methods.ShowError("SetGroupStatus(): Invalid group index.");
                return false;
            }

            int nhexpairs = a_rawDataString.Length;
            int nbytes = (int)Math.Ceiling((double)32 / 8);
            if (nhexpairs != nbytes * 2)
            {
                CNE107Methods.ShowError("The detailed group status received from the device has incorrect length.");
                return false;
            }
            int groupoffset = 0;
            for (int i = 0; i < nbytes; i++)
            {
                string val = "" + a_rawDataString[i * 2] + a_rawDataString[i * 2 + 1];
                int value = (int)Convert.ToUInt32(val, 16);
                for (int j = 0; j < 8; j++)
                {
                    ulong eventid = (ulong)(j + groupoffset);
                    Event a_event = m_eventGroups[groupID].GetEvent(eventid);
                    if (a_event == null)
                    {
                        continue;
                    }
                    a_event.raised = ((value & (1 << j)) != 0);
                }

                groupoffset += 8;
            }
            return true;
        }

        /// <summary>
        /// Supportive function, interprets the raw data string into event mask information for all events of the specified event group
        /// </summary>
        /// <param name="groupID">The event group</param>
        /// <param name="a_rawDataString">The raw data received from the device</param>
        /// <returns>True if success</returns>
        public bool SetGroupMask(ulong groupID, string a_rawDataString)
        {
            if ((groupID < 0) || (groupID >= 32) || (m_eventGroups[groupID] == null))
            {
                CNE107Methods.ShowError("SetGroupMask(): Invalid group index.");
                return false;
            }

            int nhexpairs = a_rawDataString.Length;
            int nbytes = (int)Math.Ceiling((double)32 / 8);
            if (nhexpairs != nbytes * 2)
            {
                CNE107Methods.ShowError("The group mask received from the device has incorrect length.");
                return false;
            }
            int groupoffset = 0;
            for (int i = 0; i < nbytes; i++)
            {
                string val = "" + a_rawDataString[i * 2] + a_rawDataString[i * 2 + 1];
                int value = (int)Convert.ToUInt32(val, 16);
                for (int j = 0; j < 8; j++)
                {
                    ulong eventid = (ulong)(j + groupoffset);
                    Event a_event = m_eventGroups[groupID].GetEvent(eventid);
                    if (a_event == null)
                    {
                        continue;
                    }
                    a_event.enabled = ((value & (1 << j)) != 0);
                }

                groupoffset += 8;
            }
            return true;
        }

        public string UpdateGroupMask(ulong groupID, string a_rawDataString)
        {
            if ((groupID < 0) || (groupID >= 32) || (m_eventGroups[groupID] == null))
            {
                CNE107Methods.ShowError("GetGroupMask(): Invalid group index.");
                return "";
            }

            int nhexpairs = a_rawDataString.Length;
            int nbytes = (int)Math.Ceiling((double)32 / 8);
            if (nhexpairs != nbytes * 2)
            {
                CNE107Methods.ShowError("The group mask received from the device has incorrect length.");
                return "";
            }
            int groupoffset = 0;
            char[] newMask = new char[nhexpairs];
            for (int i = 0; i < nbytes; i++)
            {
                string val = "" + a_rawDataString[i * 2] + a_rawDataString[i * 2 + 1];
                int value = (int)Convert.ToUInt32(val, 16);
                for (int j = 0; j < 8; j++)
                {
                    ulong eventid = (ulong)(j + groupoffset);
                    Event a_event = m_eventGroups[groupID].GetEvent(eventid);
                    if (a_event == null)
                    {
                        continue;
                    }
                    if (a_event.enabled == true)
                    {
                        value |= (1 << j);
                    }
                    else
                    {
                        value &= ~(1 << j);
                    }
                }
                string val0 = Convert.ToString(value, 16);
                while (val0.Length < 2)
                {
                    val0 = '0' + val0;
                }
                newMask[i * 2] = val0[0];
                newMask[i * 2 + 1] = val0[1];
                groupoffset += 8;
            }

            string str = "";
            foreach(char c in newMask)
            {
                str += c;
            }
            return str;
        }

        public uint ReverseBytes(uint val)
        {
            return (val & 0x000000FF) << 24 | (val & 0x0000FF00) << 8 | (val & 0x00FF0000) >> 8 | (val & 0xFF000000) >> 24;
        }

        public uint GetGroupMask(ulong groupID)
        {
            if ((groupID >= 32) || (m_eventGroups[groupID] == null))
            {
                CNE107Methods.ShowError("SetGroupMask(): Invalid group index.");
                return 0;
            }

            uint mask = 0;
            ArrayList a_events = m_eventGroups[groupID].GetAllEvents();

            foreach (Event a_event in a_events)
            {
                if (a_event != null)
                {
                    if(a_event.enabled == true)
                    {
                        mask |= (1u << (int)a_event.ID);
                    }
                }
            }
            return ReverseBytes(mask);
        }
    }
}
