using System;

namespace NE107Info
{
	/// <summary>
	/// An NE107 status category (failure, function check, ...). Sorted with the highest priority (highest ID) first.
	/// </summary>
	[Serializable]
	public class Category : Entry, IComparable
	{
		private string m_letterSymbol;
		private string m_iconName;
		private string m_symbolName;
		private ulong m_maskBit;
		private ulong m_ID;

		public Category(string a_letterSymbol, string a_labelRef, string a_descriptionRef, string a_iconName, string a_symbolName, ulong a_maskBit, ulong a_ID)
			: base(a_labelRef, a_descriptionRef, "")
		{
			m_letterSymbol = a_letterSymbol;
			m_iconName = a_iconName;
			m_symbolName = a_symbolName;
			m_maskBit = a_maskBit;
			m_ID = a_ID;
			m_iconIndex = -1;
			m_entryType = EntryType.Category;
		}

		public string letterSymbol { get { return m_letterSymbol; } }
		public string iconName { get { return m_iconName; } }
		public string symbolName { get { return m_symbolName; } }
		/// <summary>The bit position of the category in a group's category mask.</summary>
		public ulong maskBit { get { return m_maskBit; } }
		public ulong mask { get { return 1UL << (int)m_maskBit; } }
		public ulong ID { get { return m_ID; } }

		int IComparable.CompareTo(object obj)
		{
			return ((Category)obj).ID.CompareTo(ID);
		}
	}

	/// <summary>
	/// One event of an event group: raised (status) and enabled (event mask). Sorted by ID.
	/// </summary>
	[Serializable]
	public class Event : Entry, IComparable
	{
		private ulong m_ID;
		private bool m_raised;
		private bool m_enabled = true;

		public Event(string a_labelRef, string a_descriptionRef, string a_measuresRef, ulong a_ID)
			: base(a_labelRef, a_descriptionRef, a_measuresRef)
		{
			m_ID = a_ID;
			m_entryType = EntryType.Event;
		}

		public ulong ID { get { return m_ID; } }
		public bool raised { get { return m_raised; } set { m_raised = value; } }
		public bool enabled { get { return m_enabled; } set { m_enabled = value; } }

		int IComparable.CompareTo(object obj)
		{
			return ID.CompareTo(((Event)obj).ID);
		}
	}
}
