/*
 * Declares the message types of the UC server protocol as plain data classes. Their public fields,
 * in declared order, define each message's layout. The types themselves hold almost no logic: a
 * caller builds a tree of these objects, either by passing values in field order to a params
 * constructor or by assigning fields one by one, and hands the tree to the codec. On receipt the
 * codec fills the same fields. Top-level arguments, results and errors are built from shared
 * parts: AV endpoint and call identifiers, contact records, phone lines and call information,
 * journal, task and appointment entries, and the AsnOptionalParameters key/value list that many
 * sequences carry. CHOICE types each keep one static alternatives table, and the 1-based choice
 * number selects an entry from it. The only behaviour beyond field storage is the AsnSystemTime
 * conversion to double and a few Set_ helpers on choices.
 */
using System;
using System.Collections;
using Com.Garlabex.Asn1.Runtime;

// The message classes of the UC server protocol. Each is a SEQUENCE (AsnSeq: its public fields in
// order; the constructor takes values for the first fields, plain or ASN.1), a SEQUENCE OF
// (AsnList: elements), a CHOICE (AsnChoiceBase: its options in order from 1) or a typed primitive.
// AsnCodec.cs encodes and decodes them all in BER.
namespace ENetASNLibV4
{
    /// <summary>
    /// The fields are in alphabetical order, and that declared order is both the sequence order and
    /// the constructor's positional order. So new AsnAVAlertArgument(from, to) fills endpointIDFrom
    /// and endpointIDTo and leaves the other five fields to be assigned. Inserting a field anywhere
    /// but at the end would shift every later position, both on the wire and in existing
    /// constructor calls.
    /// </summary>
    public class AsnAVAlertArgument : AsnSeq
    {
        public AsnAVEndpointID endpointIDFrom; public AsnAVEndpointID endpointIDTo; public AsnOptionalParameters optionalParams;
        /// <summary>
        /// u8sBody is an Asn1OctetString while the other u8s fields are Asn1UTF8String, so the body
        /// carries bytes without any text conversion, and u8sContentType is a separate text field
        /// next to it.
        /// </summary>
        public Asn1OctetString u8sBody; public Asn1UTF8String u8sCallID; public Asn1UTF8String u8sContentType;
        public Asn1UTF8String u8sUriTo;
        public AsnAVAlertArgument(params object[] values) : base(values) { }
    }
    /// <summary>
    /// Pairs a call identifier with an endpoint identifier. It is alternative 2 of
    /// AsnAVCallOrConnection, the only field of AsnAVMakeCallResult, and the first field of
    /// AsnAVNewCallArgument, so the same two-string shape appears in all three places.
    /// </summary>
    public class AsnAVCallAndConnectionID : AsnSeq
    {
        public Asn1UTF8String u8sCallID; public Asn1UTF8String u8sEndpointID;
        public AsnAVCallAndConnectionID(params object[] values) : base(values) { }
    }
    /// <summary>
    /// Has the same first two fields as AsnAVCallAndConnectionID, in the same positions, plus
    /// u8sLogEndpointID third. The two are still unrelated classes, so code reading an
    /// AsnAVCallOrConnection must handle alternatives 2 and 3 as separate types even though both
    /// expose u8sCallID and u8sEndpointID.
    /// </summary>
    public class AsnAVCallAndLogConnectionID : AsnSeq
    {
        public Asn1UTF8String u8sCallID; public Asn1UTF8String u8sEndpointID; public Asn1UTF8String u8sLogEndpointID;
        public AsnAVCallAndLogConnectionID(params object[] values) : base(values) { }
    }
    /// <summary>
    /// Has AsnAVAlertArgument's fields plus messageType, which sorts into third place. Positional
    /// values for the two classes therefore line up only for the first two fields: a third value
    /// meant for optionalParams in an alert lands in messageType here.
    /// </summary>
    public class AsnAVCallMessageArgument : AsnSeq
    {
        public AsnAVEndpointID endpointIDFrom; public AsnAVEndpointID endpointIDTo; public Asn1Integer messageType;
        public AsnOptionalParameters optionalParams; public Asn1OctetString u8sBody; public Asn1UTF8String u8sCallID;
        public Asn1UTF8String u8sContentType; public Asn1UTF8String u8sUriTo;
        public AsnAVCallMessageArgument(params object[] values) : base(values) { }
    }
    /// <summary>
    /// Names the target that AsnAVDropCallArgument drops. Choice 1 is a bare UTF-8 string, choice 2
    /// an AsnAVCallAndConnectionID, and choice 3 an AsnAVCallAndLogConnectionID. The choiceId is
    /// the 1-based index into s_Alternatives, so new AsnAVCallOrConnection(3, new
    /// AsnAVCallAndLogConnectionID(...)) selects the third entry.
    /// </summary>
    public class AsnAVCallOrConnection : AsnChoiceBase
    {
        /// <summary>
        /// A single array shared by every instance; Alternatives returns it rather than building a
        /// new array on each access. Choice numbers on the wire map to positions in this array, so
        /// its order is part of the message format and its contents must not be changed at run
        /// time.
        /// </summary>
        static readonly Type[] s_Alternatives = { typeof(Asn1UTF8String), typeof(AsnAVCallAndConnectionID), typeof(AsnAVCallAndLogConnectionID) };
        protected override Type[] Alternatives => s_Alternatives;
        /// <summary>
        /// The parameterless form leaves the choice to be set later. The two-argument form passes
        /// the choice number and its element straight to AsnChoiceBase.
        /// </summary>
        public AsnAVCallOrConnection() { }
        public AsnAVCallOrConnection(byte choiceId, Asn1Type element) : base(choiceId, element) { }
    }
    /// <summary>
    /// One participant of a call, as listed in AsnAVCallStateChangedArgument.parties. It holds the
    /// participant's endpoint CHOICE and endPointState, an integer whose values are not defined in
    /// this code.
    /// </summary>
    public class AsnAVCallParty : AsnSeq
    {
        public AsnAVEndpointID endpointID; public Asn1Integer endPointState;
        public AsnAVCallParty(params object[] values) : base(values) { }
    }
    public class AsnAVCallPartyList : AsnList<AsnAVCallParty> { public AsnAVCallPartyList(params object[] values) : base(values) { } }
    /// <summary>
    /// The fields are alphabetical, with the party list in the middle. A positional constructor
    /// therefore needs six values, callState, endpointIDFrom, endpointIDTo, optionalParams, parties
    /// and u8sCallID, before it reaches the call ID. For a sparse notification, assigning fields by
    /// name is shorter.
    /// </summary>
    public class AsnAVCallStateChangedArgument : AsnSeq
    {
        public Asn1Integer callState; public AsnAVEndpointID endpointIDFrom; public AsnAVEndpointID endpointIDTo;
        public AsnOptionalParameters optionalParams; public AsnAVCallPartyList parties; public Asn1UTF8String u8sCallID;
        public Asn1UTF8String u8sUriFrom; public Asn1UTF8String u8sUriTo;
        public AsnAVCallStateChangedArgument(params object[] values) : base(values) { }
    }
    /// <summary>
    /// Unlike the alert and message arguments it has no endpointIDFrom; connectedEndPointID sits in
    /// second place instead. An endpoint passed second positionally therefore becomes
    /// connectedEndPointID, and endpointIDTo is third.
    /// </summary>
    public class AsnAVConnectArgument : AsnSeq
    {
        public Asn1Integer callType; public AsnAVEndpointID connectedEndPointID; public AsnAVEndpointID endpointIDTo;
        public AsnOptionalParameters optionalParams; public Asn1OctetString u8sBody; public Asn1UTF8String u8sCallID;
        public Asn1UTF8String u8sContentType; public Asn1UTF8String u8sUriTo;
        public AsnAVConnectArgument(params object[] values) : base(values) { }
    }
    /// <summary>
    /// dropTarget is a CHOICE, so a drop names its target either by a bare string or by one of the
    /// two identifier sequences. iAvDropReason is a plain integer and u8sCause is free text;
    /// neither is checked here.
    /// </summary>
    public class AsnAVDropCallArgument : AsnSeq
    {
        public AsnAVCallOrConnection dropTarget; public Asn1Integer iAvDropReason; public AsnOptionalParameters optionalParams;
        public Asn1UTF8String u8sCause;
        public AsnAVDropCallArgument(params object[] values) : base(values) { }
    }
    /// <summary>
    /// Identifies an AV endpoint either by a single string (choice 1) or by an AsnAVLogEndpointID
    /// pair (choice 2). The From/To fields of every AV argument and AsnAVCallParty.endpointID use
    /// this type, so any of them can hold either form.
    /// </summary>
    public class AsnAVEndpointID : AsnChoiceBase
    {
        /// <summary>
        /// Entry order fixes the choice numbers: position 0 is choice 1 and position 1 is choice 2.
        /// </summary>
        static readonly Type[] s_Alternatives = { typeof(Asn1UTF8String), typeof(AsnAVLogEndpointID) };
        protected override Type[] Alternatives => s_Alternatives;
        public AsnAVEndpointID() { }
        public AsnAVEndpointID(byte choiceId, Asn1Type element) : base(choiceId, element) { }
    }
    /// <summary>
    /// Alternative 2 of AsnAVEndpointID. Its two strings match, in name and order, the last two
    /// fields of AsnAVCallAndLogConnectionID, which adds u8sCallID in front.
    /// </summary>
    public class AsnAVLogEndpointID : AsnSeq
    {
        public Asn1UTF8String u8sEndpointID; public Asn1UTF8String u8sLogEndpointID;
        public AsnAVLogEndpointID(params object[] values) : base(values) { }
    }
    /// <summary>
    /// Names the caller by u8sLogEndpointID and u8sUriFrom rather than by an endpoint CHOICE.
    /// newCallParams nests the remote contact, the caller-ID flag and a project PIN rule, so those
    /// travel inside one sub-sequence instead of as top-level fields.
    /// </summary>
    public class AsnAVMakeCallArgument : AsnSeq
    {
        public Asn1Integer callType; public AsnCtiNewCallParams newCallParams; public AsnOptionalParameters optionalParams;
        public Asn1OctetString u8sBody; public Asn1UTF8String u8sContentType; public Asn1UTF8String u8sLogEndpointID;
        public Asn1UTF8String u8sUriFrom; public Asn1UTF8String u8sUriTo;
        public AsnAVMakeCallArgument(params object[] values) : base(values) { }
    }
    /// <summary>
    /// errorDetail is Asn1Enumerated here while AsnRequestError uses Asn1Integer for iErrorDetail.
    /// BER gives ENUMERATED and INTEGER different universal tags, so the two error shapes are not
    /// interchangeable on the wire even though both hold a number and a string.
    /// </summary>
    public class AsnAVMakeCallError : AsnSeq
    {
        public Asn1Enumerated errorDetail; public Asn1UTF8String u8sErrorString;
        public AsnAVMakeCallError(params object[] values) : base(values) { }
    }
    /// <summary>
    /// Holds only the identifier pair; the call ID and endpoint ID are read from
    /// callAndConnectionID.u8sCallID and callAndConnectionID.u8sEndpointID.
    /// </summary>
    public class AsnAVMakeCallResult : AsnSeq
    {
        public AsnAVCallAndConnectionID callAndConnectionID;
        public AsnAVMakeCallResult(params object[] values) : base(values) { }
    }
    /// <summary>
    /// Shares several field names with AsnAVMakeCallArgument, but identifies the call through
    /// callAndConnectionID and the caller through endpointIDFrom. newCallParams is fourth here and
    /// second there, so a positional value list cannot be reused between the two classes.
    /// </summary>
    public class AsnAVNewCallArgument : AsnSeq
    {
        public AsnAVCallAndConnectionID callAndConnectionID; public Asn1Integer callType; public AsnAVEndpointID endpointIDFrom;
        public AsnCtiNewCallParams newCallParams; public AsnOptionalParameters optionalParams; public Asn1OctetString u8sBody;
        public Asn1UTF8String u8sContentType; public Asn1UTF8String u8sUriFrom; public Asn1UTF8String u8sUriTo;
        public AsnAVNewCallArgument(params object[] values) : base(values) { }
    }
    /// <summary>
    /// stTimeFrom and stTimeTo are AsnSystemTime reals. Read through the implicit double
    /// conversion, a null field yields 0 instead of throwing, so a missing time and a stored 0 read
    /// the same. iAbsentState and iPresenceState are separate integers and nothing here keeps them
    /// consistent.
    /// </summary>
    public class AsnAbsentState : AsnSeq
    {
        public Asn1Integer iAbsentState; public Asn1Integer iPresenceState; public AsnOptionalParameters optionalParams;
        public AsnSystemTime stTimeFrom; public AsnSystemTime stTimeTo; public Asn1UTF8String u8sAbsentReason;
        public Asn1UTF8String u8sContactId; public Asn1UTF8String u8sMessage; public Asn1UTF8String u8sUsername;
        public AsnAbsentState(params object[] values) : base(values) { }
    }
    /// <summary>
    /// The single contact ID field is spelled u8sContactID here, while AsnAbsentState spells its
    /// own field u8sContactId. The names differ only in case, but they are distinct fields.
    /// </summary>
    public class AsnAbsentStateGetUserArgument : AsnSeq
    {
        public Asn1UTF8String u8sContactID;
        public AsnAbsentStateGetUserArgument(params object[] values) : base(values) { }
    }
    public class AsnAbsentStateGetUserResult : AsnSeq
    {
        /// <summary>
        /// The field name is all lower case (absentstate), unlike absentState in
        /// AsnAbsentStateSetUserArgument. Code that assigns it must use this exact spelling.
        /// </summary>
        public AsnAbsentState absentstate;
        public AsnAbsentStateGetUserResult(params object[] values) : base(values) { }
    }
    public class AsnAbsentStateResetArgument : AsnSeq
    {
        public Asn1UTF8String u8sContactID;
        public AsnAbsentStateResetArgument(params object[] values) : base(values) { }
    }
    /// <summary>
    /// Declares no fields, so by the sequence model it encodes as a SEQUENCE with no members. The
    /// same holds for every other argument or result here whose body is only a constructor.
    /// </summary>
    public class AsnAbsentStateResetResult : AsnSeq { public AsnAbsentStateResetResult(params object[] values) : base(values) { } }
    public class AsnAbsentStateSetUserArgument : AsnSeq
    {
        public AsnAbsentState absentState;
        public AsnAbsentStateSetUserArgument(params object[] values) : base(values) { }
    }
    public class AsnAbsentStateSetUserResult : AsnSeq { public AsnAbsentStateSetUserResult(params object[] values) : base(values) { } }
    /// <summary>
    /// The fields are alphabetical, so bReadFlag comes first and u8sId last. stStart is a single
    /// AsnSystemTime with no end time. The three u8sContent fields and two u8sEndpoint fields are
    /// independent strings that are not validated here.
    /// </summary>
    public class AsnActivitiesSetEntry : AsnSeq
    {
        public Asn1Boolean bReadFlag; public Asn1Integer iFolder; public Asn1Integer iType; public AsnOptionalParameters optionalParams;
        public AsnSystemTime stStart; public Asn1UTF8String u8sContentASCII; public Asn1UTF8String u8sContentText;
        public Asn1UTF8String u8sContentURL; public Asn1UTF8String u8sEndpointText; public Asn1UTF8String u8sEndpointURL;
        public Asn1UTF8String u8sId;
        public AsnActivitiesSetEntry(params object[] values) : base(values) { }
    }
    /// <summary>
    /// These fields are not alphabetical: iOperation, u8sOwner, u8sDatasource, then activityList.
    /// new AsnActivitiesSetEntryListArgument(op, owner, source, list) maps in that order. Sorting
    /// the fields would move activityList to the front and swap owner and data source.
    /// </summary>
    public class AsnActivitiesSetEntryListArgument : AsnSeq
    {
        public Asn1Integer iOperation; public Asn1UTF8String u8sOwner; public Asn1UTF8String u8sDatasource;
        public SEQActivityList activityList;
        public AsnActivitiesSetEntryListArgument(params object[] values) : base(values) { }
    }
    public class AsnActivitiesSetEntryListResult : AsnSeq { public AsnActivitiesSetEntryListResult(params object[] values) : base(values) { } }
    /// <summary>
    /// iActivityVersion comes before u8sActivitySourceUID, so a positional call passes the version
    /// first. The unregister argument and AsnSetActivityContentPushArgument carry a field with the
    /// same UID name.
    /// </summary>
    public class AsnActivitySourceRegisterArgument : AsnSeq
    {
        public Asn1Integer iActivityVersion; public Asn1UTF8String u8sActivitySourceUID;
        public AsnActivitySourceRegisterArgument(params object[] values) : base(values) { }
    }
    public class AsnActivitySourceRegisterResult : AsnSeq { public AsnActivitySourceRegisterResult(params object[] values) : base(values) { } }
    public class AsnActivitySourceUnregisterArgument : AsnSeq
    {
        public Asn1UTF8String u8sActivitySourceUID;
        public AsnActivitySourceUnregisterArgument(params object[] values) : base(values) { }
    }
    /// <summary>
    /// The add, remove and set group-profile arguments each wrap one whole AsnGroupProfile and
    /// nothing else, so every one of them sends all fifteen profile fields.
    /// </summary>
    public class AsnAdminAddGroupProfileArgument : AsnSeq
    {
        public AsnGroupProfile groupProfile;
        public AsnAdminAddGroupProfileArgument(params object[] values) : base(values) { }
    }
    public class AsnAdminAddGroupProfileResult : AsnSeq { public AsnAdminAddGroupProfileResult(params object[] values) : base(values) { } }
    public class AsnAdminAddUserProfileArgument : AsnSeq
    {
        public AsnUserProfile userProfile;
        public AsnAdminAddUserProfileArgument(params object[] values) : base(values) { }
    }
    /// <summary>
    /// Declares no fields of its own. It inherits iErrorDetail, optionalParams and u8sErrorString
    /// from AsnRequestError and passes its constructor values to that class, so positional values
    /// fill those three fields in that order. The other AsnRequestError subclasses here work the
    /// same way.
    /// </summary>
    public class AsnAdminAddUserProfileError : AsnRequestError { public AsnAdminAddUserProfileError(params object[] values) : base(values) { } }
    public class AsnAdminAddUserProfileResult : AsnSeq { public AsnAdminAddUserProfileResult(params object[] values) : base(values) { } }
    /// <summary>
    /// iSearchFilter and u8sStringParameter are the only search inputs. The integer's values are
    /// not defined in this code, and the matches come back as an AsnGroupProfileList.
    /// </summary>
    public class AsnAdminFindGroupProfilesArgument : AsnSeq
    {
        public Asn1Integer iSearchFilter; public Asn1UTF8String u8sStringParameter;
        public AsnAdminFindGroupProfilesArgument(params object[] values) : base(values) { }
    }
    public class AsnAdminFindGroupProfilesResult : AsnSeq
    {
        public AsnGroupProfileList listGroupProfiles;
        public AsnAdminFindGroupProfilesResult(params object[] values) : base(values) { }
    }
    public class AsnAdminGetUserProfileArgument : AsnSeq
    {
        /// <summary>
        /// A CHOICE field, so exactly one of the two identifier alternatives is sent.
        /// </summary>
        public AsnAdminGetUserProfileArgument_identifier identifier;
        public AsnAdminGetUserProfileArgument(params object[] values) : base(values) { }
    }
    /// <summary>
    /// Both alternatives are Asn1UTF8String, so the element's type cannot tell them apart. Only the
    /// choice number, 1 or 2, records which kind of identifier was sent, and reading code must
    /// branch on that number, not on the element's type.
    /// </summary>
    public class AsnAdminGetUserProfileArgument_identifier : AsnChoiceBase
    {
        static readonly Type[] s_Alternatives = { typeof(Asn1UTF8String), typeof(Asn1UTF8String) };
        protected override Type[] Alternatives => s_Alternatives;
    }
    public class AsnAdminGetUserProfileError : AsnRequestError { public AsnAdminGetUserProfileError(params object[] values) : base(values) { } }
    public class AsnAdminGetUserProfileResult : AsnSeq
    {
        public AsnUserProfile userProfile;
        public AsnAdminGetUserProfileResult(params object[] values) : base(values) { }
    }
    /// <summary>
    /// Both filters are encoded as INTEGER, not BOOLEAN, so a bool value has to be turned into a
    /// number before it is assigned here.
    /// </summary>
    public class AsnAdminGetUserProfilesArgument : AsnSeq
    {
        public Asn1Integer iActiveUsersOnly; public Asn1Integer iFilterOnlineState;
        public AsnAdminGetUserProfilesArgument(params object[] values) : base(values) { }
    }
    public class AsnAdminGetUserProfilesError : AsnRequestError { public AsnAdminGetUserProfilesError(params object[] values) : base(values) { } }
    public class AsnAdminGetUserProfilesResult : AsnSeq
    {
        public AsnUserProfileList userProfiles;
        public AsnAdminGetUserProfilesResult(params object[] values) : base(values) { }
    }
    /// <summary>
    /// adminPassword sorts before u8sAdminUsername, so a positional call takes the password CHOICE
    /// first and the user name second.
    /// </summary>
    public class AsnAdminLoginArgument : AsnSeq
    {
        public AsnAdminLoginArgument_adminPassword adminPassword; public Asn1UTF8String u8sAdminUsername;
        public AsnAdminLoginArgument(params object[] values) : base(values) { }
    }
    /// <summary>
    /// A CHOICE with a single alternative. Set_u8sAdminPassword always selects choice 1, which is
    /// the only valid number for this type.
    /// </summary>
    public class AsnAdminLoginArgument_adminPassword : AsnChoiceBase
    {
        static readonly Type[] s_Alternatives = { typeof(Asn1UTF8String) };
        protected override Type[] Alternatives => s_Alternatives;
        public void Set_u8sAdminPassword(Asn1UTF8String value) { SetElement(1, value); }
    }
    public class AsnAdminLoginResult : AsnSeq
    {
        public AsnAdminLoginResult_resultEnum result;
        public AsnAdminLoginResult(params object[] values) : base(values) { }
    }
    /// <summary>
    /// ADMIN_LR_SUCCESSFUL is 0 and ADMIN_LR_INVALID_USER_CREDENTIALS is 1. A decoded value other
    /// than these matches neither constant, so testing for success means comparing with 0 rather
    /// than treating everything except 1 as success.
    /// </summary>
    public class AsnAdminLoginResult_resultEnum : Asn1Enumerated
    {
        public const int ADMIN_LR_SUCCESSFUL = 0;
        public const int ADMIN_LR_INVALID_USER_CREDENTIALS = 1;
        public AsnAdminLoginResult_resultEnum() { }
        public AsnAdminLoginResult_resultEnum(int value) : base(value) { }
    }
    public class AsnAdminRemoveGroupProfileArgument : AsnSeq
    {
        public AsnGroupProfile groupProfile;
        public AsnAdminRemoveGroupProfileArgument(params object[] values) : base(values) { }
    }
    public class AsnAdminRemoveGroupProfileResult : AsnSeq { public AsnAdminRemoveGroupProfileResult(params object[] values) : base(values) { } }
    public class AsnAdminRemoveUserProfileArgument : AsnSeq
    {
        public AsnOptionalParameters optionalParams; public AsnUserProfile userProfile;
        public AsnAdminRemoveUserProfileArgument(params object[] values) : base(values) { }
    }
    public class AsnAdminRemoveUserProfileError : AsnRequestError { public AsnAdminRemoveUserProfileError(params object[] values) : base(values) { } }
    public class AsnAdminRemoveUserProfileResult : AsnSeq { public AsnAdminRemoveUserProfileResult(params object[] values) : base(values) { } }
    public class AsnAdminSetGroupProfileArgument : AsnSeq
    {
        public AsnGroupProfile groupProfile;
        public AsnAdminSetGroupProfileArgument(params object[] values) : base(values) { }
    }
    public class AsnAdminSetGroupProfileResult : AsnSeq { public AsnAdminSetGroupProfileResult(params object[] values) : base(values) { } }
    /// <summary>
    /// Fifteen alphabetical fields, so stEnd comes before stStart and a positional call takes the
    /// end time first. iDuration is stored separately from the two times, and nothing here keeps
    /// the three consistent. bIsValid is a plain flag, and none of the other fields depend on it in
    /// this code.
    /// </summary>
    public class AsnAppointmentEntry : AsnSeq
    {
        public Asn1Boolean bAllDay; public Asn1Boolean bIsValid; public Asn1Integer iDuration; public Asn1Integer iImportance;
        public Asn1Integer iSensitivity; public Asn1Integer iStatus; public AsnOptionalParameters optionalParams;
        public AsnSystemTime stEnd; public AsnSystemTime stStart; public Asn1UTF8String u8sCategory; public Asn1UTF8String u8sDataSource;
        public Asn1UTF8String u8sEntryID; public Asn1UTF8String u8sOwner; public Asn1UTF8String u8sSubject; public Asn1UTF8String u8sText;
        public AsnAppointmentEntry(params object[] values) : base(values) { }
    }
    /// <summary>
    /// The get-actual and get-all appointment arguments have the same shape, a single owner string.
    /// Both results return a SEQAppointmentList, so only the operation in use tells them apart.
    /// </summary>
    public class AsnAppointmentGetActualEntryForUserArgument : AsnSeq
    {
        public Asn1UTF8String u8sOwner;
        public AsnAppointmentGetActualEntryForUserArgument(params object[] values) : base(values) { }
    }
    public class AsnAppointmentGetActualEntryForUserResult : AsnSeq
    {
        public SEQAppointmentList listAppointments;
        public AsnAppointmentGetActualEntryForUserResult(params object[] values) : base(values) { }
    }
    public class AsnAppointmentGetAllEntriesForUserArgument : AsnSeq
    {
        public Asn1UTF8String u8sOwner;
        public AsnAppointmentGetAllEntriesForUserArgument(params object[] values) : base(values) { }
    }
    public class AsnAppointmentGetAllEntriesForUserResult : AsnSeq
    {
        public SEQAppointmentList listAppointments;
        public AsnAppointmentGetAllEntriesForUserResult(params object[] values) : base(values) { }
    }
    public class AsnAppointmentRemoveEntryArgument : AsnSeq
    {
        public Asn1UTF8String u8sEntryID;
        public AsnAppointmentRemoveEntryArgument(params object[] values) : base(values) { }
    }
    public class AsnAppointmentRemoveEntryResult : AsnSeq { public AsnAppointmentRemoveEntryResult(params object[] values) : base(values) { } }
    /// <summary>
    /// Wraps one AsnAppointmentEntry. The list-based arguments below instead send many entries,
    /// together with an owner and a data source.
    /// </summary>
    public class AsnAppointmentSetEntryArgument : AsnSeq
    {
        public AsnAppointmentEntry appointment;
        public AsnAppointmentSetEntryArgument(params object[] values) : base(values) { }
    }
    /// <summary>
    /// Order is owner, data source, then the list. The series-entries argument below spells its
    /// second field u8sDataSource with a capital S but keeps it in the same position.
    /// </summary>
    public class AsnAppointmentSetEntryListArgument : AsnSeq
    {
        public Asn1UTF8String u8sOwner; public Asn1UTF8String u8sDatasource; public SEQAppointmentList appointmentList;
        public AsnAppointmentSetEntryListArgument(params object[] values) : base(values) { }
    }
    public class AsnAppointmentSetEntryListResult : AsnSeq { public AsnAppointmentSetEntryListResult(params object[] values) : base(values) { } }
    public class AsnAppointmentSetEntryResult : AsnSeq { public AsnAppointmentSetEntryResult(params object[] values) : base(values) { } }
    public class AsnAppointmentSetSeriesEntriesListArgument : AsnSeq
    {
        public Asn1UTF8String u8sOwner; public Asn1UTF8String u8sDataSource; public SEQAppointmentList appointmentList;
        public AsnAppointmentSetSeriesEntriesListArgument(params object[] values) : base(values) { }
    }
    public class AsnAppointmentSetSeriesEntriesListResult : AsnSeq { public AsnAppointmentSetSeriesEntriesListResult(params object[] values) : base(values) { } }
    /// <summary>
    /// The fields are alphabetical, so optionalParams is second, between iRegisterType and the
    /// three strings. A positional call needs a value in that slot before it can reach u8sDeviceID,
    /// u8sPushChannelID and u8sPushID.
    /// </summary>
    public class AsnAppsRegisterPushArgument : AsnSeq
    {
        public Asn1Integer iRegisterType; public AsnOptionalParameters optionalParams; public Asn1UTF8String u8sDeviceID;
        public Asn1UTF8String u8sPushChannelID; public Asn1UTF8String u8sPushID;
        public AsnAppsRegisterPushArgument(params object[] values) : base(values) { }
    }
    public class AsnAppsRegisterPushResult : AsnSeq { public AsnAppsRegisterPushResult(params object[] values) : base(values) { } }
    /// <summary>
    /// The three logon authentication forms are numbered in s_Alternatives order. Set_simple
    /// selects choice 1, Set_simplecrypt choice 2 and Set_winuser choice 3. Each setter's number
    /// must stay equal to its type's position, or the choice would be labelled wrongly on the wire.
    /// </summary>
    public class AsnAuthenticationChoice : AsnChoiceBase
    {
        static readonly Type[] s_Alternatives = { typeof(AsnAuthenticationSimple), typeof(AsnAuthenticationSimpleCrypt), typeof(AsnAuthenticationWinuser) };
        protected override Type[] Alternatives => s_Alternatives;
        public void Set_simple(AsnAuthenticationSimple value) { SetElement(1, value); }
        public void Set_simplecrypt(AsnAuthenticationSimpleCrypt value) { SetElement(2, value); }
        public void Set_winuser(AsnAuthenticationWinuser value) { SetElement(3, value); }
    }
    /// <summary>
    /// User name first, then password, which is not alphabetical, so a positional call must pass
    /// them in this order. Both are sent as UTF-8 text.
    /// </summary>
    public class AsnAuthenticationSimple : AsnSeq
    {
        public Asn1UTF8String u8sUserName; public Asn1UTF8String u8sPassword;
        public AsnAuthenticationSimple(params object[] values) : base(values) { }
    }
    /// <summary>
    /// Same two-field layout as AsnAuthenticationSimple, but the second field is
    /// u8sPasswordCrypted. How that value is produced is not part of this code.
    /// </summary>
    public class AsnAuthenticationSimpleCrypt : AsnSeq
    {
        public Asn1UTF8String u8sUserName; public Asn1UTF8String u8sPasswordCrypted;
        public AsnAuthenticationSimpleCrypt(params object[] values) : base(values) { }
    }
    /// <summary>
    /// Sends the user name both as is and as u8sUserNameCrypted, in that order.
    /// </summary>
    public class AsnAuthenticationWinuser : AsnSeq
    {
        public Asn1UTF8String u8sUserName; public Asn1UTF8String u8sUserNameCrypted;
        public AsnAuthenticationWinuser(params object[] values) : base(values) { }
    }
    /// <summary>
    /// Field for field identical to AsnClientCapabilitiesEntry, but a separate class.
    /// AsnClientCapabilitiesList holds these and AsnClientCapabilitiesEntryList holds the others,
    /// so an instance of one cannot go into the other's list. osXMLContent is raw bytes, and no
    /// character encoding is applied here.
    /// </summary>
    public class AsnClientCapabilities : AsnSeq
    {
        public AsnOptionalParameters optionalParams; public Asn1OctetString osXMLContent; public Asn1UTF8String u8sContactID;
        public AsnClientCapabilities(params object[] values) : base(values) { }
    }
    public class AsnClientCapabilitiesChangedArgument : AsnSeq
    {
        /// <summary>
        /// Several contacts' capabilities can change in one notification, since listCapabilities is
        /// a list.
        /// </summary>
        public AsnClientCapabilitiesList listCapabilities; public AsnOptionalParameters optionalParams;
        public AsnClientCapabilitiesChangedArgument(params object[] values) : base(values) { }
    }
    public class AsnClientCapabilitiesEntry : AsnSeq
    {
        public AsnOptionalParameters optionalParams; public Asn1OctetString osXMLContent; public Asn1UTF8String u8sContactID;
        public AsnClientCapabilitiesEntry(params object[] values) : base(values) { }
    }
    public class AsnClientCapabilitiesEntryList : AsnList<AsnClientCapabilitiesEntry>
    {
        public AsnClientCapabilitiesEntryList(params object[] values) : base(values) { }
    }
    public class AsnClientCapabilitiesList : AsnList<AsnClientCapabilities> { public AsnClientCapabilitiesList(params object[] values) : base(values) { } }
    /// <summary>
    /// Each ID is wrapped in its own one-field AsnContactID sequence, not in a UTF8StringList.
    /// Closing two contacts therefore encodes a SEQUENCE OF two SEQUENCEs, each holding one string.
    /// </summary>
    public class AsnCloseContactsArgument : AsnSeq
    {
        public AsnContactIDs seqContactIDs;
        public AsnCloseContactsArgument(params object[] values) : base(values) { }
    }
    /// <summary>
    /// iResult and u8sComment come back together. The integer's values are not defined here.
    /// </summary>
    public class AsnCloseContactsResult : AsnSeq
    {
        public Asn1Integer iResult; public Asn1UTF8String u8sComment;
        public AsnCloseContactsResult(params object[] values) : base(values) { }
    }
    /// <summary>
    /// The fields are alphabetical, so u8sPassword comes before u8sUsername. listURIs is a list, so
    /// several server URIs share one iType, one TTL and one credential pair.
    /// </summary>
    public class AsnConfigSTUNandTURN : AsnSeq
    {
        public Asn1Integer iTTLSeconds; public Asn1Integer iType; public UTF8StringList listURIs;
        public AsnOptionalParameters optionalParams; public Asn1UTF8String u8sPassword; public Asn1UTF8String u8sUsername;
        public AsnConfigSTUNandTURN(params object[] values) : base(values) { }
    }
    public class AsnConfigSTUNandTURNList : AsnList<AsnConfigSTUNandTURN> { public AsnConfigSTUNandTURNList(params object[] values) : base(values) { } }
    /// <summary>
    /// The full contact record: presence, absent state, custom note, next and current appointments,
    /// remote contact details, property bag and phone lines, in thirteen alphabetical fields. The
    /// ID is last and spelled u8sContactId with a lower-case d. It is the ownContact of
    /// AsnLogonResult and the element type of AsnContactList.
    /// </summary>
    public class AsnContact : AsnSeq
    {
        public AsnAbsentState asnAbsentState; public AsnCustomNote asnCustomNote; public AsnAppointmentEntry asnNextAppointment;
        public AsnNetDatabaseContact asnRemoteContact; public AsnUserPropertyBag asnUserPropertyBag;
        public Asn1Integer iContactFeatureSet; public Asn1Integer iMonitorAccessRights; public Asn1Integer iPresenceState;
        public Asn1Integer iStaticRights; public AsnOptionalParameters optionalParams; public SEQAppointmentList seqActualAppointments;
        public AsnContactPhoneLineList seqPhoneLines; public Asn1UTF8String u8sContactId;
        public AsnContact(params object[] values) : base(values) { }
    }
    /// <summary>
    /// contactID is a UTF-8 string and sorts first. The absent interval uses utcAbsentEndTime and
    /// utcAbsentStartTime, with end before start, where AsnAbsentState uses stTimeFrom and
    /// stTimeTo. The two absent-state shapes are not interchangeable.
    /// </summary>
    public class AsnContactAbsentState : AsnSeq
    {
        public Asn1UTF8String contactID; public Asn1Integer iPresenceState; public AsnOptionalParameters optionalParams;
        public Asn1UTF8String u8sAbsentMessage; public Asn1UTF8String u8sAbsentReason; public AsnSystemTime utcAbsentEndTime;
        public AsnSystemTime utcAbsentStartTime;
        public AsnContactAbsentState(params object[] values) : base(values) { }
    }
    /// <summary>
    /// Carries both the current appointments list and the single next appointment, plus presence.
    /// The two appointment fields are independent, and nothing here links them.
    /// </summary>
    public class AsnContactAppointmentState : AsnSeq
    {
        public SEQAppointmentList appointmentEntryList; public AsnAppointmentEntry asnNextAppointment; public Asn1UTF8String contactID;
        public Asn1Integer iPresenceState; public AsnOptionalParameters optionalParams;
        public AsnContactAppointmentState(params object[] values) : base(values) { }
    }
    /// <summary>
    /// Seventeen alphabetical fields, fewer than AsnCtiCallInformation and in a different order, so
    /// the two types cannot be mapped position by position. AsnUpdateMyCallInformationArgument
    /// derives from this class and so has the same seventeen fields.
    /// </summary>
    public class AsnContactCallInformation : AsnSeq
    {
        public Asn1Boolean bConferenceCtlr; public Asn1Boolean bInternal; public Asn1Boolean bOutbound; public Asn1Boolean bPrivate;
        public Asn1Integer iCallRecordingState; public Asn1Integer iCallState; public Asn1Integer iDisconnectedReason;
        public Asn1Integer iFeatures; public Asn1Integer iPresenceState; public AsnOptionalParameters optionalParams;
        public AsnNetDatabaseContact pRemoteContact; public Asn1UTF8String pu8sRedirectingNumber; public Asn1UTF8String u8sCharging;
        public Asn1UTF8String u8sConnectionID; public Asn1UTF8String u8sContactChangedId; public Asn1UTF8String u8sCurrentNumberSC;
        public Asn1UTF8String u8sLinePhoneNumber;
        public AsnContactCallInformation(params object[] values) : base(values) { }
    }
    /// <summary>
    /// The field is named callinfo here, in lower case, while the CTI line notification uses
    /// callinformation.
    /// </summary>
    public class AsnContactCallInformationChangedArgument : AsnSeq
    {
        public AsnContactCallInformation callinfo; public Asn1UTF8String contactID; public Asn1Integer iPresenceState;
        public AsnOptionalParameters optionalParams;
        public AsnContactCallInformationChangedArgument(params object[] values) : base(values) { }
    }
    public class AsnContactCallInformationList : AsnList<AsnContactCallInformation>
    {
        public AsnContactCallInformationList(params object[] values) : base(values) { }
    }
    public class AsnContactID : AsnSeq { public Asn1UTF8String u8sContactID; public AsnContactID(params object[] values) : base(values) { } }
    public class AsnContactIDs : AsnList<AsnContactID> { public AsnContactIDs(params object[] values) : base(values) { } }
    public class AsnContactList : AsnList<AsnContact> { public AsnContactList(params object[] values) : base(values) { } }
    /// <summary>
    /// Declares nothing of its own. It has exactly the fields of AsnNotifyLineForwardStateArgument
    /// and passes its constructor values to that class, so it is built and filled the same way and
    /// differs only in type.
    /// </summary>
    public class AsnContactPhoneForwardStateChangedArgument : AsnNotifyLineForwardStateArgument
    {
        public AsnContactPhoneForwardStateChangedArgument(params object[] values) : base(values) { }
    }
    /// <summary>
    /// iState is Asn1Enumerated while iType is Asn1Integer, so the two use different BER tags even
    /// though both hold small numbers. seqCalls and seqLineForwards nest the line's calls and
    /// forwards, so one line object carries its full current state.
    /// </summary>
    public class AsnContactPhoneLine : AsnSeq
    {
        public Asn1Boolean bDoNotDisturb; public Asn1Enumerated iState; public Asn1Integer iType;
        public AsnOptionalParameters optionalParams; public AsnContactCallInformationList seqCalls;
        public AsnLineForwardList seqLineForwards; public Asn1UTF8String u8sDescriptor; public Asn1UTF8String u8sLinePhoneNumber;
        public Asn1UTF8String u8sNumber;
        public AsnContactPhoneLine(params object[] values) : base(values) { }
    }
    public class AsnContactPhoneLineList : AsnList<AsnContactPhoneLine> { public AsnContactPhoneLineList(params object[] values) : base(values) { } }
    /// <summary>
    /// Closes a search by the client's own search number. The same iClientSearchId value appears,
    /// as iClientSearchID, in the status request and result entries.
    /// </summary>
    public class AsnContactSearchCloseArgument : AsnSeq
    {
        public Asn1Integer iClientSearchId;
        public AsnContactSearchCloseArgument(params object[] values) : base(values) { }
    }
    public class AsnContactSearchCloseResult : AsnSeq { public AsnContactSearchCloseResult(params object[] values) : base(values) { } }
    /// <summary>
    /// One search criterion: iEType states the kind and u8sValue the text. The kind values are not
    /// defined in this code.
    /// </summary>
    public class AsnContactStatusParameter : AsnSeq
    {
        public Asn1Integer iEType; public Asn1UTF8String u8sValue;
        public AsnContactStatusParameter(params object[] values) : base(values) { }
    }
    public class AsnContactStatusRequestArgument : AsnSeq
    {
        public SEQContactStatusRequest request;
        public AsnContactStatusRequestArgument(params object[] values) : base(values) { }
    }
    /// <summary>
    /// bActivateNotify, iClientRowID and iClientSearchID come first. listDeactivateNotify is a
    /// SEQUENCE OF INTEGER and listSearchParameter a SEQUENCE OF AsnContactStatusParameter.
    /// AsnContactStatusResultEntry carries fields of the same two ID names.
    /// </summary>
    public class AsnContactStatusRequestEntry : AsnSeq
    {
        public Asn1Boolean bActivateNotify; public Asn1Integer iClientRowID; public Asn1Integer iClientSearchID;
        public SEQInteger listDeactivateNotify; public SEQContactStatusParameter listSearchParameter;
        public AsnContactStatusRequestEntry(params object[] values) : base(values) { }
    }
    /// <summary>
    /// iCount is a separate field, and nothing here ties it to the number of entries in
    /// listStatusResult.
    /// </summary>
    public class AsnContactStatusRequestResult : AsnSeq
    {
        public Asn1Integer iCount; public Asn1Integer iResult; public AsnContactStatusResultEntryList listStatusResult;
        public AsnContactStatusRequestResult(params object[] values) : base(values) { }
    }
    public class AsnContactStatusResultEntry : AsnSeq
    {
        public Asn1Integer iClientRowID; public Asn1Integer iClientSearchID; public Asn1Integer iPresenceState;
        public Asn1UTF8String u8sContactID;
        public AsnContactStatusResultEntry(params object[] values) : base(values) { }
    }
    public class AsnContactStatusResultEntryList : AsnList<AsnContactStatusResultEntry>
    {
        public AsnContactStatusResultEntryList(params object[] values) : base(values) { }
    }
    /// <summary>
    /// filter comes before bOverviewOnly, which is not alphabetical, so a positional call passes
    /// the filter first.
    /// </summary>
    public class AsnConversationGetLogArgument : AsnSeq
    {
        public AsnConversationLogFilter filter; public Asn1Boolean bOverviewOnly;
        public AsnConversationGetLogArgument(params object[] values) : base(values) { }
    }
    public class AsnConversationGetLogResult : AsnSeq
    {
        public AsnConversationLogList logList;
        public AsnConversationGetLogResult(params object[] values) : base(values) { }
    }
    public class AsnConversationGetUnreadArgument : AsnSeq { public AsnConversationGetUnreadArgument(params object[] values) : base(values) { } }
    /// <summary>
    /// iUnreadMessages and the ID list are independent fields; the count is not derived from the
    /// list here.
    /// </summary>
    public class AsnConversationGetUnreadResult : AsnSeq
    {
        public Asn1Integer iUnreadMessages; public UTF8StringList u8slistConversationIDs;
        public AsnConversationGetUnreadResult(params object[] values) : base(values) { }
    }
    /// <summary>
    /// allParties and lastParties use the same list type, so only the field position tells them
    /// apart. iUnreadMessages sits between them because of the alphabetical order.
    /// </summary>
    public class AsnConversationLog : AsnSeq
    {
        public AsnConversationPartyList allParties; public Asn1Integer iUnreadMessages; public AsnConversationPartyList lastParties;
        public AsnConversationMessageList messages; public Asn1UTF8String u8sConversationID;
        public AsnConversationLog(params object[] values) : base(values) { }
    }
    /// <summary>
    /// The fields are alphabetical, so stTimeEnd comes before stTimeStart and a positional call
    /// takes the end time first. The three booleans come first in the order
    /// bAppendAnyUnreadMessage, bAppendOnlineConversationsMatchingConversationIDs, bOnlyUnread.
    /// </summary>
    public class AsnConversationLogFilter : AsnSeq
    {
        public Asn1Boolean bAppendAnyUnreadMessage; public Asn1Boolean bAppendOnlineConversationsMatchingConversationIDs;
        public Asn1Boolean bOnlyUnread; public AsnSystemTime stTimeEnd; public AsnSystemTime stTimeStart; public Asn1UTF8String u8sFilter;
        public UTF8StringList u8slistConversationIDs;
        public AsnConversationLogFilter(params object[] values) : base(values) { }
    }
    public class AsnConversationLogList : AsnList<AsnConversationLog> { public AsnConversationLogList(params object[] values) : base(values) { } }
    /// <summary>
    /// Each message carries its own u8sConversationID, so a message list can be split by
    /// conversation without its enclosing AsnConversationLog.
    /// </summary>
    public class AsnConversationMessage : AsnSeq
    {
        public Asn1Integer iMessageEvent; public AsnConversationParty senderParty; public AsnSystemTime stTimeSent;
        public Asn1UTF8String u8sConversationID; public Asn1UTF8String u8sMessageBody; public Asn1UTF8String u8sMessageID;
        public AsnConversationMessage(params object[] values) : base(values) { }
    }
    public class AsnConversationMessageList : AsnList<AsnConversationMessage> { public AsnConversationMessageList(params object[] values) : base(values) { } }
    public class AsnConversationMessageResult : AsnSeq { public AsnConversationMessageResult(params object[] values) : base(values) { } }
    /// <summary>
    /// iAddressType states how u8sAddress is to be read. Its values are not defined in this code.
    /// </summary>
    public class AsnConversationParty : AsnSeq
    {
        public Asn1Boolean bConversationAdmin; public Asn1Integer iAddressType; public Asn1UTF8String u8sAddress;
        public Asn1UTF8String u8sContactID; public Asn1UTF8String u8sDisplayName;
        public AsnConversationParty(params object[] values) : base(values) { }
    }
    public class AsnConversationPartyList : AsnList<AsnConversationParty> { public AsnConversationPartyList(params object[] values) : base(values) { } }
    /// <summary>
    /// senderParty is a single party while receiverParties is a list. u8slistIDs is a plain string
    /// list whose entries this code does not define.
    /// </summary>
    public class AsnConversationStatus : AsnSeq
    {
        public Asn1Integer iStatusEvent; public AsnConversationPartyList receiverParties; public AsnConversationParty senderParty;
        public AsnSystemTime stTimeSent; public Asn1UTF8String u8sConversationID; public UTF8StringList u8slistIDs;
        public AsnConversationStatus(params object[] values) : base(values) { }
    }
    public class AsnConversationStatusArgument : AsnSeq
    {
        public AsnConversationStatusList statusList; public AsnOptionalParameters optionalParams;
        public AsnConversationStatusArgument(params object[] values) : base(values) { }
    }
    public class AsnConversationStatusList : AsnList<AsnConversationStatus> { public AsnConversationStatusList(params object[] values) : base(values) { } }
    public class AsnConversationStatusResult : AsnSeq { public AsnConversationStatusResult(params object[] values) : base(values) { } }
    public class AsnCtiAnswerCallArgument : AsnSeq
    {
        public Asn1UTF8String u8sConnectionId;
        public AsnCtiAnswerCallArgument(params object[] values) : base(values) { }
    }
    public class AsnCtiAnswerCallResult : AsnSeq { public AsnCtiAnswerCallResult(params object[] values) : base(values) { } }
    /// <summary>
    /// Pairs a feature bitmask integer with one connection. A line notification reports several of
    /// them through AsnCtiCallFeatureList.
    /// </summary>
    public class AsnCtiCallFeature : AsnSeq
    {
        public Asn1Integer iFeatures; public AsnOptionalParameters optionalParams; public Asn1UTF8String u8sConnectionID;
        public AsnCtiCallFeature(params object[] values) : base(values) { }
    }
    public class AsnCtiCallFeatureList : AsnList<AsnCtiCallFeature> { public AsnCtiCallFeatureList(params object[] values) : base(values) { } }
    /// <summary>
    /// Twenty-nine alphabetical fields. The three timestamps therefore come last in the order
    /// connected, created, disconnected, not in time order. Four of the fields are full
    /// AsnNetDatabaseContact records of fifty-seven fields each, so one instance can hold a large
    /// tree. With this many fields, assigning by name is the practical way to build it.
    /// </summary>
    public class AsnCtiCallInformation : AsnSeq
    {
        public Asn1Boolean bCallerIDBlocked; public Asn1Boolean bConferenceCtlr; public Asn1Boolean bInternal;
        public Asn1Boolean bIsUnknownHoldContact; public Asn1Boolean bOutbound; public Asn1Integer iCallRecordingState;
        public Asn1Integer iCallState; public Asn1Integer iCallType; public Asn1Integer iDisconnectedReason; public Asn1Integer iFeatures;
        public Asn1Integer iRemoteContactSource; public AsnOptionalParameters optionalParams; public AsnNetDatabaseContact pHoldContact;
        public AsnNetDatabaseContact pLocalContact; public AsnNetDatabaseContact pRedirectingContact;
        public AsnNetDatabaseContact pRemoteContact; public AsnProjectPinRule projectPinRule; public Asn1UTF8String pu8sHoldNumberSC;
        public Asn1UTF8String pu8sRedirectingNumber; public Asn1UTF8String u8sConferenceCtlrID; public Asn1UTF8String u8sConnectionID;
        public Asn1UTF8String u8sLinePhoneNumber; public Asn1UTF8String u8sLocalNumberSC; public Asn1UTF8String u8sNote;
        public Asn1UTF8String u8sRemoteNumberSC; public Asn1UTF8String u8sTrackerID; public AsnSystemTime utcCallConnected;
        public AsnSystemTime utcCallCreated; public AsnSystemTime utcCallDisconnected;
        public AsnCtiCallInformation(params object[] values) : base(values) { }
    }
    public class AsnCtiCallInformationList : AsnList<AsnCtiCallInformation> { public AsnCtiCallInformationList(params object[] values) : base(values) { } }
    public class AsnCtiCompleteCallArgument : AsnSeq
    {
        public Asn1UTF8String u8sConnectionId;
        public AsnCtiCompleteCallArgument(params object[] values) : base(values) { }
    }
    public class AsnCtiCompleteCallResult : AsnSeq { public AsnCtiCompleteCallResult(params object[] values) : base(values) { } }
    /// <summary>
    /// The conference and merge-calls arguments have the same two connection IDs in the same order,
    /// but they are separate classes, and one cannot be sent where the other is expected.
    /// </summary>
    public class AsnCtiConferenceArgument : AsnSeq
    {
        public Asn1UTF8String u8sConnectionId1; public Asn1UTF8String u8sConnectionId2;
        public AsnCtiConferenceArgument(params object[] values) : base(values) { }
    }
    public class AsnCtiConferenceResult : AsnSeq { public AsnCtiConferenceResult(params object[] values) : base(values) { } }
    /// <summary>
    /// The order is connection, dial mode, reserved integer, then digits, which is not
    /// alphabetical. new AsnCtiDialDigitsArgument(conn, mode, 0, "123") puts the digits fourth.
    /// </summary>
    public class AsnCtiDialDigitsArgument : AsnSeq
    {
        public Asn1UTF8String u8sConnectionID; public Asn1Integer iDialMode; public Asn1Integer iReserved;
        public Asn1UTF8String u8sDigits;
        public AsnCtiDialDigitsArgument(params object[] values) : base(values) { }
    }
    public class AsnCtiDialDigitsResult : AsnSeq { public AsnCtiDialDigitsResult(params object[] values) : base(values) { } }
    public class AsnCtiDropCallArgument : AsnSeq { public Asn1UTF8String u8sConnectionId; public AsnCtiDropCallArgument(params object[] values) : base(values) { } }
    public class AsnCtiDropCallResult : AsnSeq { public AsnCtiDropCallResult(params object[] values) : base(values) { } }
    /// <summary>
    /// Both fields are integers. iAttachChangeNotify is sent as a number, not as a BOOLEAN.
    /// </summary>
    public class AsnCtiEnumPhoneLinesArgument : AsnSeq
    {
        public Asn1Integer iTypeOfLines; public Asn1Integer iAttachChangeNotify;
        public AsnCtiEnumPhoneLinesArgument(params object[] values) : base(values) { }
    }
    /// <summary>
    /// An Asn1Enumerated with no named values declared here. The number is read directly, and the
    /// int constructor sets it when building one.
    /// </summary>
    public class AsnCtiEnumPhoneLinesError : Asn1Enumerated
    {
        public AsnCtiEnumPhoneLinesError() { }
        public AsnCtiEnumPhoneLinesError(int value) : base(value) { }
    }
    public class AsnCtiEnumPhoneLinesResult : AsnSeq
    {
        public AsnCtiLineInfoList seqLines;
        public AsnCtiEnumPhoneLinesResult(params object[] values) : base(values) { }
    }
    /// <summary>
    /// bHold comes before u8sConnectionID, so the flag is the first positional value.
    /// </summary>
    public class AsnCtiHoldArgument : AsnSeq
    {
        public Asn1Boolean bHold; public Asn1UTF8String u8sConnectionID;
        public AsnCtiHoldArgument(params object[] values) : base(values) { }
    }
    public class AsnCtiHoldResult : AsnSeq { public AsnCtiHoldResult(params object[] values) : base(values) { } }
    public class AsnCtiLineInfo : AsnSeq
    {
        public AsnOptionalParameters optionalParams; public Asn1UTF8String u8sLinePhoneNumber;
        public AsnCtiLineInfo(params object[] values) : base(values) { }
    }
    public class AsnCtiLineInfoList : AsnList<AsnCtiLineInfo> { public AsnCtiLineInfoList(params object[] values) : base(values) { } }
    public class AsnCtiLineMonitorStartArgument : AsnSeq
    {
        public Asn1UTF8String u8sLinePhoneNumber;
        public AsnCtiLineMonitorStartArgument(params object[] values) : base(values) { }
    }
    public class AsnCtiLineMonitorStartError : Asn1Enumerated
    {
        public AsnCtiLineMonitorStartError() { }
        public AsnCtiLineMonitorStartError(int value) : base(value) { }
    }
    /// <summary>
    /// Returns u8sMonitorCrossRefID. The stop argument spells its field u8sMonitorCrossRefId with a
    /// lower-case d, and the conference and add/remove notifications call theirs
    /// u8sLineMonitorCrossRefID.
    /// </summary>
    public class AsnCtiLineMonitorStartResult : AsnSeq
    {
        public Asn1UTF8String u8sMonitorCrossRefID;
        public AsnCtiLineMonitorStartResult(params object[] values) : base(values) { }
    }
    public class AsnCtiLineMonitorStopArgument : AsnSeq
    {
        public Asn1UTF8String u8sMonitorCrossRefId;
        public AsnCtiLineMonitorStopArgument(params object[] values) : base(values) { }
    }
    public class AsnCtiLineMonitorStopError : Asn1Enumerated
    {
        public AsnCtiLineMonitorStopError() { }
        public AsnCtiLineMonitorStopError(int value) : base(value) { }
    }
    public class AsnCtiLineMonitorStopResult : AsnSeq { public AsnCtiLineMonitorStopResult(params object[] values) : base(values) { } }
    /// <summary>
    /// The line comes first, then bSwitch as a BOOLEAN, while the matching notification reports
    /// iDoNotDisturb as an INTEGER.
    /// </summary>
    public class AsnCtiLineSetDoNotDisturbArgument : AsnSeq
    {
        public Asn1UTF8String u8sLinePhoneNumber; public Asn1Boolean bSwitch;
        public AsnCtiLineSetDoNotDisturbArgument(params object[] values) : base(values) { }
    }
    public class AsnCtiLineSetDoNotDisturbError : Asn1Enumerated
    {
        public AsnCtiLineSetDoNotDisturbError() { }
        public AsnCtiLineSetDoNotDisturbError(int value) : base(value) { }
    }
    public class AsnCtiLineSetDoNotDisturbResult : AsnSeq { public AsnCtiLineSetDoNotDisturbResult(params object[] values) : base(values) { } }
    public class AsnCtiLineSetRemoteOfficeArgument : AsnSeq
    {
        public Asn1UTF8String u8sLinePhoneNumber; public AsnRemoteOfficeState remoteOfficeState;
        public AsnCtiLineSetRemoteOfficeArgument(params object[] values) : base(values) { }
    }
    public class AsnCtiLineSetRemoteOfficeError : Asn1Enumerated
    {
        public AsnCtiLineSetRemoteOfficeError() { }
        public AsnCtiLineSetRemoteOfficeError(int value) : base(value) { }
    }
    public class AsnCtiLineSetRemoteOfficeResult : AsnSeq { public AsnCtiLineSetRemoteOfficeResult(params object[] values) : base(values) { } }
    /// <summary>
    /// From line, then target number, then iFormatNumber. The pickup, redirect and setup-conference
    /// arguments also end with iFormatNumber.
    /// </summary>
    public class AsnCtiMakeCallArgument : AsnSeq
    {
        public Asn1UTF8String u8sFromLinePhoneNumber; public Asn1UTF8String u8sToPhoneNumber; public Asn1Integer iFormatNumber;
        public AsnCtiMakeCallArgument(params object[] values) : base(values) { }
    }
    public class AsnCtiMakeCallError : Asn1Enumerated { public AsnCtiMakeCallError() { } public AsnCtiMakeCallError(int value) : base(value) { } }
    /// <summary>
    /// The connection ID of the new call is its only field.
    /// </summary>
    public class AsnCtiMakeCallResult : AsnSeq { public Asn1UTF8String u8sConnectionID; public AsnCtiMakeCallResult(params object[] values) : base(values) { } }
    public class AsnCtiMergeCallsArgument : AsnSeq
    {
        public Asn1UTF8String u8sConnectionId1; public Asn1UTF8String u8sConnectionId2;
        public AsnCtiMergeCallsArgument(params object[] values) : base(values) { }
    }
    public class AsnCtiMergeCallsResult : AsnSeq { public AsnCtiMergeCallsResult(params object[] values) : base(values) { } }
    /// <summary>
    /// The fields are alphabetical. The remote contact is a full AsnNetDatabaseContact, and
    /// bHideMyCallerID is a BOOLEAN. AsnAVMakeCallArgument and AsnAVNewCallArgument both nest this
    /// type.
    /// </summary>
    public class AsnCtiNewCallParams : AsnSeq
    {
        public AsnNetDatabaseContact asnRemoteContact; public Asn1Boolean bHideMyCallerID; public AsnOptionalParameters optionalParams;
        public AsnProjectPinRule projectPinRule;
        public AsnCtiNewCallParams(params object[] values) : base(values) { }
    }
    /// <summary>
    /// Conference created and destroyed share this shape: the controller's call information plus a
    /// list for the members, along with the line and its cross-reference ID.
    /// </summary>
    public class AsnCtiNotifyConferenceCreatedArgument : AsnSeq
    {
        public AsnCtiCallInformation conferenceControllerCallInfo; public AsnCtiCallInformationList conferenceMemberCallInfoList;
        public AsnOptionalParameters optionalParams; public Asn1UTF8String u8sLineMonitorCrossRefID;
        public Asn1UTF8String u8sLinePhoneNumber;
        public AsnCtiNotifyConferenceCreatedArgument(params object[] values) : base(values) { }
    }
    public class AsnCtiNotifyConferenceDestroyedArgument : AsnSeq
    {
        public AsnCtiCallInformation conferenceControllerCallInfo; public AsnCtiCallInformationList conferenceMemberCallInfoList;
        public AsnOptionalParameters optionalParams; public Asn1UTF8String u8sLineMonitorCrossRefID;
        public Asn1UTF8String u8sLinePhoneNumber;
        public AsnCtiNotifyConferenceDestroyedArgument(params object[] values) : base(values) { }
    }
    /// <summary>
    /// Party added and removed carry one member's call information instead of a list, otherwise
    /// matching the created/destroyed layout.
    /// </summary>
    public class AsnCtiNotifyConferencePartyAddedArgument : AsnSeq
    {
        public AsnCtiCallInformation conferenceControllerCallInfo; public AsnCtiCallInformation conferenceMemberCallInfo;
        public AsnOptionalParameters optionalParams; public Asn1UTF8String u8sLineMonitorCrossRefID;
        public Asn1UTF8String u8sLinePhoneNumber;
        public AsnCtiNotifyConferencePartyAddedArgument(params object[] values) : base(values) { }
    }
    public class AsnCtiNotifyConferencePartyRemovedArgument : AsnSeq
    {
        public AsnCtiCallInformation conferenceControllerCallInfo; public AsnCtiCallInformation conferenceMemberCallInfo;
        public AsnOptionalParameters optionalParams; public Asn1UTF8String u8sLineMonitorCrossRefID;
        public Asn1UTF8String u8sLinePhoneNumber;
        public AsnCtiNotifyConferencePartyRemovedArgument(params object[] values) : base(values) { }
    }
    /// <summary>
    /// addremove is a plain integer whose values are not defined here. lineInfo comes with it, so
    /// the affected line's details travel with the event.
    /// </summary>
    public class AsnCtiNotifyLineAddRemoveArgument : AsnSeq
    {
        public Asn1Integer addremove; public AsnCtiLineInfo lineInfo; public AsnOptionalParameters optionalParams;
        public Asn1UTF8String u8sLineMonitorCrossRefID; public Asn1UTF8String u8sLinePhoneNumber;
        public AsnCtiNotifyLineAddRemoveArgument(params object[] values) : base(values) { }
    }
    public class AsnCtiNotifyLineCallFeaturesChangedArgument : AsnSeq
    {
        public AsnCtiCallFeatureList callFeaturesList; public AsnOptionalParameters optionalParams;
        public Asn1UTF8String u8sLineMonitorCrossRefID; public Asn1UTF8String u8sLinePhoneNumber;
        public AsnCtiNotifyLineCallFeaturesChangedArgument(params object[] values) : base(values) { }
    }
    /// <summary>
    /// reason is a plain integer, and the full AsnCtiCallInformation comes with it, so each change
    /// carries the call's whole current record.
    /// </summary>
    public class AsnCtiNotifyLineCallInformationChangedArgument : AsnSeq
    {
        public AsnCtiCallInformation callinformation; public AsnOptionalParameters optionalParams; public Asn1Integer reason;
        public Asn1UTF8String u8sLinePhoneNumber; public Asn1UTF8String u8sMonitorCrossRefID;
        public AsnCtiNotifyLineCallInformationChangedArgument(params object[] values) : base(values) { }
    }
    /// <summary>
    /// Reports the do-not-disturb state as an INTEGER, while AsnCtiLineSetDoNotDisturbArgument sets
    /// it with a BOOLEAN.
    /// </summary>
    public class AsnCtiNotifyLineDoNotDisturbChangedArgument : AsnSeq
    {
        public Asn1Integer iDoNotDisturb; public AsnOptionalParameters optionalParams; public Asn1UTF8String u8sLinePhoneNumber;
        public Asn1UTF8String u8sMonitorCrossRefID;
        public AsnCtiNotifyLineDoNotDisturbChangedArgument(params object[] values) : base(values) { }
    }
    /// <summary>
    /// A forwarding change sends the whole forward list for the line, not only the entry that
    /// changed.
    /// </summary>
    public class AsnCtiNotifyLineForwardingChangedArgument : AsnSeq
    {
        public AsnOptionalParameters optionalParams; public AsnLineForwardList seqLineForwards; public Asn1UTF8String u8sLinePhoneNumber;
        public Asn1UTF8String u8sMonitorCrossRefID;
        public AsnCtiNotifyLineForwardingChangedArgument(params object[] values) : base(values) { }
    }
    public class AsnCtiNotifyLineInfoChangedArgument : AsnSeq
    {
        public AsnCtiLineInfo lineInfo; public AsnOptionalParameters optionalParams; public Asn1UTF8String u8sLinePhoneNumber;
        public Asn1UTF8String u8sMonitorCrossRefID;
        public AsnCtiNotifyLineInfoChangedArgument(params object[] values) : base(values) { }
    }
    public class AsnCtiNotifyLineRemoteOfficeChangedArgument : AsnSeq
    {
        public AsnOptionalParameters optionalParams; public AsnRemoteOfficeState remoteOfficeState;
        public Asn1UTF8String u8sLinePhoneNumber; public Asn1UTF8String u8sMonitorCrossRefID;
        public AsnCtiNotifyLineRemoteOfficeChangedArgument(params object[] values) : base(values) { }
    }
    /// <summary>
    /// The order is contact, connection, line, then format flag, which is not alphabetical. The
    /// redirect argument uses the same order with a target number in third place.
    /// </summary>
    public class AsnCtiPickupCallArgument : AsnSeq
    {
        public Asn1UTF8String u8sContactID; public Asn1UTF8String u8sConnectionID; public Asn1UTF8String u8sLinePhoneNumber;
        public Asn1Integer iFormatNumber;
        public AsnCtiPickupCallArgument(params object[] values) : base(values) { }
    }
    public class AsnCtiPickupCallResult : AsnSeq { public AsnCtiPickupCallResult(params object[] values) : base(values) { } }
    public class AsnCtiRedirectCallArgument : AsnSeq
    {
        public Asn1UTF8String u8sContactID; public Asn1UTF8String u8sConnectionID; public Asn1UTF8String u8sRedirectToNumber;
        public Asn1Integer iFormatNumber;
        public AsnCtiRedirectCallArgument(params object[] values) : base(values) { }
    }
    public class AsnCtiRedirectCallResult : AsnSeq { public AsnCtiRedirectCallResult(params object[] values) : base(values) { } }
    /// <summary>
    /// The line comes before optionalParams, which is not alphabetical, so the line is the first
    /// positional value.
    /// </summary>
    public class AsnCtiRemoveForwardArgument : AsnSeq
    {
        public Asn1UTF8String u8sLinePhoneNumber; public AsnOptionalParameters optionalParams;
        public AsnCtiRemoveForwardArgument(params object[] values) : base(values) { }
    }
    public class AsnCtiRemoveForwardResult : AsnSeq { public AsnCtiRemoveForwardResult(params object[] values) : base(values) { } }
    /// <summary>
    /// The line, then the target number, then optionalParams. Unlike the remove argument, the
    /// optional list here is third.
    /// </summary>
    public class AsnCtiSetForwardArgument : AsnSeq
    {
        public Asn1UTF8String u8sLinePhoneNumber; public Asn1UTF8String u8sForwardToNumber; public AsnOptionalParameters optionalParams;
        public AsnCtiSetForwardArgument(params object[] values) : base(values) { }
    }
    public class AsnCtiSetForwardResult : AsnSeq { public AsnCtiSetForwardResult(params object[] values) : base(values) { } }
    public class AsnCtiSetupConferenceArgument : AsnSeq
    {
        public Asn1UTF8String u8sConnectionID; public Asn1UTF8String u8sToNumber; public Asn1Integer iFormatNumber;
        public AsnCtiSetupConferenceArgument(params object[] values) : base(values) { }
    }
    public class AsnCtiSetupConferenceResult : AsnSeq { public AsnCtiSetupConferenceResult(params object[] values) : base(values) { } }
    public class AsnCtiSnapshotPhoneLineArgument : AsnSeq
    {
        public Asn1UTF8String u8sLinePhoneNumber;
        public AsnCtiSnapshotPhoneLineArgument(params object[] values) : base(values) { }
    }
    public class AsnCtiSnapshotPhoneLineError : Asn1Enumerated
    {
        public AsnCtiSnapshotPhoneLineError() { }
        public AsnCtiSnapshotPhoneLineError(int value) : base(value) { }
    }
    /// <summary>
    /// Combines in one sequence what the separate line notifications each carry: the do-not-disturb
    /// integer, line info, remote office state, current calls and forwards.
    /// </summary>
    public class AsnCtiSnapshotPhoneLineResult : AsnSeq
    {
        public Asn1Integer iDoNotDisturb; public AsnCtiLineInfo lineInfo; public AsnOptionalParameters optionalParams;
        public AsnRemoteOfficeState remoteOfficeState; public AsnCtiCallInformationList seqCalls;
        public AsnLineForwardList seqLineForwards;
        public AsnCtiSnapshotPhoneLineResult(params object[] values) : base(values) { }
    }
    public class AsnCtiStartCallRecordingArgument : AsnSeq
    {
        public Asn1UTF8String u8sConnectionId;
        public AsnCtiStartCallRecordingArgument(params object[] values) : base(values) { }
    }
    public class AsnCtiStartCallRecordingResult : AsnSeq { public AsnCtiStartCallRecordingResult(params object[] values) : base(values) { } }
    public class AsnCtiStopCallRecordingArgument : AsnSeq
    {
        public Asn1UTF8String u8sConnectionId;
        public AsnCtiStopCallRecordingArgument(params object[] values) : base(values) { }
    }
    public class AsnCtiStopCallRecordingResult : AsnSeq { public AsnCtiStopCallRecordingResult(params object[] values) : base(values) { } }
    public class AsnCtiSwapHoldArgument : AsnSeq { public Asn1UTF8String u8sConnectionId; public AsnCtiSwapHoldArgument(params object[] values) : base(values) { } }
    public class AsnCtiSwapHoldResult : AsnSeq { public AsnCtiSwapHoldResult(params object[] values) : base(values) { } }
    /// <summary>
    /// u8sContactID and u8sUsername are both present, so a note names its contact in two ways. The
    /// fields are alphabetical.
    /// </summary>
    public class AsnCustomNote : AsnSeq
    {
        public AsnOptionalParameters optionalParams; public Asn1UTF8String u8sContactID; public Asn1UTF8String u8sNote;
        public Asn1UTF8String u8sUsername;
        public AsnCustomNote(params object[] values) : base(values) { }
    }
    public class AsnCustomNoteSetArgument : AsnSeq { public AsnCustomNote customNote; public AsnCustomNoteSetArgument(params object[] values) : base(values) { } }
    public class AsnCustomNoteSetResult : AsnSeq { public AsnCustomNoteSetResult(params object[] values) : base(values) { } }
    /// <summary>
    /// Journal entries are named by ID strings in a UTF8StringList. The memo, read-flag and subject
    /// updates below take the same list first.
    /// </summary>
    public class AsnDeleteJournalEntriesArgument : AsnSeq
    {
        public UTF8StringList journalList;
        public AsnDeleteJournalEntriesArgument(params object[] values) : base(values) { }
    }
    public class AsnDeleteJournalEntriesResult : AsnSeq { public AsnDeleteJournalEntriesResult(params object[] values) : base(values) { } }
    /// <summary>
    /// The whole search is described by one AsnNetDatabaseFindOptions.
    /// </summary>
    public class AsnFindContactsArgument : AsnSeq
    {
        public AsnNetDatabaseFindOptions findOptions;
        public AsnFindContactsArgument(params object[] values) : base(values) { }
    }
    /// <summary>
    /// contactList and phonebookList share one list type, so results are told apart only by which
    /// field holds them.
    /// </summary>
    public class AsnFindContactsResult : AsnSeq
    {
        public AsnNetDatabaseContactList contactList; public AsnNetDatabaseContactList phonebookList;
        public AsnFindContactsResult(params object[] values) : base(values) { }
    }
    /// <summary>
    /// The order is u8sAccept, u8sContentURL, u8sFrom, which is alphabetical.
    /// </summary>
    public class AsnGetActivityContentPushArgument : AsnSeq
    {
        public Asn1UTF8String u8sAccept; public Asn1UTF8String u8sContentURL; public Asn1UTF8String u8sFrom;
        public AsnGetActivityContentPushArgument(params object[] values) : base(values) { }
    }
    public class AsnGetClientCapabilitiesArgument : AsnSeq
    {
        public UTF8StringList u8slistContactIDs;
        public AsnGetClientCapabilitiesArgument(params object[] values) : base(values) { }
    }
    /// <summary>
    /// The reply uses AsnClientCapabilitiesEntryList, not AsnClientCapabilitiesList, even though
    /// both element types have the same fields.
    /// </summary>
    public class AsnGetClientCapabilitiesResult : AsnSeq
    {
        public AsnClientCapabilitiesEntryList listClientCapabilities;
        public AsnGetClientCapabilitiesResult(params object[] values) : base(values) { }
    }
    public class AsnGetClientXMLContentArgument : AsnSeq { public AsnGetClientXMLContentArgument(params object[] values) : base(values) { } }
    public class AsnGetClientXMLContentResult : AsnSeq
    {
        public AsnXMLClientContent content;
        public AsnGetClientXMLContentResult(params object[] values) : base(values) { }
    }
    public class AsnGetDatabaseManagerSettingsArgument : AsnSeq { public AsnGetDatabaseManagerSettingsArgument(params object[] values) : base(values) { } }
    /// <summary>
    /// Twelve alphabetical string fields, including u8sPassword, so a positional call would put the
    /// password ninth. All of them are sent as UTF-8 text.
    /// </summary>
    public class AsnGetDatabaseManagerSettingsResult : AsnSeq
    {
        public Asn1UTF8String u8sAppointmentTable; public Asn1UTF8String u8sConversationTable; public Asn1UTF8String u8sDatabaseName;
        public Asn1UTF8String u8sEngine; public Asn1UTF8String u8sFilePath; public Asn1UTF8String u8sJournalTable;
        public Asn1UTF8String u8sLoginName; public Asn1UTF8String u8sOfflineTable; public Asn1UTF8String u8sPassword;
        public Asn1UTF8String u8sServer; public Asn1UTF8String u8sTaskTable; public Asn1UTF8String u8sTrackerTable;
        public AsnGetDatabaseManagerSettingsResult(params object[] values) : base(values) { }
    }
    /// <summary>
    /// The journal query and the count query use the same find-options type, so one options object
    /// can be built once and sent with either request.
    /// </summary>
    public class AsnGetJournalEntriesArgument : AsnSeq
    {
        public AsnNetDatabaseJournalFindOptions findOptions;
        public AsnGetJournalEntriesArgument(params object[] values) : base(values) { }
    }
    public class AsnGetJournalEntriesCountArgument : AsnSeq
    {
        public AsnNetDatabaseJournalFindOptions findOptions;
        public AsnGetJournalEntriesCountArgument(params object[] values) : base(values) { }
    }
    public class AsnGetJournalEntriesCountResult : AsnSeq
    {
        public Asn1Integer iCount;
        public AsnGetJournalEntriesCountResult(params object[] values) : base(values) { }
    }
    public class AsnGetJournalEntriesResult : AsnSeq
    {
        public AsnNetDatabaseJournalList journalList;
        public AsnGetJournalEntriesResult(params object[] values) : base(values) { }
    }
    public class AsnGetLicensedFeatureCountArgument : AsnSeq { public AsnGetLicensedFeatureCountArgument(params object[] values) : base(values) { } }
    /// <summary>
    /// Each AsnIntegerPair holds two integers, key and value_. Their meanings are not defined in
    /// this code.
    /// </summary>
    public class AsnGetLicensedFeatureCountResult : AsnSeq
    {
        public AsnIntegerPairList licensedFeatures;
        public AsnGetLicensedFeatureCountResult(params object[] values) : base(values) { }
    }
    public class AsnGetLocationInformation2Result : AsnSeq
    {
        public AsnLocationInformation2 asnLocationData;
        public AsnGetLocationInformation2Result(params object[] values) : base(values) { }
    }
    public class AsnGetLocationInformationArgument : AsnSeq
    {
        public Asn1UTF8String u8sLocationID;
        public AsnGetLocationInformationArgument(params object[] values) : base(values) { }
    }
    /// <summary>
    /// Thirty-two alphabetical fields. Compared with AsnLocationInformation2, the flags here are
    /// integers (iUseAdvancedLCR, iUseVanity, iUseTkSystem) and the number-format rules are plain
    /// AsnNumberFormatRegExpressList values, not AsnNumberFormatRegExpressions2 wrappers. Values
    /// therefore cannot be copied field by field between the two.
    /// </summary>
    public class AsnGetLocationInformationResult : AsnSeq
    {
        public Asn1Integer iCountryID; public Asn1Integer iTKMaxLenInternalNumbers; public Asn1Integer iUseAdvancedLCR;
        public Asn1Integer iUseTkSystem; public Asn1Integer iUseVanity;
        public AsnNumberFormatRegExpressList numberFormatRegExpressListDial;
        public AsnNumberFormatRegExpressList numberFormatRegExpressListIn;
        public AsnNumberFormatRegExpressList numberFormatRegExpressListOut; public AsnOptionalParameters optionalParams;
        public AsnProjectPinRuleList projectPINRules; public Asn1UTF8String u8sAddressCity; public Asn1UTF8String u8sAddressStreet;
        public Asn1UTF8String u8sAddressZIPCode; public Asn1UTF8String u8sCityCodeNoPrefix; public Asn1UTF8String u8sCountryCode;
        public Asn1UTF8String u8sInternationalDialingRule; public Asn1UTF8String u8sInternationalPrefix;
        public UTF8StringList u8slistTKAkzListRemoveForwarding; public UTF8StringList u8slistTKAkzListRemoveIn;
        public UTF8StringList u8slistTKAkzListRemoveOut; public UTF8StringList u8slistTKDetectExternalRules;
        public UTF8StringList u8slistTKDetectInternalRules; public Asn1UTF8String u8sLocalDialingRule;
        public Asn1UTF8String u8sLocalPrefix; public Asn1UTF8String u8sLocationID; public Asn1UTF8String u8sNationalDialingRule;
        public Asn1UTF8String u8sNationalPrefix; public Asn1UTF8String u8sTKAnschlussNr;
        public Asn1UTF8String u8sTKInternationalAccessCode; public Asn1UTF8String u8sTKLocalAccessCode;
        public Asn1UTF8String u8sTKLongDistanceAccessCode; public Asn1UTF8String u8sVanityNumbers;
        public AsnGetLocationInformationResult(params object[] values) : base(values) { }
    }
    /// <summary>
    /// The argument sends an AsnMetaDirectoryPasswordEncryption value, an ENUMERATED with no named
    /// values declared here.
    /// </summary>
    public class AsnGetMetaSettingsArgument : AsnSeq
    {
        public AsnMetaDirectoryPasswordEncryption eSendPlainPassword;
        public AsnGetMetaSettingsArgument(params object[] values) : base(values) { }
    }
    public class AsnGetMetaSettingsResult : AsnSeq
    {
        public AsnMetaDirectorySettings metasettings;
        public AsnGetMetaSettingsResult(params object[] values) : base(values) { }
    }
    /// <summary>
    /// Both fields are integers, so iSetReadFlag is sent as a number rather than a BOOLEAN.
    /// </summary>
    public class AsnGetOfflineJournalArgument : AsnSeq
    {
        public Asn1Integer iMaxDays; public Asn1Integer iSetReadFlag;
        public AsnGetOfflineJournalArgument(params object[] values) : base(values) { }
    }
    public class AsnGetOfflineJournalResult : AsnSeq
    {
        public AsnNetDatabaseJournalList journalList;
        public AsnGetOfflineJournalResult(params object[] values) : base(values) { }
    }
    public class AsnGetSettingsDynamicGroupRightsArgument : AsnSeq
    {
        public Asn1UTF8String u8sContactID;
        public AsnGetSettingsDynamicGroupRightsArgument(params object[] values) : base(values) { }
    }
    /// <summary>
    /// errorDetail is an INTEGER here, unlike the ENUMERATED errorDetail of the logon, negotiate
    /// and AV make-call errors. The global and set dynamic-rights errors have this same two-field
    /// shape but are separate classes.
    /// </summary>
    public class AsnGetSettingsDynamicGroupRightsError : AsnSeq
    {
        public Asn1Integer errorDetail; public Asn1UTF8String u8sErrorString;
        public AsnGetSettingsDynamicGroupRightsError(params object[] values) : base(values) { }
    }
    public class AsnGetSettingsDynamicGroupRightsResult : AsnSeq
    {
        public Asn1Integer iResult; public AsnUserDynamicRightsList seqDynamicRightsList;
        public AsnGetSettingsDynamicGroupRightsResult(params object[] values) : base(values) { }
    }
    public class AsnGetSettingsDynamicRightsArgument : AsnSeq
    {
        public Asn1UTF8String u8sContactID;
        public AsnGetSettingsDynamicRightsArgument(params object[] values) : base(values) { }
    }
    /// <summary>
    /// Adds nothing to AsnGetSettingsDynamicGroupRightsError: it has the same two fields and passes
    /// its constructor values to that class.
    /// </summary>
    public class AsnGetSettingsDynamicRightsError : AsnGetSettingsDynamicGroupRightsError
    {
        public AsnGetSettingsDynamicRightsError(params object[] values) : base(values) { }
    }
    public class AsnGetSettingsDynamicRightsResult : AsnSeq
    {
        public Asn1Integer iResult; public AsnUserDynamicRightsList seqDynamicRightsList;
        public AsnGetSettingsDynamicRightsResult(params object[] values) : base(values) { }
    }
    public class AsnGetSettingsGlobalDynamicRightsArgument : AsnSeq
    {
        public Asn1UTF8String u8sContactID;
        public AsnGetSettingsGlobalDynamicRightsArgument(params object[] values) : base(values) { }
    }
    public class AsnGetSettingsGlobalDynamicRightsError : AsnSeq
    {
        public Asn1Integer errorDetail; public Asn1UTF8String u8sErrorString;
        public AsnGetSettingsGlobalDynamicRightsError(params object[] values) : base(values) { }
    }
    /// <summary>
    /// Returns a single AsnUserDynamicRights, not a list like the per-contact and group results.
    /// </summary>
    public class AsnGetSettingsGlobalDynamicRightsResult : AsnSeq
    {
        public AsnUserDynamicRights globalDynamicRights; public Asn1Integer iResult;
        public AsnGetSettingsGlobalDynamicRightsResult(params object[] values) : base(values) { }
    }
    public class AsnGetTaskEntryCountArgument : AsnSeq
    {
        public AsnNetDatabaseTaskFindOptions findOptions;
        public AsnGetTaskEntryCountArgument(params object[] values) : base(values) { }
    }
    public class AsnGetTaskEntryCountResult : AsnSeq { public Asn1Integer iCount; public AsnGetTaskEntryCountResult(params object[] values) : base(values) { } }
    public class AsnGetUserManagerSettingsArgument : AsnSeq { public AsnGetUserManagerSettingsArgument(params object[] values) : base(values) { } }
    public class AsnGetUserManagerSettingsError : AsnRequestError { public AsnGetUserManagerSettingsError(params object[] values) : base(values) { } }
    /// <summary>
    /// The booleans come first and the integers follow in alphabetical order. u8slistPresenceDomain
    /// can hold several domains.
    /// </summary>
    public class AsnGetUserManagerSettingsResult : AsnSeq
    {
        public Asn1Boolean bAutoBindFirstLine; public Asn1Boolean bAutoBindSecondLine;
        public Asn1Boolean bLDAPBaseAttributeWriteBackEnabled; public Asn1Integer iPhoneNumberPreformatFormat;
        public Asn1Integer iSelectedUMMode; public Asn1Integer iUMSecurity; public Asn1Integer iUMSelfInstall;
        public AsnOptionalParameters optionalParams; public UTF8StringList u8slistPresenceDomain;
        public AsnGetUserManagerSettingsResult(params object[] values) : base(values) { }
    }
    /// <summary>
    /// Fifteen fields, alphabetical ignoring case, so u8sobjectGUID comes before u8sObjectSid. The
    /// group's leader and member rights are two separate AsnUserDynamicRights, and the members are
    /// listed by DN strings in listUserDNs.
    /// </summary>
    public class AsnGroupProfile : AsnSeq
    {
        public AsnUserDynamicRights asnGroupLeaderRightDetails; public AsnUserDynamicRights asnGroupRightDetails;
        public Asn1Integer iEnabled; public Asn1Integer iGroupProfileVersion; public Asn1Integer iGroupStaticRights;
        public UTF8StringList listUserDNs; public AsnOptionalParameters optionalParams; public Asn1UTF8String u8sDNPath;
        public Asn1UTF8String u8sGroupCoLeaderDN; public Asn1UTF8String u8sGroupLeaderDN; public Asn1UTF8String u8sGroupName;
        public Asn1UTF8String u8sobjectGUID; public Asn1UTF8String u8sObjectSid; public Asn1UTF8String u8sPhoneNumber;
        public Asn1UTF8String u8sPhoneSecondary;
        public AsnGroupProfile(params object[] values) : base(values) { }
    }
    public class AsnGroupProfileList : AsnList<AsnGroupProfile> { public AsnGroupProfileList(params object[] values) : base(values) { } }
    /// <summary>
    /// The second field is named value_ with a trailing underscore. It must be assigned under that
    /// exact name.
    /// </summary>
    public class AsnIntegerPair : AsnSeq { public Asn1Integer key; public Asn1Integer value_; public AsnIntegerPair(params object[] values) : base(values) { } }
    public class AsnIntegerPairList : AsnList<AsnIntegerPair> { public AsnIntegerPairList(params object[] values) : base(values) { } }
    public class AsnJournalEntryChangedArgument : AsnSeq
    {
        public Asn1Integer iFlags; public AsnNetDatabaseJournal journalEntry; public AsnOptionalParameters optionalParams;
        public AsnJournalEntryChangedArgument(params object[] values) : base(values) { }
    }
    public class AsnJournalEntryGetArgument : AsnSeq
    {
        public Asn1UTF8String u8sJournalEntryId;
        public AsnJournalEntryGetArgument(params object[] values) : base(values) { }
    }
    public class AsnJournalEntryGetResult : AsnSeq
    {
        public AsnNetDatabaseJournal journalEntry;
        public AsnJournalEntryGetResult(params object[] values) : base(values) { }
    }
    /// <summary>
    /// Its only member is an Asn1Null, whose BER encoding has no content octets. Unlike the
    /// fieldless argument sequences here, this SEQUENCE still contains one element.
    /// </summary>
    public class AsnKeepAliveArgument : AsnSeq { public Asn1Null dummy; public AsnKeepAliveArgument(params object[] values) : base(values) { } }
    /// <summary>
    /// u8sCallerIDList is a UTF8StringList, not a single string, so one forward can list several
    /// caller IDs. iNoAnswerTime is an integer whose unit is not stated here.
    /// </summary>
    public class AsnLineForward : AsnSeq
    {
        public Asn1Integer iBackEndSpecific; public Asn1Integer iForwardController; public Asn1Integer iForwardMode;
        public Asn1Integer iInternalID; public Asn1Integer iNoAnswerTime; public AsnOptionalParameters optionalParams;
        public UTF8StringList u8sCallerIDList; public Asn1UTF8String u8sDestination;
        public AsnLineForward(params object[] values) : base(values) { }
    }
    public class AsnLineForwardList : AsnList<AsnLineForward> { public AsnLineForwardList(params object[] values) : base(values) { } }
    /// <summary>
    /// Uses booleans where AsnGetLocationInformationResult uses integers. Its number-format fields
    /// are each an AsnNumberFormatRegExpressions2, which wraps a rule list in its own sequence. It
    /// also adds DDI range bounds, u8sLocationCheckSum and more access codes.
    /// </summary>
    public class AsnLocationInformation2 : AsnSeq
    {
        public Asn1Boolean bAllowNumberSearchOtherLocations; public Asn1Boolean bAutoCreateOtherLocationRules;
        public Asn1Boolean bFixedNumberLenExtensionDTMFDialing; public Asn1Boolean bMultiLocationSupport;
        public Asn1Boolean bNoLocalDialing; public Asn1Boolean bShortenOtherLocationSCNumbersForDialing;
        public Asn1Boolean bShowExtendedSettings; public Asn1Boolean bUseAdvancedLCR; public Asn1Boolean bUseTkSystem;
        public Asn1Boolean bUseVanity; public Asn1Integer iCountryID; public Asn1Integer iDialingNumberFormat;
        public Asn1Integer iLanguage; public Asn1Integer iTKMaxLenInternalNumbers; public Asn1Integer iTKMinLenInternalNumbers;
        public AsnNumberFormatRegExpressions2 numberFormatAutomaticOtherLocationsDDItoSC;
        public AsnNumberFormatRegExpressions2 numberFormatAutomaticOtherLocationsSCtoDDI;
        public AsnNumberFormatRegExpressions2 numberFormatExternal; public AsnNumberFormatRegExpressions2 numberFormatInternal;
        public AsnNumberFormatRegExpressions2 numberFormatRegExpressListDial;
        public AsnNumberFormatRegExpressions2 numberFormatRegExpressListFinalDial;
        public AsnNumberFormatRegExpressions2 numberFormatRegExpressListIn;
        public AsnNumberFormatRegExpressions2 numberFormatRegExpressListOut; public AsnOptionalParameters optionalParams;
        public AsnProjectPinRuleList projectPINRules; public Asn1UTF8String u8sCityCodeNoPrefix; public Asn1UTF8String u8sCountryCode;
        public Asn1UTF8String u8sDDIRangeBegin; public Asn1UTF8String u8sDDIRangeEnd; public Asn1UTF8String u8sInternationalDialingRule;
        public Asn1UTF8String u8sInternationalPrefix; public Asn1UTF8String u8sLocalDialingRule; public Asn1UTF8String u8sLocalPrefix;
        public Asn1UTF8String u8sLocationCheckSum; public Asn1UTF8String u8sLocationID; public Asn1UTF8String u8sNationalDialingRule;
        public Asn1UTF8String u8sNationalPrefix; public Asn1UTF8String u8sTKAnschlussNr; public Asn1UTF8String u8sTKForwardingAccessCode;
        public Asn1UTF8String u8sTKInternationalAccessCode; public Asn1UTF8String u8sTKLocalAccessCode;
        public Asn1UTF8String u8sTKLongDistanceAccessCode; public Asn1UTF8String u8sTKPrivateAccessCode;
        public Asn1UTF8String u8sVanityNumbers;
        public AsnLocationInformation2(params object[] values) : base(values) { }
    }
    public class AsnLocationInformationChangedArgument : AsnSeq
    {
        public AsnOptionalParameters optionalParams; public Asn1UTF8String u8sLocationID;
        public AsnLocationInformationChangedArgument(params object[] values) : base(values) { }
    }
    public class AsnLogoffArgument : AsnSeq { public AsnLogoffArgument(params object[] values) : base(values) { } }
    /// <summary>
    /// The fields are not alphabetical: iLogonVersion, u8sClientVersion, iClientType,
    /// u8sComputerName, then authentication. new AsnLogonArgument(ver, clientVer, type, host, auth)
    /// fills them in that order. Sorting them would move authentication to the front.
    /// </summary>
    public class AsnLogonArgument : AsnSeq
    {
        public Asn1Integer iLogonVersion; public Asn1UTF8String u8sClientVersion; public Asn1Integer iClientType;
        public Asn1UTF8String u8sComputerName; public AsnAuthenticationChoice authentication;
        public AsnLogonArgument(params object[] values) : base(values) { }
    }
    /// <summary>
    /// errorDetail is ENUMERATED, so it is read as an Asn1Enumerated, not through AsnRequestError.
    /// </summary>
    public class AsnLogonError : AsnSeq
    {
        public Asn1Enumerated errorDetail; public Asn1UTF8String u8sErrorString;
        public AsnLogonError(params object[] values) : base(values) { }
    }
    /// <summary>
    /// The logon reply is the caller's own full AsnContact record.
    /// </summary>
    public class AsnLogonResult : AsnSeq { public AsnContact ownContact; public AsnLogonResult(params object[] values) : base(values) { } }
    public class AsnMarkAllJournalEntriesAsReadArgument : AsnSeq { public AsnMarkAllJournalEntriesAsReadArgument(params object[] values) : base(values) { } }
    public class AsnMarkAllJournalEntriesAsReadResult : AsnSeq { public AsnMarkAllJournalEntriesAsReadResult(params object[] values) : base(values) { } }
    public class AsnMetaDirectoryPasswordEncryption : Asn1Enumerated
    {
        public AsnMetaDirectoryPasswordEncryption() { }
        public AsnMetaDirectoryPasswordEncryption(int value) : base(value) { }
    }
    /// <summary>
    /// ePasswordEncryption is an ENUMERATED and u8sMetaPassword a plain UTF-8 string. The integers
    /// iMetaEnabled, iMetaForceSSL, iMetaUseAccount and the rest are sent as numbers, not BOOLEANs.
    /// </summary>
    public class AsnMetaDirectorySettings : AsnSeq
    {
        public AsnMetaDirectoryPasswordEncryption ePasswordEncryption; public Asn1Integer iMetaEnabled; public Asn1Integer iMetaForceSSL;
        public Asn1Integer iMetaPort; public Asn1Integer iMetaUseAccount; public Asn1Integer iMetaUseInClient;
        public Asn1Integer iMetaUseInServer; public AsnOptionalParameters optionalParams; public Asn1UTF8String u8sBaseDN;
        public Asn1UTF8String u8sMetaPassword; public Asn1UTF8String u8sMetaServer; public Asn1UTF8String u8sMetaUser;
        public AsnMetaDirectorySettings(params object[] values) : base(values) { }
    }
    /// <summary>
    /// Nine alphabetical fields: three integers followed by six strings, including
    /// u8sMonitorCrossRefID.
    /// </summary>
    public class AsnMobileRegisterDeviceArgument : AsnSeq
    {
        public Asn1Integer iForwardFeaturesPBX; public Asn1Integer iLineFeatures; public Asn1Integer iRegisterType;
        public Asn1UTF8String u8sDeviceIMEI; public Asn1UTF8String u8sDevicePhoneNumber; public Asn1UTF8String u8sGroupName;
        public Asn1UTF8String u8sMonitorCrossRefID; public Asn1UTF8String u8sNetworkAvailable; public Asn1UTF8String u8sUserIMSI;
        public AsnMobileRegisterDeviceArgument(params object[] values) : base(values) { }
    }
    public class AsnMobileRegisterDeviceError : AsnRequestError { public AsnMobileRegisterDeviceError(params object[] values) : base(values) { } }
    public class AsnMobileRegisterDeviceResult : AsnSeq { public AsnMobileRegisterDeviceResult(params object[] values) : base(values) { } }
    public class AsnMyPresenceRightsChallengeArgument : AsnSeq
    {
        public AsnNetDatabaseContactList contactsChallenging; public AsnOptionalParameters optionalParams;
        public AsnMyPresenceRightsChallengeArgument(params object[] values) : base(values) { }
    }
    public class AsnMyUpdateClientContentArgument : AsnSeq
    {
        public AsnOptionalParameters optionalParams; public Asn1UTF8String u8sNewRevision;
        public AsnMyUpdateClientContentArgument(params object[] values) : base(values) { }
    }
    /// <summary>
    /// The client's protocol version number, plus optionalParams.
    /// </summary>
    public class AsnNegotiateServerConnectionArgument : AsnSeq
    {
        public Asn1Integer iClientProtocolVersion; public AsnOptionalParameters optionalParams;
        public AsnNegotiateServerConnectionArgument(params object[] values) : base(values) { }
    }
    public class AsnNegotiateServerConnectionError : AsnSeq
    {
        public Asn1Enumerated errorDetail; public Asn1UTF8String u8sErrorString;
        public AsnNegotiateServerConnectionError(params object[] values) : base(values) { }
    }
    /// <summary>
    /// sServerAuthentication is an octet string, carried as raw bytes. iServerUMSecurityOption
    /// comes with the server's protocol version.
    /// </summary>
    public class AsnNegotiateServerConnectionResult : AsnSeq
    {
        public Asn1Integer iServerProtocolVersion; public Asn1Integer iServerUMSecurityOption;
        public AsnOptionalParameters optionalParams; public Asn1OctetString sServerAuthentication;
        public AsnNegotiateServerConnectionResult(params object[] values) : base(values) { }
    }
    /// <summary>
    /// Fifty-seven alphabetical fields, from bValid to u8sWebPageURL. u8sBody here is a UTF-8
    /// string, unlike the octet-string bodies of the AV arguments. customFields holds extra
    /// key/value strings beyond the fixed fields. Positional construction is impractical at this
    /// size, so fields are assigned by name.
    /// </summary>
    public class AsnNetDatabaseContact : AsnSeq
    {
        public Asn1Boolean bValid; public AsnStringPairList customFields; public Asn1Integer iCtiServerUser;
        public Asn1Integer iPrivateContact; public AsnOptionalParameters optionalParams;
        public Asn1UTF8String u8sAssistantTelephoneNumber; public Asn1UTF8String u8sBody; public Asn1UTF8String u8sBusinessAddressCity;
        public Asn1UTF8String u8sBusinessAddressCountry; public Asn1UTF8String u8sBusinessAddressPostalCode;
        public Asn1UTF8String u8sBusinessAddressState; public Asn1UTF8String u8sBusinessAddressStreet;
        public Asn1UTF8String u8sCallbackTelephoneNumber; public Asn1UTF8String u8sCompany;
        public Asn1UTF8String u8sCompanyMainTelephoneNumber; public Asn1UTF8String u8sCtiServerUserName;
        public Asn1UTF8String u8sCustomerID; public Asn1UTF8String u8sDatabaseName; public Asn1UTF8String u8sDepartment;
        public Asn1UTF8String u8sDirectWebLink; public Asn1UTF8String u8sDisplayName; public Asn1UTF8String u8sEMail;
        public Asn1UTF8String u8sEMail2; public Asn1UTF8String u8sEMail3; public Asn1UTF8String u8sEntryID;
        public Asn1UTF8String u8sEntryIDDB; public Asn1UTF8String u8sEntryIDStore; public Asn1UTF8String u8sFaxBusiness;
        public Asn1UTF8String u8sFaxHome; public Asn1UTF8String u8sFirstName; public Asn1UTF8String u8sFound;
        public Asn1UTF8String u8sISDNTelephoneNumber; public Asn1UTF8String u8sJobTitle; public Asn1UTF8String u8sLastName;
        public Asn1UTF8String u8sOfficeRoomNumber; public Asn1UTF8String u8sOtherAddressCity;
        public Asn1UTF8String u8sOtherAddressCountry; public Asn1UTF8String u8sOtherAddressPostalCode;
        public Asn1UTF8String u8sOtherAddressState; public Asn1UTF8String u8sOtherAddressStreet;
        public Asn1UTF8String u8sOtherTelephoneNumber; public Asn1UTF8String u8sPagerTelephoneNumber;
        public Asn1UTF8String u8sPhoneBusiness; public Asn1UTF8String u8sPhoneBusiness2; public Asn1UTF8String u8sPhoneHome;
        public Asn1UTF8String u8sPhoneHome2; public Asn1UTF8String u8sPhoneMobile; public Asn1UTF8String u8sPrimaryTelephoneNumber;
        public Asn1UTF8String u8sPrivateAddressCity; public Asn1UTF8String u8sPrivateAddressCountry;
        public Asn1UTF8String u8sPrivateAddressPostalCode; public Asn1UTF8String u8sPrivateAddressState;
        public Asn1UTF8String u8sPrivateAddressStreet; public Asn1UTF8String u8sRadioTelephoneNumber; public Asn1UTF8String u8sSIPAddress;
        public Asn1UTF8String u8sTTYTTDTelephoneNumber; public Asn1UTF8String u8sWebPageURL;
        public AsnNetDatabaseContact(params object[] values) : base(values) { }
    }
    public class AsnNetDatabaseContactList : AsnList<AsnNetDatabaseContact> { public AsnNetDatabaseContactList(params object[] values) : base(values) { } }
    /// <summary>
    /// Sixteen fields that are not alphabetical: the name and address criteria come first, then
    /// custom fields, iMaxNumEntries, database names, u8sUser, iFlags, iDisplayNameFormat and
    /// u8sUsername. u8sUser and u8sUsername are two separate fields.
    /// </summary>
    public class AsnNetDatabaseFindOptions : AsnSeq
    {
        public Asn1UTF8String u8sFirstName; public Asn1UTF8String u8sLastName; public Asn1UTF8String u8sCompanyName;
        public Asn1UTF8String u8sCustomerID; public Asn1UTF8String u8sDepartment; public Asn1UTF8String u8sStreetAddress;
        public Asn1UTF8String u8sAreaCodeOrCity; public Asn1UTF8String u8sPhoneNo; public Asn1UTF8String u8sEMail;
        public AsnStringPairList asnCustomFieldsValues; public Asn1Integer iMaxNumEntries; public UTF8StringList asnDatabaseNamesList;
        public Asn1UTF8String u8sUser; public Asn1Integer iFlags; public Asn1Integer iDisplayNameFormat;
        public Asn1UTF8String u8sUsername;
        public AsnNetDatabaseFindOptions(params object[] values) : base(values) { }
    }
    public class AsnNetDatabaseJournal : AsnSeq
    {
        public Asn1Integer iCallType; public Asn1Integer iDurationConnected; public Asn1Integer iOrigin; public Asn1Integer iReadFlag;
        public AsnSystemTime stStartTime; public Asn1UTF8String u8sConnectionID; public Asn1UTF8String u8sLineUserName;
        public Asn1UTF8String u8sMemo; public Asn1UTF8String u8sRemoteNumberSC; public Asn1UTF8String u8sSubject;
        public AsnNetDatabaseJournal(params object[] values) : base(values) { }
    }
    /// <summary>
    /// A BIT STRING built from a System.Collections BitArray, which is why that namespace is
    /// imported. The bit positions' meanings are not defined in this code.
    /// </summary>
    public class AsnNetDatabaseJournalFilterFlags : AsnBits
    {
        public AsnNetDatabaseJournalFilterFlags() { }
        public AsnNetDatabaseJournalFilterFlags(BitArray bits) : base(bits) { }
    }
    /// <summary>
    /// bsFlags is first, then the entry limit and the start-time range with From before To,
    /// followed by text and list filters.
    /// </summary>
    public class AsnNetDatabaseJournalFindOptions : AsnSeq
    {
        public AsnNetDatabaseJournalFilterFlags bsFlags; public Asn1Integer iMaxNumEntries; public AsnSystemTime stStartTimeFrom;
        public AsnSystemTime stStartTimeTo; public Asn1UTF8String u8sCompanyName; public Asn1UTF8String u8sContactName;
        public Asn1UTF8String u8sFilterText; public UTF8StringList u8slistLineUserNames; public UTF8StringList u8slistPhoneNumber;
        public AsnNetDatabaseJournalFindOptions(params object[] values) : base(values) { }
    }
    public class AsnNetDatabaseJournalList : AsnList<AsnNetDatabaseJournal> { public AsnNetDatabaseJournalList(params object[] values) : base(values) { } }
    public class AsnNetDatabaseTask : AsnSeq
    {
        public Asn1Boolean bReminderActive; public Asn1Integer iState; public AsnSystemTime stDueDate;
        public AsnSystemTime stReminderTime; public AsnSystemTime stStartDate; public Asn1UTF8String u8sOwner;
        public Asn1UTF8String u8sSubject; public Asn1UTF8String u8sTaskID;
        public AsnNetDatabaseTask(params object[] values) : base(values) { }
    }
    public class AsnNetDatabaseTaskFindFlags : AsnBits
    {
        public AsnNetDatabaseTaskFindFlags() { }
        public AsnNetDatabaseTaskFindFlags(BitArray bits) : base(bits) { }
    }
    /// <summary>
    /// optionalParams is last, after u8slistOwnerNames, which is not alphabetical, so a positional
    /// call needs six values to reach it.
    /// </summary>
    public class AsnNetDatabaseTaskFindOptions : AsnSeq
    {
        public AsnNetDatabaseTaskFindFlags bsFlags; public Asn1Integer iMaxNumEntries; public AsnSystemTime stStartDateFrom;
        public AsnSystemTime stStartDateTo; public UTF8StringList u8slistOwnerNames; public AsnOptionalParameters optionalParams;
        public AsnNetDatabaseTaskFindOptions(params object[] values) : base(values) { }
    }
    public class AsnNetDatabaseTaskList : AsnList<AsnNetDatabaseTask> { public AsnNetDatabaseTaskList(params object[] values) : base(values) { } }
    /// <summary>
    /// Also the base of AsnContactPhoneForwardStateChangedArgument. Its alphabetical layout, with
    /// u8sLinenumber last, applies to both classes.
    /// </summary>
    public class AsnNotifyLineForwardStateArgument : AsnSeq
    {
        public Asn1Integer iContactFeatureSet; public Asn1Integer iPresenceState; public AsnOptionalParameters optionalParams;
        public AsnLineForwardList seqLineForwards; public Asn1UTF8String u8sContactID; public Asn1UTF8String u8sLinenumber;
        public AsnNotifyLineForwardStateArgument(params object[] values) : base(values) { }
    }
    public class AsnNumberFormatRegExpressList : AsnList<AsnNumberFormatRegExpression>
    {
        public AsnNumberFormatRegExpressList(params object[] values) : base(values) { }
    }
    /// <summary>
    /// Alphabetical, so u8sReplace comes before u8sSearch. A positional call passes optionalParams,
    /// then the replacement, then the search pattern. Nothing here applies the expression.
    /// </summary>
    public class AsnNumberFormatRegExpression : AsnSeq
    {
        public AsnOptionalParameters optionalParams; public Asn1UTF8String u8sReplace; public Asn1UTF8String u8sSearch;
        public AsnNumberFormatRegExpression(params object[] values) : base(values) { }
    }
    /// <summary>
    /// Adds bMatchReplace in front of the same fields as AsnNumberFormatRegExpression, but it is a
    /// separate class with its own list type.
    /// </summary>
    public class AsnNumberFormatRegExpression2 : AsnSeq
    {
        public Asn1Boolean bMatchReplace; public AsnOptionalParameters optionalParams; public Asn1UTF8String u8sReplace;
        public Asn1UTF8String u8sSearch;
        public AsnNumberFormatRegExpression2(params object[] values) : base(values) { }
    }
    public class AsnNumberFormatRegExpression2List : AsnList<AsnNumberFormatRegExpression2>
    {
        public AsnNumberFormatRegExpression2List(params object[] values) : base(values) { }
    }
    /// <summary>
    /// A one-field sequence around the rule list. Compared with AsnNumberFormatRegExpressList, the
    /// encoding has one more SEQUENCE layer around the rules.
    /// </summary>
    public class AsnNumberFormatRegExpressions2 : AsnSeq
    {
        public AsnNumberFormatRegExpression2List formatRules;
        public AsnNumberFormatRegExpressions2(params object[] values) : base(values) { }
    }
    /// <summary>
    /// The contacts to open are listed last, after the two flags and optionalParams.
    /// </summary>
    public class AsnOpenContactsArgument : AsnSeq
    {
        public Asn1Boolean bDontRequestPermissions; public Asn1Boolean bOpenOnlyInternalContacts;
        public AsnOptionalParameters optionalParams; public AsnContactIDs seqContactIDs;
        public AsnOpenContactsArgument(params object[] values) : base(values) { }
    }
    public class AsnOpenContactsResult : AsnSeq
    {
        public AsnContactList contacts; public AsnOptionalParameters optionalParams;
        public AsnOpenContactsResult(params object[] values) : base(values) { }
    }
    public class AsnOperationCompleteArgument : AsnSeq
    {
        public Asn1UTF8String u8sCompletionID;
        public AsnOperationCompleteArgument(params object[] values) : base(values) { }
    }
    /// <summary>
    /// key is a UTF-8 string and value_ a CHOICE, so each optional parameter holds exactly one of
    /// an integer, bytes or text.
    /// </summary>
    public class AsnOptionalParam : AsnSeq
    {
        public Asn1UTF8String key; public AsnOptionalParamChoice value_;
        public AsnOptionalParam(params object[] values) : base(values) { }
    }
    /// <summary>
    /// Choice 1 is Asn1Integer, choice 2 Asn1OctetString and choice 3 Asn1UTF8String.
    /// Set_integerdata selects 1 and Set_stringdata selects 3; no setter for choice 2 is declared
    /// in this class.
    /// </summary>
    public class AsnOptionalParamChoice : AsnChoiceBase
    {
        static readonly Type[] s_Alternatives = { typeof(Asn1Integer), typeof(Asn1OctetString), typeof(Asn1UTF8String) };
        protected override Type[] Alternatives => s_Alternatives;
        public void Set_integerdata(Asn1Integer value) { SetElement(1, value); }
        public void Set_stringdata(Asn1UTF8String value) { SetElement(3, value); }
    }
    /// <summary>
    /// A SEQUENCE OF key/value parameters. Many sequences here carry one as optionalParams, each in
    /// its own position.
    /// </summary>
    public class AsnOptionalParameters : AsnList<AsnOptionalParam> { public AsnOptionalParameters(params object[] values) : base(values) { } }
    /// <summary>
    /// Joins presence, appointments, phone lines and absent details in one record. The absent times
    /// follow the end-before-start order of AsnContactAbsentState.
    /// </summary>
    public class AsnPresenceState : AsnSeq
    {
        public SEQAppointmentList appointmentEntryList; public AsnAppointmentEntry asnNextAppointment;
        public AsnNetDatabaseContact asnRemoteContact; public Asn1UTF8String contactID; public Asn1Integer iContactConnectionState;
        public Asn1Integer iContactFeatureSet; public Asn1Integer iPresenceState; public AsnOptionalParameters optionalParams;
        public AsnContactPhoneLineList seqPhoneLines; public Asn1UTF8String u8sAbsentMessage; public Asn1UTF8String u8sAbsentReason;
        public Asn1UTF8String u8sAdditionalConnectionInfo; public Asn1UTF8String u8sNote; public AsnSystemTime utcAbsentEndTime;
        public AsnSystemTime utcAbsentStartTime;
        public AsnPresenceState(params object[] values) : base(values) { }
    }
    /// <summary>
    /// The PIN rule fields are alphabetical. The user-entered PIN and user ID are held next to the
    /// configured u8sProjectPin.
    /// </summary>
    public class AsnProjectPinRule : AsnSeq
    {
        public Asn1Boolean bAssociatedCallIsPrivateCall; public Asn1Integer iProjectType; public Asn1UTF8String u8sLocationID;
        public Asn1UTF8String u8sProjectName; public Asn1UTF8String u8sProjectPin; public Asn1UTF8String u8sUserEnteredPin;
        public Asn1UTF8String u8sUserEnteredUserID;
        public AsnProjectPinRule(params object[] values) : base(values) { }
    }
    public class AsnProjectPinRuleList : AsnList<AsnProjectPinRule> { public AsnProjectPinRuleList(params object[] values) : base(values) { } }
    /// <summary>
    /// The fields are not alphabetical: u8sReserved first, then iEnabled and u8sDestinationNumber,
    /// then optionalParams, u8sController and u8sDestination. A positional call must follow this
    /// order.
    /// </summary>
    public class AsnRemoteOfficeState : AsnSeq
    {
        public Asn1UTF8String u8sReserved; public Asn1Integer iEnabled; public Asn1UTF8String u8sDestinationNumber;
        public AsnOptionalParameters optionalParams; public Asn1UTF8String u8sController; public Asn1UTF8String u8sDestination;
        public AsnRemoteOfficeState(params object[] values) : base(values) { }
    }
    /// <summary>
    /// The base of the error types that derive from it. iErrorDetail is an INTEGER, and the
    /// subclasses add no fields, so all of them share this three-field layout.
    /// </summary>
    public class AsnRequestError : AsnSeq
    {
        public Asn1Integer iErrorDetail; public AsnOptionalParameters optionalParams; public Asn1UTF8String u8sErrorString;
        public AsnRequestError(params object[] values) : base(values) { }
    }
    /// <summary>
    /// u8sKnownHash travels with the contact ID. The result returns an image hash and the image
    /// bytes as an octet string.
    /// </summary>
    public class AsnRequestLargeProfileImageArgument : AsnSeq
    {
        public Asn1UTF8String u8sContactID; public Asn1UTF8String u8sKnownHash;
        public AsnRequestLargeProfileImageArgument(params object[] values) : base(values) { }
    }
    public class AsnRequestLargeProfileImageResult : AsnSeq
    {
        public Asn1Integer iResult; public AsnOptionalParameters optionalParams; public Asn1OctetString sImageData;
        public Asn1UTF8String u8sImageHash;
        public AsnRequestLargeProfileImageResult(params object[] values) : base(values) { }
    }
    public class AsnRequestMyPresenceRightsChallengeArgument : AsnSeq
    {
        public AsnRequestMyPresenceRightsChallengeArgument(params object[] values) : base(values) { }
    }
    public class AsnRequestSTUNandTURNArgument : AsnSeq { public AsnRequestSTUNandTURNArgument(params object[] values) : base(values) { } }
    public class AsnSTUNandTURNConfigChangedArgument : AsnSeq
    {
        public AsnConfigSTUNandTURNList listConfigSTUNandTURN; public AsnOptionalParameters optionalParams;
        public AsnSTUNandTURNConfigChangedArgument(params object[] values) : base(values) { }
    }
    /// <summary>
    /// The order is source UID, MIME type, target, then the data bytes, which is not alphabetical.
    /// osData is an octet string.
    /// </summary>
    public class AsnSetActivityContentPushArgument : AsnSeq
    {
        public Asn1UTF8String u8sActivitySourceUID; public Asn1UTF8String u8sMIMEType; public Asn1UTF8String u8sTo;
        public Asn1OctetString osData;
        public AsnSetActivityContentPushArgument(params object[] values) : base(values) { }
    }
    public class AsnSetActivityContentPushResult : AsnSeq { public AsnSetActivityContentPushResult(params object[] values) : base(values) { } }
    /// <summary>
    /// osClientAuthentication is raw bytes, sent with an integer app ID.
    /// </summary>
    public class AsnSetClientAuthenticationArgument : AsnSeq
    {
        public Asn1Integer iClientAppID; public Asn1OctetString osClientAuthentication; public AsnOptionalParameters optionalParams;
        public AsnSetClientAuthenticationArgument(params object[] values) : base(values) { }
    }
    public class AsnSetClientAuthenticationResult : AsnSeq { public AsnSetClientAuthenticationResult(params object[] values) : base(values) { } }
    public class AsnSetClientCapabilitiesArgument : AsnSeq
    {
        public Asn1OctetString osXMLContent;
        public AsnSetClientCapabilitiesArgument(params object[] values) : base(values) { }
    }
    /// <summary>
    /// The contact ID comes first, then the integer idle state.
    /// </summary>
    public class AsnSetClientIdleStateArgument : AsnSeq
    {
        public Asn1UTF8String u8sContactID; public Asn1Integer iIdleState;
        public AsnSetClientIdleStateArgument(params object[] values) : base(values) { }
    }
    public class AsnSetClientIdleStateResult : AsnSeq { public AsnSetClientIdleStateResult(params object[] values) : base(values) { } }
    public class AsnSetClientXMLContentArgument : AsnSeq
    {
        public AsnXMLClientContent content;
        public AsnSetClientXMLContentArgument(params object[] values) : base(values) { }
    }
    public class AsnSetClientXMLContentResult : AsnSeq
    {
        public AsnOptionalParameters optionalParams;
        public AsnSetClientXMLContentResult(params object[] values) : base(values) { }
    }
    /// <summary>
    /// The rights list comes before u8sContactID. Two notification argument types below derive from
    /// this class and so share this two-field layout.
    /// </summary>
    public class AsnSetSettingsDynamicRightsArgument : AsnSeq
    {
        public AsnUserDynamicRightsList seqDynamicRightsList; public Asn1UTF8String u8sContactID;
        public AsnSetSettingsDynamicRightsArgument(params object[] values) : base(values) { }
    }
    public class AsnSetSettingsDynamicRightsError : AsnSeq
    {
        public Asn1Integer errorDetail; public Asn1UTF8String u8sErrorString;
        public AsnSetSettingsDynamicRightsError(params object[] values) : base(values) { }
    }
    public class AsnSetSettingsDynamicRightsResult : AsnSeq { public AsnSetSettingsDynamicRightsResult(params object[] values) : base(values) { } }
    /// <summary>
    /// Adds nothing to AsnSetSettingsDynamicRightsArgument; it only gives the same layout a
    /// separate type. The same holds for the individual-rights variant that follows.
    /// </summary>
    public class AsnSettingsDynamicGroupRightsChangedArgument : AsnSetSettingsDynamicRightsArgument
    {
        public AsnSettingsDynamicGroupRightsChangedArgument(params object[] values) : base(values) { }
    }
    public class AsnSettingsDynamicRightsChangedArgument : AsnSetSettingsDynamicRightsArgument
    {
        public AsnSettingsDynamicRightsChangedArgument(params object[] values) : base(values) { }
    }
    public class AsnSettingsGlobalDynamicRightsChangedArgument : AsnSeq
    {
        public AsnUserDynamicRights globalDynamicRights;
        public AsnSettingsGlobalDynamicRightsChangedArgument(params object[] values) : base(values) { }
    }
    public class AsnStartTLSArgument : AsnSeq { public AsnStartTLSArgument(params object[] values) : base(values) { } }
    public class AsnStartTLSResult : AsnSeq { public AsnStartTLSResult(params object[] values) : base(values) { } }
    /// <summary>
    /// Two UTF-8 strings named key and value_. AsnStringPairList is the element list used by
    /// AsnUserPropertyBag and by contact custom fields.
    /// </summary>
    public class AsnStringPair : AsnSeq { public Asn1UTF8String key; public Asn1UTF8String value_; public AsnStringPair(params object[] values) : base(values) { } }
    public class AsnStringPairList : AsnList<AsnStringPair> { public AsnStringPairList(params object[] values) : base(values) { } }
    /// <summary>
    /// A time value stored as an ASN.1 REAL. This code does not define what the number counts.
    /// </summary>
    public class AsnSystemTime : Asn1Real
    {
        public AsnSystemTime() { }
        public AsnSystemTime(double value) : base(value) { }
        /// <summary>
        /// A null AsnSystemTime converts to 0 instead of throwing, so double t = entry.stStart
        /// gives 0 when stStart was never set. mValue is the stored number.
        /// </summary>
        public static implicit operator double(AsnSystemTime time) { return time == null ? 0 : time.mValue; }
    }
    public class AsnTaskAddEntryArgument : AsnSeq { public AsnNetDatabaseTask task; public AsnTaskAddEntryArgument(params object[] values) : base(values) { } }
    public class AsnTaskAddEntryResult : AsnSeq
    {
        public Asn1Integer iResult; public Asn1UTF8String u8sAddedTaskID;
        public AsnTaskAddEntryResult(params object[] values) : base(values) { }
    }
    /// <summary>
    /// Two independent lists, task IDs and owners. Nothing here checks their lengths against each
    /// other.
    /// </summary>
    public class AsnTaskDelegateEntriesArgument : AsnSeq
    {
        public UTF8StringList u8slistTaskIDs; public UTF8StringList u8slistOwners;
        public AsnTaskDelegateEntriesArgument(params object[] values) : base(values) { }
    }
    public class AsnTaskDelegateEntriesResult : AsnSeq { public AsnTaskDelegateEntriesResult(params object[] values) : base(values) { } }
    public class AsnTaskGetEntriesArgument : AsnSeq
    {
        public AsnNetDatabaseTaskFindOptions findOptions;
        public AsnTaskGetEntriesArgument(params object[] values) : base(values) { }
    }
    public class AsnTaskGetEntriesResult : AsnSeq
    {
        public AsnNetDatabaseTaskList listTasks;
        public AsnTaskGetEntriesResult(params object[] values) : base(values) { }
    }
    public class AsnTaskItemsAddedArgument : AsnSeq
    {
        public AsnNetDatabaseTaskList listTasks; public AsnOptionalParameters optionalParams;
        public AsnTaskItemsAddedArgument(params object[] values) : base(values) { }
    }
    public class AsnTaskItemsModifiedArgument : AsnSeq
    {
        public AsnNetDatabaseTaskList listTasks; public AsnOptionalParameters optionalParams;
        public AsnTaskItemsModifiedArgument(params object[] values) : base(values) { }
    }
    public class AsnTaskItemsRemovedArgument : AsnSeq
    {
        public AsnOptionalParameters optionalParams; public UTF8StringList u8slistTaskIDs;
        public AsnTaskItemsRemovedArgument(params object[] values) : base(values) { }
    }
    public class AsnTaskModifyEntriesArgument : AsnSeq
    {
        public AsnNetDatabaseTaskList tasks;
        public AsnTaskModifyEntriesArgument(params object[] values) : base(values) { }
    }
    public class AsnTaskModifyEntriesResult : AsnSeq { public AsnTaskModifyEntriesResult(params object[] values) : base(values) { } }
    public class AsnTaskRemoveEntriesArgument : AsnSeq
    {
        public UTF8StringList u8slistTaskIDs;
        public AsnTaskRemoveEntriesArgument(params object[] values) : base(values) { }
    }
    public class AsnTaskRemoveEntriesResult : AsnSeq { public AsnTaskRemoveEntriesResult(params object[] values) : base(values) { } }
    /// <summary>
    /// The task ID list comes first, then the flag and the reminder time, which is not
    /// alphabetical.
    /// </summary>
    public class AsnTaskSetEntriesReminderArgument : AsnSeq
    {
        public UTF8StringList u8slistTaskIDs; public Asn1Boolean bReminderActive; public AsnSystemTime stReminderTime;
        public AsnTaskSetEntriesReminderArgument(params object[] values) : base(values) { }
    }
    public class AsnTaskSetEntriesReminderResult : AsnSeq { public AsnTaskSetEntriesReminderResult(params object[] values) : base(values) { } }
    /// <summary>
    /// The state comes first and then the tasks it applies to, so one call sets the same state on
    /// every listed task.
    /// </summary>
    public class AsnTaskSetEntriesStateArgument : AsnSeq
    {
        public Asn1Integer iState; public UTF8StringList u8slistTaskIDs;
        public AsnTaskSetEntriesStateArgument(params object[] values) : base(values) { }
    }
    public class AsnTaskSetEntriesStateResult : AsnSeq { public AsnTaskSetEntriesStateResult(params object[] values) : base(values) { } }
    /// <summary>
    /// The order is journal entry ID, remote number, then contact, which is not alphabetical.
    /// </summary>
    public class AsnUpdateCallAndJournalContactAndNumberArgument : AsnSeq
    {
        public Asn1UTF8String u8sJournalEntryID; public Asn1UTF8String u8sRemoteNumberSC; public AsnNetDatabaseContact contact;
        public AsnUpdateCallAndJournalContactAndNumberArgument(params object[] values) : base(values) { }
    }
    public class AsnUpdateCallAndJournalContactAndNumberResult : AsnSeq
    {
        public AsnUpdateCallAndJournalContactAndNumberResult(params object[] values) : base(values) { }
    }
    /// <summary>
    /// Each journal update argument takes the journalList of IDs first and the new value second, so
    /// one request applies the same change to every listed entry.
    /// </summary>
    public class AsnUpdateJournalMemoArgument : AsnSeq
    {
        public UTF8StringList journalList; public Asn1UTF8String u8sMemoText;
        public AsnUpdateJournalMemoArgument(params object[] values) : base(values) { }
    }
    public class AsnUpdateJournalMemoResult : AsnSeq { public AsnUpdateJournalMemoResult(params object[] values) : base(values) { } }
    public class AsnUpdateJournalReadFlagArgument : AsnSeq
    {
        public UTF8StringList journalList; public Asn1Boolean bFlag;
        public AsnUpdateJournalReadFlagArgument(params object[] values) : base(values) { }
    }
    public class AsnUpdateJournalReadFlagResult : AsnSeq { public AsnUpdateJournalReadFlagResult(params object[] values) : base(values) { } }
    public class AsnUpdateJournalSubjectArgument : AsnSeq
    {
        public UTF8StringList journalList; public Asn1UTF8String u8sSubject;
        public AsnUpdateJournalSubjectArgument(params object[] values) : base(values) { }
    }
    public class AsnUpdateJournalSubjectResult : AsnSeq { public AsnUpdateJournalSubjectResult(params object[] values) : base(values) { } }
    public class AsnUpdateMyAbsentStateArgument : AsnSeq
    {
        public AsnAbsentState absentstate;
        public AsnUpdateMyAbsentStateArgument(params object[] values) : base(values) { }
    }
    /// <summary>
    /// Like AsnContactAppointmentState, it sends both the next appointment and the current list.
    /// Here the ID field is u8sContactID and the list is seqActualAppointments.
    /// </summary>
    public class AsnUpdateMyAppointmentArgument : AsnSeq
    {
        public AsnAppointmentEntry asnNextAppointment; public Asn1Integer iPresenceState; public AsnOptionalParameters optionalParams;
        public SEQAppointmentList seqActualAppointments; public Asn1UTF8String u8sContactID;
        public AsnUpdateMyAppointmentArgument(params object[] values) : base(values) { }
    }
    /// <summary>
    /// Declares nothing of its own. It has the seventeen fields of AsnContactCallInformation and
    /// passes its constructor values to that class.
    /// </summary>
    public class AsnUpdateMyCallInformationArgument : AsnContactCallInformation
    {
        public AsnUpdateMyCallInformationArgument(params object[] values) : base(values) { }
    }
    public class AsnUpdateMyContactConfigurationArgument : AsnSeq
    {
        public AsnContact contactChanged;
        public AsnUpdateMyContactConfigurationArgument(params object[] values) : base(values) { }
    }
    public class AsnUpdateMyCustomNoteArgument : AsnSeq
    {
        public AsnCustomNote customnote;
        public AsnUpdateMyCustomNoteArgument(params object[] values) : base(values) { }
    }
    /// <summary>
    /// The same fields as AsnNotifyLineForwardStateArgument minus iContactFeatureSet and
    /// optionalParams, so positions differ from the second field on.
    /// </summary>
    public class AsnUpdateMyPhoneForwardStateArgument : AsnSeq
    {
        public Asn1Integer iPresenceState; public AsnLineForwardList seqLineForwards; public Asn1UTF8String u8sContactID;
        public Asn1UTF8String u8sLinenumber;
        public AsnUpdateMyPhoneForwardStateArgument(params object[] values) : base(values) { }
    }
    /// <summary>
    /// Three separate rights integers plus the object ID they belong to, in alphabetical order.
    /// </summary>
    public class AsnUserDynamicRights : AsnSeq
    {
        public Asn1Integer iPhoneControlRightsPrimary; public Asn1Integer iPhoneControlRightsSecondary;
        public Asn1Integer iPresenceRights; public AsnOptionalParameters optionalParams; public Asn1UTF8String u8sObjectID;
        public AsnUserDynamicRights(params object[] values) : base(values) { }
    }
    public class AsnUserDynamicRightsList : AsnList<AsnUserDynamicRights> { public AsnUserDynamicRightsList(params object[] values) : base(values) { } }
    public class AsnUserMonitorLine : AsnSeq { public Asn1UTF8String u8sPhoneNumber; public AsnUserMonitorLine(params object[] values) : base(values) { } }
    public class AsnUserMonitorLineList : AsnList<AsnUserMonitorLine> { public AsnUserMonitorLineList(params object[] values) : base(values) { } }
    /// <summary>
    /// Nineteen alphabetical fields, including u8sPassword and the nested contact, property bag,
    /// dynamic rights and monitored lines. u8sobjectGUID sorts between u8sMailboxNumber and
    /// u8sPassword ignoring case.
    /// </summary>
    public class AsnUserProfile : AsnSeq
    {
        public AsnNetDatabaseContact asnUserContact; public AsnUserPropertyBag asnUserPropertyBag; public Asn1Integer iEnabled;
        public Asn1Integer iMonitorLineRights; public Asn1Integer iUserStaticRights; public AsnOptionalParameters optionalParams;
        public Asn1UTF8String u8sCallRecordingNumber; public Asn1UTF8String u8sDNPath; public Asn1UTF8String u8sHomeServer;
        public Asn1UTF8String u8sMailboxNumber; public Asn1UTF8String u8sobjectGUID; public Asn1UTF8String u8sPassword;
        public Asn1UTF8String u8sPhoneNumber; public Asn1UTF8String u8sPhoneSecondary; public Asn1UTF8String u8sSAMAccountName;
        public Asn1UTF8String u8sSIPURI; public Asn1UTF8String u8sUserName; public AsnUserDynamicRightsList userDynamicRights;
        public AsnUserMonitorLineList userMonitorLineList;
        public AsnUserProfile(params object[] values) : base(values) { }
    }
    public class AsnUserProfileList : AsnList<AsnUserProfile> { public AsnUserProfileList(params object[] values) : base(values) { } }
    /// <summary>
    /// A one-field wrapper around a string-pair list, so properties are key/value strings with no
    /// typed values.
    /// </summary>
    public class AsnUserPropertyBag : AsnSeq { public AsnStringPairList asnProperties; public AsnUserPropertyBag(params object[] values) : base(values) { } }
    /// <summary>
    /// Content and its description are both octet strings, so both are carried as raw bytes.
    /// </summary>
    public class AsnXMLClientContent : AsnSeq
    {
        public AsnOptionalParameters optionalParams; public Asn1OctetString osXMLContent; public Asn1OctetString osXMLContentDescription;
        public AsnXMLClientContent(params object[] values) : base(values) { }
    }
    public class SEQActivityList : AsnList<AsnActivitiesSetEntry> { public SEQActivityList(params object[] values) : base(values) { } }
    public class SEQAppointmentList : AsnList<AsnAppointmentEntry> { public SEQAppointmentList(params object[] values) : base(values) { } }
    public class SEQContactStatusParameter : AsnList<AsnContactStatusParameter> { public SEQContactStatusParameter(params object[] values) : base(values) { } }
    public class SEQContactStatusRequest : AsnList<AsnContactStatusRequestEntry> { public SEQContactStatusRequest(params object[] values) : base(values) { } }
    /// <summary>
    /// A SEQUENCE OF INTEGER, used by AsnContactStatusRequestEntry.listDeactivateNotify.
    /// </summary>
    public class SEQInteger : AsnList<Asn1Integer> { public SEQInteger(params object[] values) : base(values) { } }
    /// <summary>
    /// The plain list of UTF-8 strings used for ID lists, URIs, DNs and rule lists throughout these
    /// messages.
    /// </summary>
    public class UTF8StringList : AsnList<Asn1UTF8String> { public UTF8StringList(params object[] values) : base(values) { } }
}
