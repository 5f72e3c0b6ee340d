/*
 * Collects contact-status request entries and converts them into an ASN request argument.
 * Additions and counts lock the list's SyncRoot, and null entries are silently ignored.
 * GetAsnObject maps each entry through its own GetAsnObject into an array in insertion order and
 * wraps that array in a SEQContactStatusRequest. An empty list yields an empty sequence.
 */
using System.Collections;
using System.Collections.Generic;
using System.Threading;
using ENetASNLibV4;

namespace UCServerConnector.Model
{
	internal class ContactStatusRequestArgument
	{
		internal ContactStatusRequestArgument()
		{
			this.m_requestEntryList = new List<ContactStatusRequestEntry>();
		}

		internal void AddEntryToRequestList(ContactStatusRequestEntry entry)
		{
			if (entry != null)
			{
				bool flag = false;
				object syncRoot = ((ICollection)this.m_requestEntryList).SyncRoot;
				try
				{
					Monitor.Enter(syncRoot, ref flag);
					this.m_requestEntryList.Add(entry);
				}
				finally
				{
					if (flag)
					{
						Monitor.Exit(syncRoot);
					}
				}
			}
		}

		internal int GetElementCount()
		{
			bool flag = false;
			int count;
			object syncRoot = ((ICollection)this.m_requestEntryList).SyncRoot;
			try
			{
				Monitor.Enter(syncRoot, ref flag);
				count = this.m_requestEntryList.Count;
			}
			finally
			{
				if (flag)
				{
					Monitor.Exit(syncRoot);
				}
			}
			return count;
		}

		internal AsnContactStatusRequestArgument GetAsnObject()
		{
			AsnContactStatusRequestArgument asnContactStatusRequestArgument = new AsnContactStatusRequestArgument();
			// The array is sized from the current count, and the loop then fills one slot per
			// entry at the same index.
			AsnContactStatusRequestEntry[] array = new AsnContactStatusRequestEntry[this.m_requestEntryList.Count];
			for (int i = 0; i < this.m_requestEntryList.Count; i++)
			{
				array[i] = this.m_requestEntryList[i].GetAsnObject();
			}
			asnContactStatusRequestArgument.request = new SEQContactStatusRequest(array);
			return asnContactStatusRequestArgument;
		}

		internal OptionalParameters optionalParams = new OptionalParameters();

		private List<ContactStatusRequestEntry> m_requestEntryList;
	}
}
