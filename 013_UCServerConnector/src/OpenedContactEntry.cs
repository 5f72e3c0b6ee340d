/*
 * Pairs a Contact with a counter whose setter never lets it fall below zero.
 */
using UCServerConnector.Model;

namespace UCServerConnector
{
	internal class OpenedContactEntry
	{
		private long m_nCounter;
		internal Contact Contact;
		internal long Counter
		{
			get
			{
				return m_nCounter;
			}
			set
			{
				m_nCounter = value;
				// Negatives are clamped, so decrementing a Counter of 0 leaves it at 0, not -1.
				if (m_nCounter <= 0)
				{
					m_nCounter=0;
				}
			}
		}

		internal OpenedContactEntry(Contact contact)
		{
			Contact = contact;
			Counter = 0;
		}
	}
}
