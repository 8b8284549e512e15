/*
 * Defines serializable NE107 entries. Entry keeps label, description and measures references, an
 * icon index and an entry type. EventGroup adds an ID, a category mask, a fixed-mapping flag and a
 * 32-slot event array indexed by event ID. The group's lists skip empty slots and are sorted, and
 * groups themselves sort by descending ID.
 */
using System;
using IKS.DTM.PrivateFunctions;
using IKS.DTM;
using System.Collections;

namespace NE107Info
{
	[Serializable]
	public class Entry
	{	
		protected string		m_labelRef;
		protected string		m_descriptionRef;
		protected string		m_measuresRef;
		protected int			m_iconIndex;

		protected EntryType		m_entryType;

		public Entry(string a_labelRef)
		{
			m_labelRef = a_labelRef;
			// This constructor leaves the description and measures references null.
			m_entryType = EntryType.Unknown;
		}

		public Entry(string a_labelRef, string a_descriptionRef, string a_measuresRef)
		{
			m_labelRef			= a_labelRef;
			m_descriptionRef	= a_descriptionRef;
			m_measuresRef		= a_measuresRef;
			m_entryType = EntryType.Unknown;
		}

		public string labelRef
		{
			get
			{
				return m_labelRef;
			}
		}
		public string descriptionRef
		{
			get
			{
				return m_descriptionRef;
			} 
		}
		public string measuresRef
		{
			get
			{
				return m_measuresRef;
			} 
		}

		public int iconIndex
		{
			get
			{
				return m_iconIndex;
			}
			set
			{
				m_iconIndex = value;
			}
		}

		public EntryType entryType
		{
			get
			{
				return m_entryType;
			}
		}
	}

	[Serializable]
	public class EventGroup : Entry, IComparable
	{
		private ulong		m_categoryMask;
		private bool		m_fixed;
		
		private ulong		m_ID;

		private string	m_eventTableName;

		private Event[]	m_events;

		public EventGroup(string a_labelRef, string a_descriptionRef, string a_measuresRef, ulong a_ID, string a_eventTableName) : base (a_labelRef, a_descriptionRef, a_measuresRef)
		{
			m_ID				= a_ID;
			m_eventTableName	= a_eventTableName;
			m_events			= new Event[Constants.COUNT_EVENT];
			// Every group created here reports EntryType.Group, overriding the Unknown set by the
			// base constructor.
			m_entryType			= EntryType.Group;
		}

		/// <summary>
		/// Only non-null, raised events are returned, sorted with ArrayList.Sort using the
		/// comparison Event provides.
		/// </summary>
		public ArrayList GetRaisedEvents()
		{
			ArrayList retArr = new ArrayList();

			foreach (Event event_ in m_events)
			{
				if ((event_ != null) && event_.raised)
				{
					retArr.Add(event_);
				}
			}

			retArr.Sort();

			return retArr;
		}

		public ArrayList GetAllEvents()
		{
			ArrayList retArr = new ArrayList();

			foreach (Event event_ in m_events)
			{
				if (event_ != null)
				{
					retArr.Add(event_);
				}
			}

			retArr.Sort();

			return retArr;
		}

		public bool CreateEvent(Event a_event)
		{
			// Null events and IDs of 32 or more are rejected. A valid ID overwrites any event
			// already stored in that slot.
			if ((a_event == null) || (a_event.ID >= Constants.COUNT_EVENT))
			{
				return false;
			}

			m_events[a_event.ID] = a_event;
			return true;
		}

		/// <summary>
		/// Returns null both for an ID out of range and for an empty slot.
		/// </summary>
		public Event GetEvent(ulong a_eventID)
		{
			if (a_eventID >= Constants.COUNT_EVENT)
			{
				return null;
			}

			return m_events[a_eventID];
		}

		public ulong categoryMask
		{
			get
			{
				return m_categoryMask;
			} 
			set
			{
				m_categoryMask = value;
			}
		}

		public bool mappingFixed
		{
			get
			{
				return m_fixed;
			} 
			set
			{
				m_fixed = value;
			}
		}

		public ulong ID
		{
			get
			{
				return m_ID;
			}
		}

		/// <summary>
		/// Sorts by descending ID, so groups with IDs 1, 5 and 3 sort as 5, 3, 1. The cast throws
		/// InvalidCastException if obj is not an EventGroup.
		/// </summary>
		int IComparable.CompareTo(Object obj)
		{
			EventGroup b = (EventGroup) obj;
			if (this.ID < b.ID)
			{
				return 1;
			}
			else if (this.ID > b.ID)
			{
				return -1;
			}

			return 0;
		}
	}
}
