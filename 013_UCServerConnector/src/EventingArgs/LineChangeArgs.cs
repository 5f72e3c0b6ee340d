/*
 * Describes one change on a CTI line, identified by its phone number and monitor cross-reference
 * id. The private constructor sets this identity, nulls every payload and sets Reason to
 * reasonOther. Each internal overload chains to it and then fills the payload matching its last
 * parameter's type: line info, call features, the do-not-disturb flag, forwards or remote-office
 * state. The call-information and conference overloads also set Reason. A subscriber reads
 * EventType and then the one matching property; the other payloads stay null, or false for
 * bDoNotDisturb.
 */
using System;
using System.Collections.Generic;
using UCServerConnector.Model;

namespace UCServerConnector.EventingArgs
{
    /// <summary>
    /// The reason of the change - this determinates the data fields contained in the changed line object
    /// </summary>
    public class LineChangeArgs : EventArgs
    {
        /// <summary>
        /// Type of Event
        /// </summary>
        public LineChangeEventType EventType { get; private set; }

        /// <summary>
        /// PhonenumberId of the Line,which was changed
        /// </summary>
        public string sLinePhoneNumber { get; private set; }

        /// <summary>
        /// MonitorId of the Line,which was changed
        /// </summary>
        public string sMonitorCrossRefId { get; private set; }

        /// <summary>
        /// Updated data over the new state of the CTILine
        /// </summary>
        public CtiLineInfo CtiLine { get; private set; }

        /// <summary>
        /// gives details to the event
        /// </summary>
        internal OptionalParameters OptionalParameters { get; private set; }

        /// <summary>
        /// The reason of the change of the changed callinformation object - ONLY RELEVANT WHEN DATAFIELD IN CtiCallInformationAndReason CONTAINS DATA!!!!
        /// </summary>
        public E_CTI_CALLINFORMATION_REASON Reason { get; private set; }

        /// <summary>
        /// Updated flag for the doNotDisturb-State of the Line
        /// </summary>
        public bool bDoNotDisturb { get; private set; }

        /// <summary>
        /// Set only by the List&lt;LineForward&gt; overload; null for every other event.
        /// </summary>
        public List<LineForward> LineForwards { get; private set; }

        /// <summary>
        /// Set only by the List&lt;CtiCallFeature&gt; overload; null otherwise.
        /// </summary>
        public List<CtiCallFeature> CtiCallFeatures { get; private set; }

        /// <summary>
        /// Set only by the call-information overload, which also sets Reason.
        /// </summary>
        public CtiCallInformation CtiCallInformation { get; private set; }

        /// <summary>
        /// Set only by the conference overload, which also sets Reason.
        /// </summary>
        public CtiConferenceCallInformation CtiConferenceCallInformation { get; private set; }

        /// <summary>
        /// Set only by the RemoteOfficeState overload; null otherwise.
        /// </summary>
        public RemoteOfficeState RemoteOfficeState { get; private set; }

        #region init

        /// <summary>
        /// Base for every overload: the payload resets below guarantee that anything a chained
        /// overload does not fill stays null.
        /// </summary>
        private LineChangeArgs(LineChangeEventType eventType, string linePhoneNumber, string monitorCrossRefId, OptionalParameters optionalParameters)
        {
            EventType = eventType;
            sLinePhoneNumber = linePhoneNumber;
            sMonitorCrossRefId = monitorCrossRefId;
            OptionalParameters = optionalParameters;

            // Reference-typed payloads are listed explicitly as null; bDoNotDisturb is left at its
            // default of false.
            CtiLine = null;
            LineForwards = null;
            CtiCallFeatures = null;
            CtiCallInformation = null;
            CtiConferenceCallInformation = null;
            RemoteOfficeState = null;
            // Reason keeps reasonOther unless the call-information or conference overload
            // overwrites it.
            Reason = E_CTI_CALLINFORMATION_REASON.reasonOther;
        }

        /// <summary>
        /// Several overloads differ only in the type of their last argument, so a bare null there
        /// cannot be resolved and must be cast to the intended type.
        /// </summary>
        internal LineChangeArgs(LineChangeEventType eventType, string linePhoneNumber, string monitorCrossRefId, OptionalParameters optionalParameters, CtiLineInfo ctiLine)
            : this(eventType, linePhoneNumber, monitorCrossRefId, optionalParameters)
        {
            this.CtiLine = ctiLine;
        }

        /// <summary>
        /// The caller passes the reason together with the call information; it is stored as given.
        /// </summary>
        internal LineChangeArgs(LineChangeEventType eventType, string linePhoneNumber, string monitorCrossRefId, OptionalParameters optionalParameters, CtiCallInformation ctiCallInformation, E_CTI_CALLINFORMATION_REASON reason)
            : this(eventType, linePhoneNumber, monitorCrossRefId, optionalParameters)
        {
            this.CtiCallInformation = ctiCallInformation;
            this.Reason = reason;
        }

        internal LineChangeArgs(LineChangeEventType eventType, string linePhoneNumber, string monitorCrossRefId, OptionalParameters optionalParameters, List<CtiCallFeature> callFeatureList)
            : this(eventType, linePhoneNumber, monitorCrossRefId, optionalParameters)
        {
            this.CtiCallFeatures = callFeatureList;
        }

        /// <summary>
        /// The DND flag is a value type, so a false from any other overload does not mean that
        /// do-not-disturb was switched off.
        /// </summary>
        internal LineChangeArgs(LineChangeEventType eventType, string linePhoneNumber, string monitorCrossRefId, OptionalParameters optionalParameters, bool bDndFlag)
            : this(eventType, linePhoneNumber, monitorCrossRefId, optionalParameters)
        {
            this.bDoNotDisturb = bDndFlag;
        }

        internal LineChangeArgs(LineChangeEventType eventType, string linePhoneNumber, string monitorCrossRefId, OptionalParameters optionalParameters, List<LineForward> lineForwards)
            : this(eventType, linePhoneNumber, monitorCrossRefId, optionalParameters)
        {
            this.LineForwards = lineForwards;
        }

        /// <summary>
        /// Like the call-information overload, this one stores the reason alongside the conference
        /// data.
        /// </summary>
        internal LineChangeArgs(LineChangeEventType eventType, string linePhoneNumber, string monitorCrossRefId, OptionalParameters optionalParameters, CtiConferenceCallInformation conferenceCallInformation, E_CTI_CALLINFORMATION_REASON reason)
            : this(eventType, linePhoneNumber, monitorCrossRefId, optionalParameters)
        {
            this.CtiConferenceCallInformation = conferenceCallInformation;
            this.Reason = reason;
        }

        internal LineChangeArgs(LineChangeEventType eventType, string linePhoneNumber, string monitorCrossRefId, OptionalParameters optionalParameters, RemoteOfficeState remoteOfficeState)
            : this(eventType, linePhoneNumber, monitorCrossRefId, optionalParameters)
        {
            this.RemoteOfficeState = remoteOfficeState;
        }

        #endregion
    }
}
