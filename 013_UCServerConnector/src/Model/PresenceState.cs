/*
 * Builds a read-only snapshot of a contact's presence from the wire type: connection and presence
 * codes, note, absence window, phone lines and appointments. Next appointments come from two
 * sources in order. First comes the single next-appointment entry; then the NextAppointments
 * optional parameter, whose list replaces the first source when conversion succeeds. List fields
 * stay null when their wire sequence is absent.
 */
namespace UCServerConnector.Model
{
	using Com.Garlabex.Asn1.Runtime;
	using System;
	using System.Collections.Generic;

	public class PresenceState
	{
		public List<AppointmentEntry> seqActualAppointments;
		public List<AppointmentEntry> nextAppointments;
		public NetDatabaseContact remoteContact;
		public string sContactId;
		public long lContactConnectionState;
		public long lContactFeatureSet;
		public long lPresenceState;
		internal OptionalParameters optionalParams;
		public List<ContactPhoneLine> seqPhoneLines;
		public string sAdditionalConnectionInfo;
		public string sNote;
		public DateTime dateAbsentStartTime;
		public DateTime dateAbsentEndTime;
		public string sAbsentReason;
		public string sAbsentMessage;

		internal PresenceState(ENetASNLibV4.AsnPresenceState asnPresenceState)
		{
			sContactId = ENetCLRLib.Common.Asn1ToString(asnPresenceState.contactID);
			remoteContact = new NetDatabaseContact(sContactId, asnPresenceState.asnRemoteContact);
			sAbsentMessage = ENetCLRLib.Common.Asn1ToString(asnPresenceState.u8sAbsentMessage);
			sAbsentReason = ENetCLRLib.Common.Asn1ToString(asnPresenceState.u8sAbsentReason);
			lContactConnectionState = asnPresenceState.iContactConnectionState.mValue;
			lContactFeatureSet = asnPresenceState.iContactFeatureSet.mValue;
			lPresenceState = asnPresenceState.iPresenceState.mValue;
			sAdditionalConnectionInfo = ENetCLRLib.Common.Asn1ToString(asnPresenceState.u8sAdditionalConnectionInfo);
			sNote = ENetCLRLib.Common.Asn1ToString(asnPresenceState.u8sNote);

			dateAbsentStartTime = Common.FromOADate(asnPresenceState.utcAbsentStartTime);
			dateAbsentEndTime = Common.FromOADate(asnPresenceState.utcAbsentEndTime);

			// The single entry counts only if it exists and has a non-empty entry ID. Otherwise
			// nextAppointments stays null unless the optional parameter supplies a list.
			if (asnPresenceState.asnNextAppointment != null)
            {
                if (asnPresenceState.asnNextAppointment.u8sEntryID != null)
                {
                    if (asnPresenceState.asnNextAppointment.u8sEntryID.Length > 0)
                    {
                        nextAppointments = new List<AppointmentEntry>();
                        nextAppointments.Add(new AppointmentEntry(asnPresenceState.asnNextAppointment));
                    }
                }
            }

			optionalParams = new OptionalParameters(asnPresenceState.optionalParams);
			// If conversion fails, the error is discarded and any list built from the single entry
			// is kept. On success the list is cleared and refilled, so the parameter wins over the
			// single entry.
			if (optionalParams.Contains("NextAppointments"))
			{
				OptionalParam op = optionalParams["NextAppointments"];
				OptionalParamValue opv = op.value;

				ENetASNLibV4.SEQAppointmentList apptList = new ENetASNLibV4.SEQAppointmentList();
				Asn1Type at = apptList;
				ErrorInfo Error;
				if (opv.GetElementAsAsnObject(ref at, out Error))
				{
                    if (nextAppointments == null)
                    {
                        nextAppointments = new List<AppointmentEntry>();
                    }
                    else
                    {
                        nextAppointments.Clear();
                    }
                    foreach (ENetASNLibV4.AsnAppointmentEntry appointmentEntry in apptList.elements)
					{
						nextAppointments.Add(new AppointmentEntry(appointmentEntry));
					}
				}
			}
			// A present sequence yields a list even when its elements are null, so an empty list
			// and null stand for different wire states.
			if (asnPresenceState.appointmentEntryList != null)
			{
				seqActualAppointments = new List<AppointmentEntry>();
                if (asnPresenceState.appointmentEntryList.elements != null)
                {
				    for (int i = 0; i < asnPresenceState.appointmentEntryList.elements.Length; i++)
				    {
					    seqActualAppointments.Add(new AppointmentEntry(asnPresenceState.appointmentEntryList.elements[i]));
				    }
                }
		    }

			// Same rule as the appointments: null only when the sequence itself is missing.
			if (asnPresenceState.seqPhoneLines != null)
			{
				seqPhoneLines = new List<ContactPhoneLine>();
                if (asnPresenceState.seqPhoneLines.elements != null)
                {
				    for (int i = 0; i < asnPresenceState.seqPhoneLines.elements.Length; i++)
				    {
					    seqPhoneLines.Add(new ContactPhoneLine(asnPresenceState.seqPhoneLines.elements[i]));
				    }
                }
			}
		}
	}
}
