/*
 * Turns an appointment-state notification, received as an ASN.1 object, into a holder of the
 * contact id, presence state, optional parameters and two appointment lists. The constructor reads
 * the scalar fields and optional parameters first, because the next-appointments step looks inside
 * those parameters. The single next appointment in the message is replaced by the full list stored
 * under "NextAppointments" when that parameter decodes. Active appointments are copied only when
 * both the list and its elements are present.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using ENetASNLibV4;
using Com.Garlabex.Asn1.Runtime;
using ENetCLRLib;

namespace UCServerConnector.Model
{
    ///<summary>Defines the data holder structure for an appointment state notification</summary>
    public class ContactAppointmentState
    {
        ///<summary>UserID</summary>
        public string sContactID;

        ///<summary>Numeric value of the <see cref="E_PRESENCE_STATE"/> enumeration</summary>
        public long lPresenceState;

        ///<summary>Container for propriatary data</summary>
        private OptionalParameters optionalParams = new OptionalParameters();

        ///<summary>List of active appointments</summary>
        public List<AppointmentEntry> appointmentEntryList = new List<AppointmentEntry>();

        ///<summary>One element containing the first calendar entry. See optionalParams for all future entries</summary>
        public List<AppointmentEntry> nextAppointments = new List<AppointmentEntry>();

        internal ContactAppointmentState(AsnContactAppointmentState appointmentState)
        {
            sContactID = Common.Asn1ToString(appointmentState.contactID);
            lPresenceState = appointmentState.iPresenceState.mValue;
            // This must run before the "NextAppointments" lookup below, which reads from these
            // parameters.
            optionalParams = new OptionalParameters(appointmentState.optionalParams);

            // When the message has no next appointment, nextAppointments stays empty, even if a
            // "NextAppointments" parameter exists.
            if (appointmentState.asnNextAppointment != null)
            {
                nextAppointments.Add(new AppointmentEntry(appointmentState.asnNextAppointment));
                if (optionalParams.Contains("NextAppointments"))
                {
                    OptionalParam optionalParam = optionalParams["NextAppointments"];
                    OptionalParamValue paramValue = optionalParam.value;
                    SEQAppointmentList seqAppointments = new SEQAppointmentList();
                    Asn1Type type = seqAppointments;
                    ErrorInfo ei;
                    // This decodes the parameter into seqAppointments through the type reference.
                    // If decoding fails, the single entry added above is kept.
                    if (paramValue.GetElementAsAsnObject(ref type, out ei))
                    {
                        // Clearing makes the decoded list replace the single entry rather than
                        // extend it. For example, one entry plus a decoded list of three gives
                        // three entries, not four.
                        nextAppointments.Clear();
                        foreach (AsnAppointmentEntry asnAppointment in seqAppointments.elements)
                        {
                            nextAppointments.Add(new AppointmentEntry(asnAppointment));
                        }
                    }
                }
            }

            // Both checks are needed; if either is null, appointmentEntryList stays empty instead
            // of throwing.
            if ((appointmentState.appointmentEntryList != null) && (appointmentState.appointmentEntryList.elements != null))
            {
                foreach (AsnAppointmentEntry appointmentEntry in appointmentState.appointmentEntryList.elements)
                {
                    appointmentEntryList.Add(new AppointmentEntry(appointmentEntry));
                }
            }
        }
    }

}
