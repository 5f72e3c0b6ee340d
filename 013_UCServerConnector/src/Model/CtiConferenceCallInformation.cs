/*
 * Describes a conference as seen from its controlling call, decoded from four CTI notifications:
 * conference created, conference destroyed, party added and party removed. Each constructor first
 * lets the base class decode the controller's call information and then collects the member calls.
 * It then overwrites the base values of optionalParams and sLinePhoneNumber with the values
 * carried by the notification itself. Created and destroyed notifications deliver a whole member
 * list, while party-added and party-removed notifications deliver at most one member.
 */
namespace UCServerConnector.Model
{
    using System.Collections.Generic;

    using ENetASNLibV4;

    using ENetCLRLib;

    public class CtiConferenceCallInformation : CtiCallInformation
    {
        /// <summary>
        /// Initialised here, so these two fields are never null after any constructor runs.
        /// </summary>
        public string sLineMonitorCrossRefID = "";
        public List<CtiCallInformation> conferenceMemberCallInfoList =
            new List<CtiCallInformation>();

        public CtiConferenceCallInformation()
            : base()
        { }

        /// <summary>
        /// Members are decoded in received order. When the list or its elements array is missing,
        /// the member list stays empty. Assigning optionalParams after the base call replaces the
        /// value decoded from the controller's call.
        /// </summary>
        internal CtiConferenceCallInformation(AsnCtiNotifyConferenceCreatedArgument asnCtiNotifyArgument)
            : base(asnCtiNotifyArgument.conferenceControllerCallInfo)
        {
            if ( asnCtiNotifyArgument.conferenceMemberCallInfoList != null &&
                asnCtiNotifyArgument.conferenceMemberCallInfoList.elements != null )
            {
                CtiCallInformation ctiCallInformation;
                foreach ( var asnCtiCall in asnCtiNotifyArgument.conferenceMemberCallInfoList.elements )
                {
                    ctiCallInformation = new CtiCallInformation(asnCtiCall);
                    this.conferenceMemberCallInfoList.Add(ctiCallInformation);
                }
            }
            this.optionalParams = new OptionalParameters(asnCtiNotifyArgument.optionalParams);
            this.sLineMonitorCrossRefID = ENetCLRLib.Common.Asn1ToString(asnCtiNotifyArgument.u8sLineMonitorCrossRefID);
            this.sLinePhoneNumber = ENetCLRLib.Common.Asn1ToString(asnCtiNotifyArgument.u8sLinePhoneNumber);
        }

        /// <summary>
        /// Same sequence as the created case, applied to the destroyed notification's controller
        /// and member list.
        /// </summary>
        internal CtiConferenceCallInformation(AsnCtiNotifyConferenceDestroyedArgument asnCtiNotifyArgument)
            : base(asnCtiNotifyArgument.conferenceControllerCallInfo)
        {
            if (asnCtiNotifyArgument.conferenceMemberCallInfoList != null &&
                asnCtiNotifyArgument.conferenceMemberCallInfoList.elements != null)
            {
                CtiCallInformation ctiCallInformation;
                foreach (var asnCtiCall in asnCtiNotifyArgument.conferenceMemberCallInfoList.elements)
                {
                    ctiCallInformation = new CtiCallInformation(asnCtiCall);
                    this.conferenceMemberCallInfoList.Add(ctiCallInformation);
                }
            }
            this.optionalParams = new OptionalParameters(asnCtiNotifyArgument.optionalParams);
            this.sLineMonitorCrossRefID = ENetCLRLib.Common.Asn1ToString(asnCtiNotifyArgument.u8sLineMonitorCrossRefID);
            this.sLinePhoneNumber = ENetCLRLib.Common.Asn1ToString(asnCtiNotifyArgument.u8sLinePhoneNumber);
        }

        /// <summary>
        /// For a single added party the list ends up with one entry, or with none when
        /// conferenceMemberCallInfo is absent.
        /// </summary>
        internal CtiConferenceCallInformation(AsnCtiNotifyConferencePartyAddedArgument asnCtiNotifyArgument)
            : base(asnCtiNotifyArgument.conferenceControllerCallInfo)
        {
            if (asnCtiNotifyArgument.conferenceMemberCallInfo != null)
            {
                CtiCallInformation ctiCallInformation = new CtiCallInformation(asnCtiNotifyArgument.conferenceMemberCallInfo);
                this.conferenceMemberCallInfoList.Add(ctiCallInformation);
            }
            this.optionalParams = new OptionalParameters(asnCtiNotifyArgument.optionalParams);
            this.sLineMonitorCrossRefID = ENetCLRLib.Common.Asn1ToString(asnCtiNotifyArgument.u8sLineMonitorCrossRefID);
            this.sLinePhoneNumber = ENetCLRLib.Common.Asn1ToString(asnCtiNotifyArgument.u8sLinePhoneNumber);
        }

        /// <summary>
        /// The removed party, when present, becomes the only list entry; the controller is still
        /// decoded by the base class.
        /// </summary>
        internal CtiConferenceCallInformation(AsnCtiNotifyConferencePartyRemovedArgument asnCtiNotifyArgument)
            : base(asnCtiNotifyArgument.conferenceControllerCallInfo)
        {
            if (asnCtiNotifyArgument.conferenceMemberCallInfo != null)
            {
                CtiCallInformation ctiCallInformation = new CtiCallInformation(asnCtiNotifyArgument.conferenceMemberCallInfo);
                this.conferenceMemberCallInfoList.Add(ctiCallInformation);
            }
            this.optionalParams = new OptionalParameters(asnCtiNotifyArgument.optionalParams);
            this.sLineMonitorCrossRefID = ENetCLRLib.Common.Asn1ToString(asnCtiNotifyArgument.u8sLineMonitorCrossRefID);
            this.sLinePhoneNumber = ENetCLRLib.Common.Asn1ToString(asnCtiNotifyArgument.u8sLinePhoneNumber);
        }
    }
}
