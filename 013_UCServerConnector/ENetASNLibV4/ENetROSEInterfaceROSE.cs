/*
 * Defines the numeric operation codes of a ROSE protocol and an abstract base that turns those
 * codes into typed calls in both directions. Outgoing requests and one-way messages are thin
 * wrappers that pair a typed argument with its code and hand both to AsnInvoke or AsnEvent of the
 * base class. Incoming operations go the other way. A module dispatcher looks the code up in a
 * static table and checks that the entry belongs to its module. It then builds and decodes the
 * argument type the entry names through AsnCodec and raises the event whose name the entry holds,
 * reading that event's backing field by reflection. The table's event names, its argument types
 * and the delegate signatures must agree by hand, since the compiler does not tie them together.
 */
using System;
using System.Collections.Generic;
using System.Reflection;
using Com.Garlabex.Asn1.Runtime;
using ENetCLRLib;

namespace ENetASNLibV4
{
    /// <summary>Operation codes of the protocol, numbered once here; client and server both use this table.</summary>
    public enum ENetUCOperation
    {
        /// <summary>
        /// Every member has an explicit value, and together they run from 1 to 144 without gaps.
        /// The number, not the name or the position, is what the wrappers pass on as (int) and what
        /// Dispatch casts back. Renumbering a member therefore changes both the code sent and the
        /// table entry an incoming code matches. Adding a member with a fresh value leaves all
        /// other codes as they were. Example: Invoke_asnAVMakeCall sends 6, and an incoming 3 maps
        /// back to AVCallStateChanged.
        /// </summary>
        AVAlert = 1, AVCallMessage = 2, AVCallStateChanged = 3, AVConnect = 4, AVDropCall = 5, AVMakeCall = 6, AVNewCall = 7,
        AbsentStateGetUser = 8, AbsentStateReset = 9, AbsentStateSetUser = 10, ActivitiesSetEntryList = 11,
        ActivitySourceContentPush = 12, ActivitySourceRegister = 13, ActivitySourceUnregister = 14, AdminAddGroupProfile = 15,
        AdminAddUserProfile = 16, AdminFindGroupProfiles = 17, AdminGetUserProfile = 18, AdminGetUserProfiles = 19,
        AdminLogin = 20, AdminRemoveGroupProfile = 21, AdminRemoveUserProfile = 22, AdminSetGroupProfile = 23,
        AppointmentGetActualEntrysForUser = 24, AppointmentGetAllEntriesForUser = 25, AppointmentRemoveEntry = 26,
        AppointmentSetEntry = 27, AppointmentSetEntryList = 28, AppointmentSetSeriesEntriesList = 29, AppsRegisterPush = 30,
        ClientCapabilitiesChanged = 31, CloseContacts = 32, ContactAbsentStateChanged = 33, ContactAppointmentStateChanged = 34,
        ContactCallInformationChanged = 35, ContactCustomNoteChanged = 36, ContactPhoneForwardStateChanged = 37,
        ContactSearchClose = 38, ContactStatusRequest = 39, ContactStatusResultEvent = 40, ConversationGetLog = 41,
        /// <summary>
        /// ConversationMessage (43) and ConversationStatus (44) are the only codes this class both
        /// sends as a waited request and accepts as an incoming operation. Both directions use the
        /// same argument types, and incoming ones are routed to the ChatV2 dispatcher.
        /// </summary>
        ConversationGetUnread = 42, ConversationMessage = 43, ConversationStatus = 44, CtiAnswerCall = 45, CtiCompleteCall = 46,
        CtiConference = 47, CtiDialDigits = 48, CtiDropCall = 49, CtiEnumPhoneLines = 50, CtiHold = 51, CtiLineMonitorStart = 52,
        CtiLineMonitorStop = 53, CtiLineSetDoNotDisturb = 54, CtiLineSetRemoteOffice = 55, CtiMakeCall = 56, CtiMergeCalls = 57,
        CtiNotifyConferenceCreated = 58, CtiNotifyConferenceDestroyed = 59, CtiNotifyConferencePartyAdded = 60,
        CtiNotifyConferencePartyRemoved = 61, CtiNotifyLineAddRemove = 62, CtiNotifyLineCallFeaturesChanged = 63,
        CtiNotifyLineCallInformationChanged = 64, CtiNotifyLineDoNotDisturbChanged = 65, CtiNotifyLineForwardingChanged = 66,
        CtiNotifyLineInfoChanged = 67, CtiNotifyLineRemoteOfficeChanged = 68, CtiPickupCall = 69, CtiRedirectCall = 70,
        CtiRemoveForward = 71, CtiSetForward = 72, CtiSetupConference = 73, CtiSnapshotPhoneLine = 74,
        CtiStartCallRecording = 75, CtiStopCallRecording = 76, CtiSwapHold = 77, CustomNoteSet = 78, DeleteJournalEntries = 79,
        FindContacts = 80, GetClientCapabilities = 81, GetClientXMLContent = 82, GetDatabaseManagerSettings = 83,
        /// <summary>
        /// The Invoke_ wrappers for GetLocationInformation (87) and GetLocationInformation2 (88)
        /// take the same argument type and differ only in code and result type. The code handed to
        /// AsnInvoke is what tells the two requests apart.
        /// </summary>
        GetJournalEntries = 84, GetJournalEntriesCount = 85, GetLicensedFeatureCount = 86, GetLocationInformation = 87,
        /// <summary>
        /// GetMetaPhoneBooksSettings (89) and GetMetaSettings (90) share both their argument and
        /// their result types in the wrappers below. Only the code distinguishes them, so a
        /// mixed-up wrapper would still compile.
        /// </summary>
        GetLocationInformation2 = 88, GetMetaPhoneBooksSettings = 89, GetMetaSettings = 90, GetOfflineJournal = 91,
        GetSettingsDynamicGroupRights = 92, GetSettingsDynamicRights = 93, GetSettingsGlobalDynamicRights = 94,
        /// <summary>
        /// KeepAlive (99) is only sent, through Event_asnKeepAlive. The incoming table has no entry
        /// for 99, so an incoming operation with that code gets ROSE_REJECT_UNKNOWNOPERATION from
        /// every dispatcher.
        /// </summary>
        GetTaskEntryCount = 95, GetUserManagerSettings = 96, JournalEntryChanged = 97, JournalEntryGet = 98, KeepAlive = 99,
        /// <summary>
        /// LocationInformationChanged (100) is received and handled by the Common dispatcher.
        /// Logoff (101) is only sent one-way, while Logon (102) is a waited request with its own
        /// AsnLogonError type.
        /// </summary>
        LocationInformationChanged = 100, Logoff = 101, Logon = 102, MarkAllJournalEntriesAsRead = 103,
        MobileRegisterDevice = 104, MyPresenceRightsChallenge = 105, MyUpdateClientContent = 106,
        /// <summary>
        /// OperationComplete (109) is never sent by a wrapper here. It is only received, through
        /// the ROSEInterface dispatcher, and raises the OperationComplete event.
        /// </summary>
        NegotiateServerConnection = 107, OpenContacts = 108, OperationComplete = 109, PresenceStateChanged = 110,
        RequestLargeProfileImage = 111, RequestMyPresenceRightsChallenge = 112, RequestSTUNandTURN = 113,
        /// <summary>
        /// STUNandTURNConfigChanged (114) is only received, through the AV dispatcher.
        /// SetClientCapabilities (117) is both sent one-way and received through the Common
        /// dispatcher, with the same argument type either way.
        /// </summary>
        STUNandTURNConfigChanged = 114, SetActivityContentPush = 115, SetClientAuthentication = 116, SetClientCapabilities = 117,
        SetClientIdleState = 118, SetClientXMLContent = 119, SetSettingsDynamicRights = 120,
        SettingsDynamicGroupRightsChanged = 121, SettingsDynamicRightsChanged = 122, SettingsGlobalDynamicRightsChanged = 123,
        StartTLS = 124, TaskAddEntry = 125, TaskDelegateEntries = 126, TaskGetEntries = 127, TaskItemsAdded = 128,
        TaskItemsModified = 129, TaskItemsRemoved = 130, TaskModifyEntries = 131, TaskRemoveEntries = 132,
        TaskSetEntriesReminder = 133, TaskSetEntriesState = 134, UpdateCallAndJournalContactAndNumber = 135,
        UpdateJournalMemo = 136, UpdateJournalReadFlag = 137, UpdateJournalSubject = 138, UpdateMyAbsentState = 139,
        UpdateMyAppointment = 140, UpdateMyCallInformation = 141, UpdateMyContactConfiguration = 142, UpdateMyCustomNote = 143,
        /// <summary>
        /// 144 is the highest code defined. The cast in Dispatch accepts larger numbers without
        /// complaint, but they find no table entry and are rejected.
        /// </summary>
        UpdateMyPhoneForwardState = 144
    }

    /// <summary>
    /// The ROSE interface of the UC server protocol on top of 002's SnaccROSEBase: Invoke_* sends a
    /// request and waits for its result or error, Event_* sends a one-way message, and the events
    /// below are raised for what the server sends. The OnInvokeENetUC_*ROSE dispatchers each
    /// handle the incoming operations of one protocol module and answer ROSE_REJECT_UNKNOWNOPERATION
    /// for any other, so the derived OnInvoke can try them in turn.
    /// </summary>
    public abstract class ENetROSEInterfaceROSE : SnaccROSEBase
    {
        /// <summary>
        /// Modules only group incoming operations among the dispatchers. An entry's Module is
        /// compared with the value its calling dispatcher passes, and nothing converts these values
        /// to numbers or sends them, so their order has no meaning. Of the fifteen modules, only
        /// AV, Common, ROSEInterface, ChatV2, CTI, Journal and ClientContent are named by a table
        /// entry.
        /// </summary>
        protected enum E_MODULE { Transport, Auth, ROSEInterface, Common, AV, Admin, CTI, UMReplicator, ChatV2, Chat, Journal, PresenceV2, ClientContent, ClientUpdate, System }

        /// <summary>
        /// One row of the incoming table. Its fields are readonly and set once by the constructor.
        /// The static table holds the single instance per operation, so every Dispatch call reads
        /// the same objects.
        /// </summary>
        private sealed class Incoming
        {
            /// <summary>
            /// Event must spell the name of an event declared in this class exactly, because
            /// Dispatch fetches that event's compiler-generated private field by the string. A
            /// misspelt name makes GetField return null, and the GetValue call on it then throws.
            /// ArgumentType must be creatable by AsnCodec.Create, that is through a parameterless
            /// constructor or one taking an object array. It must also be the parameter type of the
            /// event's delegate, or assignable to it.
            /// </summary>
            public readonly E_MODULE Module; public readonly Type ArgumentType; public readonly string Event;
            public Incoming(E_MODULE module, Type argumentType, string eventName) { Module = module; ArgumentType = argumentType; Event = eventName; }
        }

        /// <summary>The operations the server sends: module, argument type and the event raised.</summary>
        private static readonly Dictionary<ENetUCOperation, Incoming> s_Incoming = new Dictionary<ENetUCOperation, Incoming>
        {
            { ENetUCOperation.AVAlert, new Incoming(E_MODULE.AV, typeof(AsnAVAlertArgument), "AVAlert") },
            { ENetUCOperation.AVCallMessage, new Incoming(E_MODULE.AV, typeof(AsnAVCallMessageArgument), "AVCallMessage") },
            { ENetUCOperation.AVCallStateChanged, new Incoming(E_MODULE.AV, typeof(AsnAVCallStateChangedArgument), "AVCallStateChanged") },
            { ENetUCOperation.AVConnect, new Incoming(E_MODULE.AV, typeof(AsnAVConnectArgument), "AVConnect") },
            { ENetUCOperation.AVDropCall, new Incoming(E_MODULE.AV, typeof(AsnAVDropCallArgument), "AVDropCall") },
            { ENetUCOperation.AVNewCall, new Incoming(E_MODULE.AV, typeof(AsnAVNewCallArgument), "AVNewCall") },
            { ENetUCOperation.ActivitySourceContentPush, new Incoming(E_MODULE.Common, typeof(AsnGetActivityContentPushArgument), "ActivitySourceContentPush") },
            { ENetUCOperation.ClientCapabilitiesChanged, new Incoming(E_MODULE.Common, typeof(AsnClientCapabilitiesChangedArgument), "ClientCapabilitiesChanged") },
            { ENetUCOperation.ContactAbsentStateChanged, new Incoming(E_MODULE.ROSEInterface, typeof(AsnContactAbsentState), "ContactAbsentStateChanged") },
            { ENetUCOperation.ContactAppointmentStateChanged, new Incoming(E_MODULE.ROSEInterface, typeof(AsnContactAppointmentState), "ContactAppointmentStateChanged") },
            { ENetUCOperation.ContactCallInformationChanged, new Incoming(E_MODULE.ROSEInterface, typeof(AsnContactCallInformationChangedArgument), "ContactCallInformationChanged") },
            { ENetUCOperation.ContactCustomNoteChanged, new Incoming(E_MODULE.ROSEInterface, typeof(AsnCustomNote), "ContactCustomNoteChanged") },
            { ENetUCOperation.ContactPhoneForwardStateChanged, new Incoming(E_MODULE.ROSEInterface, typeof(AsnContactPhoneForwardStateChangedArgument), "ContactPhoneForwardStateChanged") },
            { ENetUCOperation.ContactStatusResultEvent, new Incoming(E_MODULE.ROSEInterface, typeof(AsnContactStatusResultEntry), "ContactStatusResultEvent") },
            { ENetUCOperation.ConversationMessage, new Incoming(E_MODULE.ChatV2, typeof(AsnConversationMessage), "ConversationMessage") },
            { ENetUCOperation.ConversationStatus, new Incoming(E_MODULE.ChatV2, typeof(AsnConversationStatusArgument), "ConversationStatus") },
            { ENetUCOperation.CtiNotifyConferenceCreated, new Incoming(E_MODULE.CTI, typeof(AsnCtiNotifyConferenceCreatedArgument), "CtiNotifyConferenceCreated") },
            { ENetUCOperation.CtiNotifyConferenceDestroyed, new Incoming(E_MODULE.CTI, typeof(AsnCtiNotifyConferenceDestroyedArgument), "CtiNotifyConferenceDestroyed") },
            { ENetUCOperation.CtiNotifyConferencePartyAdded, new Incoming(E_MODULE.CTI, typeof(AsnCtiNotifyConferencePartyAddedArgument), "CtiNotifyConferencePartyAdded") },
            { ENetUCOperation.CtiNotifyConferencePartyRemoved, new Incoming(E_MODULE.CTI, typeof(AsnCtiNotifyConferencePartyRemovedArgument), "CtiNotifyConferencePartyRemoved") },
            { ENetUCOperation.CtiNotifyLineAddRemove, new Incoming(E_MODULE.CTI, typeof(AsnCtiNotifyLineAddRemoveArgument), "CtiNotifyLineAddRemove") },
            { ENetUCOperation.CtiNotifyLineCallFeaturesChanged, new Incoming(E_MODULE.CTI, typeof(AsnCtiNotifyLineCallFeaturesChangedArgument), "CtiNotifyLineCallFeaturesChanged") },
            { ENetUCOperation.CtiNotifyLineCallInformationChanged, new Incoming(E_MODULE.CTI, typeof(AsnCtiNotifyLineCallInformationChangedArgument), "CtiNotifyLineCallInformationChanged") },
            { ENetUCOperation.CtiNotifyLineDoNotDisturbChanged, new Incoming(E_MODULE.CTI, typeof(AsnCtiNotifyLineDoNotDisturbChangedArgument), "CtiNotifyLineDoNotDisturbChanged") },
            { ENetUCOperation.CtiNotifyLineForwardingChanged, new Incoming(E_MODULE.CTI, typeof(AsnCtiNotifyLineForwardingChangedArgument), "CtiNotifyLineForwardingChanged") },
            { ENetUCOperation.CtiNotifyLineInfoChanged, new Incoming(E_MODULE.CTI, typeof(AsnCtiNotifyLineInfoChangedArgument), "CtiNotifyLineInfoChanged") },
            { ENetUCOperation.CtiNotifyLineRemoteOfficeChanged, new Incoming(E_MODULE.CTI, typeof(AsnCtiNotifyLineRemoteOfficeChangedArgument), "CtiNotifyLineRemoteOfficeChanged") },
            { ENetUCOperation.JournalEntryChanged, new Incoming(E_MODULE.Journal, typeof(AsnJournalEntryChangedArgument), "JournalEntryChanged") },
            { ENetUCOperation.LocationInformationChanged, new Incoming(E_MODULE.Common, typeof(AsnLocationInformationChangedArgument), "LocationInformationChanged") },
            { ENetUCOperation.MyPresenceRightsChallenge, new Incoming(E_MODULE.ROSEInterface, typeof(AsnMyPresenceRightsChallengeArgument), "MyPresenceRightsChallenge") },
            { ENetUCOperation.MyUpdateClientContent, new Incoming(E_MODULE.ClientContent, typeof(AsnMyUpdateClientContentArgument), "MyUpdateClientContent") },
            { ENetUCOperation.OperationComplete, new Incoming(E_MODULE.ROSEInterface, typeof(AsnOperationCompleteArgument), "OperationComplete") },
            { ENetUCOperation.PresenceStateChanged, new Incoming(E_MODULE.ROSEInterface, typeof(AsnPresenceState), "PresenceStateChanged") },
            { ENetUCOperation.STUNandTURNConfigChanged, new Incoming(E_MODULE.AV, typeof(AsnSTUNandTURNConfigChangedArgument), "STUNandTURNConfigChanged") },
            { ENetUCOperation.SetClientCapabilities, new Incoming(E_MODULE.Common, typeof(AsnSetClientCapabilitiesArgument), "SetClientCapabilities") },
            { ENetUCOperation.SettingsDynamicGroupRightsChanged, new Incoming(E_MODULE.ROSEInterface, typeof(AsnSettingsDynamicGroupRightsChangedArgument), "SettingsDynamicGroupRightsChanged") },
            { ENetUCOperation.SettingsDynamicRightsChanged, new Incoming(E_MODULE.ROSEInterface, typeof(AsnSettingsDynamicRightsChangedArgument), "SettingsDynamicRightsChanged") },
            { ENetUCOperation.SettingsGlobalDynamicRightsChanged, new Incoming(E_MODULE.ROSEInterface, typeof(AsnSettingsGlobalDynamicRightsChangedArgument), "SettingsGlobalDynamicRightsChanged") },
            { ENetUCOperation.TaskItemsAdded, new Incoming(E_MODULE.Common, typeof(AsnTaskItemsAddedArgument), "TaskItemsAdded") },
            { ENetUCOperation.TaskItemsModified, new Incoming(E_MODULE.Common, typeof(AsnTaskItemsModifiedArgument), "TaskItemsModified") },
            { ENetUCOperation.TaskItemsRemoved, new Incoming(E_MODULE.Common, typeof(AsnTaskItemsRemovedArgument), "TaskItemsRemoved") },
            { ENetUCOperation.UpdateMyAbsentState, new Incoming(E_MODULE.ROSEInterface, typeof(AsnUpdateMyAbsentStateArgument), "UpdateMyAbsentState") },
            { ENetUCOperation.UpdateMyAppointment, new Incoming(E_MODULE.ROSEInterface, typeof(AsnUpdateMyAppointmentArgument), "UpdateMyAppointment") },
            { ENetUCOperation.UpdateMyCallInformation, new Incoming(E_MODULE.ROSEInterface, typeof(AsnUpdateMyCallInformationArgument), "UpdateMyCallInformation") },
            { ENetUCOperation.UpdateMyContactConfiguration, new Incoming(E_MODULE.ROSEInterface, typeof(AsnUpdateMyContactConfigurationArgument), "UpdateMyContactConfiguration") },
            { ENetUCOperation.UpdateMyCustomNote, new Incoming(E_MODULE.ROSEInterface, typeof(AsnUpdateMyCustomNoteArgument), "UpdateMyCustomNote") },
            { ENetUCOperation.UpdateMyPhoneForwardState, new Incoming(E_MODULE.ROSEInterface, typeof(AsnUpdateMyPhoneForwardStateArgument), "UpdateMyPhoneForwardState") }
        };

        #region Requests
        /// <summary>
        /// Each Invoke_ wrapper only fixes the operation code, here 6, and forwards its other four
        /// arguments unchanged to AsnInvoke. The caller creates the result and error objects and
        /// passes them in. The default timeout of -1 is passed through as it is, and AsnInvoke
        /// decides what it means. The long returned is AsnInvoke's own return value.
        /// </summary>
        public long Invoke_asnAVMakeCall(AsnAVMakeCallArgument argument, AsnAVMakeCallResult result, AsnAVMakeCallError error, int timeout = -1)
            => AsnInvoke(argument, result, error, timeout, (int)ENetUCOperation.AVMakeCall);
        /// <summary>
        /// AsnRequestError is the error type most requests share. Requests declared with an
        /// operation-specific error type, such as Invoke_asnAVMakeCall or Invoke_asnLogon, make the
        /// caller supply that type instead. The compiler then rejects the shared one for them.
        /// </summary>
        public long Invoke_asnAbsentStateGetUser(AsnAbsentStateGetUserArgument argument, AsnAbsentStateGetUserResult result, AsnRequestError error, int timeout = -1)
            => AsnInvoke(argument, result, error, timeout, (int)ENetUCOperation.AbsentStateGetUser);
        public long Invoke_asnAbsentStateReset(AsnAbsentStateResetArgument argument, AsnAbsentStateResetResult result, AsnRequestError error, int timeout = -1)
            => AsnInvoke(argument, result, error, timeout, (int)ENetUCOperation.AbsentStateReset);
        public long Invoke_asnAbsentStateSetUser(AsnAbsentStateSetUserArgument argument, AsnAbsentStateSetUserResult result, AsnRequestError error, int timeout = -1)
            => AsnInvoke(argument, result, error, timeout, (int)ENetUCOperation.AbsentStateSetUser);
        public long Invoke_asnActivitiesSetEntryList(AsnActivitiesSetEntryListArgument argument, AsnActivitiesSetEntryListResult result, AsnRequestError error, int timeout = -1)
            => AsnInvoke(argument, result, error, timeout, (int)ENetUCOperation.ActivitiesSetEntryList);
        public long Invoke_asnActivitySourceRegister(AsnActivitySourceRegisterArgument argument, AsnActivitySourceRegisterResult result, AsnRequestError error, int timeout = -1)
            => AsnInvoke(argument, result, error, timeout, (int)ENetUCOperation.ActivitySourceRegister);
        public long Invoke_asnAdminAddGroupProfile(AsnAdminAddGroupProfileArgument argument, AsnAdminAddGroupProfileResult result, AsnRequestError error, int timeout = -1)
            => AsnInvoke(argument, result, error, timeout, (int)ENetUCOperation.AdminAddGroupProfile);
        public long Invoke_asnAdminAddUserProfile(AsnAdminAddUserProfileArgument argument, AsnAdminAddUserProfileResult result, AsnAdminAddUserProfileError error, int timeout = -1)
            => AsnInvoke(argument, result, error, timeout, (int)ENetUCOperation.AdminAddUserProfile);
        public long Invoke_asnAdminFindGroupProfiles(AsnAdminFindGroupProfilesArgument argument, AsnAdminFindGroupProfilesResult result, AsnRequestError error, int timeout = -1)
            => AsnInvoke(argument, result, error, timeout, (int)ENetUCOperation.AdminFindGroupProfiles);
        public long Invoke_asnAdminGetUserProfile(AsnAdminGetUserProfileArgument argument, AsnAdminGetUserProfileResult result, AsnAdminGetUserProfileError error, int timeout = -1)
            => AsnInvoke(argument, result, error, timeout, (int)ENetUCOperation.AdminGetUserProfile);
        public long Invoke_asnAdminGetUserProfiles(AsnAdminGetUserProfilesArgument argument, AsnAdminGetUserProfilesResult result, AsnAdminGetUserProfilesError error, int timeout = -1)
            => AsnInvoke(argument, result, error, timeout, (int)ENetUCOperation.AdminGetUserProfiles);
        public long Invoke_asnAdminLogin(AsnAdminLoginArgument argument, AsnAdminLoginResult result, AsnRequestError error, int timeout = -1)
            => AsnInvoke(argument, result, error, timeout, (int)ENetUCOperation.AdminLogin);
        public long Invoke_asnAdminRemoveGroupProfile(AsnAdminRemoveGroupProfileArgument argument, AsnAdminRemoveGroupProfileResult result, AsnRequestError error, int timeout = -1)
            => AsnInvoke(argument, result, error, timeout, (int)ENetUCOperation.AdminRemoveGroupProfile);
        public long Invoke_asnAdminRemoveUserProfile(AsnAdminRemoveUserProfileArgument argument, AsnAdminRemoveUserProfileResult result, AsnAdminRemoveUserProfileError error, int timeout = -1)
            => AsnInvoke(argument, result, error, timeout, (int)ENetUCOperation.AdminRemoveUserProfile);
        public long Invoke_asnAdminSetGroupProfile(AsnAdminSetGroupProfileArgument argument, AsnAdminSetGroupProfileResult result, AsnRequestError error, int timeout = -1)
            => AsnInvoke(argument, result, error, timeout, (int)ENetUCOperation.AdminSetGroupProfile);
        public long Invoke_asnAppointmentGetActualEntrysForUser(AsnAppointmentGetActualEntryForUserArgument argument, AsnAppointmentGetActualEntryForUserResult result, AsnRequestError error, int timeout = -1)
            => AsnInvoke(argument, result, error, timeout, (int)ENetUCOperation.AppointmentGetActualEntrysForUser);
        public long Invoke_asnAppointmentGetAllEntriesForUser(AsnAppointmentGetAllEntriesForUserArgument argument, AsnAppointmentGetAllEntriesForUserResult result, AsnRequestError error, int timeout = -1)
            => AsnInvoke(argument, result, error, timeout, (int)ENetUCOperation.AppointmentGetAllEntriesForUser);
        public long Invoke_asnAppointmentRemoveEntry(AsnAppointmentRemoveEntryArgument argument, AsnAppointmentRemoveEntryResult result, AsnRequestError error, int timeout = -1)
            => AsnInvoke(argument, result, error, timeout, (int)ENetUCOperation.AppointmentRemoveEntry);
        public long Invoke_asnAppointmentSetEntry(AsnAppointmentSetEntryArgument argument, AsnAppointmentSetEntryResult result, AsnRequestError error, int timeout = -1)
            => AsnInvoke(argument, result, error, timeout, (int)ENetUCOperation.AppointmentSetEntry);
        public long Invoke_asnAppointmentSetEntryList(AsnAppointmentSetEntryListArgument argument, AsnAppointmentSetEntryListResult result, AsnRequestError error, int timeout = -1)
            => AsnInvoke(argument, result, error, timeout, (int)ENetUCOperation.AppointmentSetEntryList);
        public long Invoke_asnAppointmentSetSeriesEntriesList(AsnAppointmentSetSeriesEntriesListArgument argument, AsnAppointmentSetSeriesEntriesListResult result, AsnRequestError error, int timeout = -1)
            => AsnInvoke(argument, result, error, timeout, (int)ENetUCOperation.AppointmentSetSeriesEntriesList);
        public long Invoke_asnAppsRegisterPush(AsnAppsRegisterPushArgument argument, AsnAppsRegisterPushResult result, AsnRequestError error, int timeout = -1)
            => AsnInvoke(argument, result, error, timeout, (int)ENetUCOperation.AppsRegisterPush);
        public long Invoke_asnCloseContacts(AsnCloseContactsArgument argument, AsnCloseContactsResult result, AsnRequestError error, int timeout = -1)
            => AsnInvoke(argument, result, error, timeout, (int)ENetUCOperation.CloseContacts);
        public long Invoke_asnContactSearchClose(AsnContactSearchCloseArgument argument, AsnContactSearchCloseResult result, AsnRequestError error, int timeout = -1)
            => AsnInvoke(argument, result, error, timeout, (int)ENetUCOperation.ContactSearchClose);
        /// <summary>
        /// ContactStatusRequest is code 39. ContactStatusResultEvent is a different code, 40. It
        /// arrives as its own incoming operation through the ROSEInterface dispatcher and raises
        /// its own event, separately from this call.
        /// </summary>
        public long Invoke_asnContactStatusRequest(AsnContactStatusRequestArgument argument, AsnContactStatusRequestResult result, AsnRequestError error, int timeout = -1)
            => AsnInvoke(argument, result, error, timeout, (int)ENetUCOperation.ContactStatusRequest);
        public long Invoke_asnConversationGetLog(AsnConversationGetLogArgument argument, AsnConversationGetLogResult result, AsnRequestError error, int timeout = -1)
            => AsnInvoke(argument, result, error, timeout, (int)ENetUCOperation.ConversationGetLog);
        public long Invoke_asnConversationGetUnread(AsnConversationGetUnreadArgument argument, AsnConversationGetUnreadResult result, AsnRequestError error, int timeout = -1)
            => AsnInvoke(argument, result, error, timeout, (int)ENetUCOperation.ConversationGetUnread);
        /// <summary>
        /// The argument type here is the same AsnConversationMessage that the incoming
        /// ConversationMessage event delivers. A message sent by this wrapper and one received
        /// under code 43 therefore have one shape.
        /// </summary>
        public long Invoke_asnConversationMessage(AsnConversationMessage argument, AsnConversationMessageResult result, AsnRequestError error, int timeout = -1)
            => AsnInvoke(argument, result, error, timeout, (int)ENetUCOperation.ConversationMessage);
        public long Invoke_asnConversationStatus(AsnConversationStatusArgument argument, AsnConversationStatusResult result, AsnRequestError error, int timeout = -1)
            => AsnInvoke(argument, result, error, timeout, (int)ENetUCOperation.ConversationStatus);
        public long Invoke_asnCtiAnswerCall(AsnCtiAnswerCallArgument argument, AsnCtiAnswerCallResult result, AsnRequestError error, int timeout = -1)
            => AsnInvoke(argument, result, error, timeout, (int)ENetUCOperation.CtiAnswerCall);
        public long Invoke_asnCtiCompleteCall(AsnCtiCompleteCallArgument argument, AsnCtiCompleteCallResult result, AsnRequestError error, int timeout = -1)
            => AsnInvoke(argument, result, error, timeout, (int)ENetUCOperation.CtiCompleteCall);
        public long Invoke_asnCtiConference(AsnCtiConferenceArgument argument, AsnCtiConferenceResult result, AsnRequestError error, int timeout = -1)
            => AsnInvoke(argument, result, error, timeout, (int)ENetUCOperation.CtiConference);
        public long Invoke_asnCtiDialDigits(AsnCtiDialDigitsArgument argument, AsnCtiDialDigitsResult result, AsnRequestError error, int timeout = -1)
            => AsnInvoke(argument, result, error, timeout, (int)ENetUCOperation.CtiDialDigits);
        public long Invoke_asnCtiDropCall(AsnCtiDropCallArgument argument, AsnCtiDropCallResult result, AsnRequestError error, int timeout = -1)
            => AsnInvoke(argument, result, error, timeout, (int)ENetUCOperation.CtiDropCall);
        public long Invoke_asnCtiEnumPhoneLines(AsnCtiEnumPhoneLinesArgument argument, AsnCtiEnumPhoneLinesResult result, AsnCtiEnumPhoneLinesError error, int timeout = -1)
            => AsnInvoke(argument, result, error, timeout, (int)ENetUCOperation.CtiEnumPhoneLines);
        public long Invoke_asnCtiHold(AsnCtiHoldArgument argument, AsnCtiHoldResult result, AsnRequestError error, int timeout = -1)
            => AsnInvoke(argument, result, error, timeout, (int)ENetUCOperation.CtiHold);
        public long Invoke_asnCtiLineMonitorStart(AsnCtiLineMonitorStartArgument argument, AsnCtiLineMonitorStartResult result, AsnCtiLineMonitorStartError error, int timeout = -1)
            => AsnInvoke(argument, result, error, timeout, (int)ENetUCOperation.CtiLineMonitorStart);
        public long Invoke_asnCtiLineMonitorStop(AsnCtiLineMonitorStopArgument argument, AsnCtiLineMonitorStopResult result, AsnCtiLineMonitorStopError error, int timeout = -1)
            => AsnInvoke(argument, result, error, timeout, (int)ENetUCOperation.CtiLineMonitorStop);
        public long Invoke_asnCtiLineSetDoNotDisturb(AsnCtiLineSetDoNotDisturbArgument argument, AsnCtiLineSetDoNotDisturbResult result, AsnCtiLineSetDoNotDisturbError error, int timeout = -1)
            => AsnInvoke(argument, result, error, timeout, (int)ENetUCOperation.CtiLineSetDoNotDisturb);
        public long Invoke_asnCtiLineSetRemoteOffice(AsnCtiLineSetRemoteOfficeArgument argument, AsnCtiLineSetRemoteOfficeResult result, AsnCtiLineSetRemoteOfficeError error, int timeout = -1)
            => AsnInvoke(argument, result, error, timeout, (int)ENetUCOperation.CtiLineSetRemoteOffice);
        /// <summary>
        /// CtiMakeCall is code 56 with its own argument, result and error types. It is distinct
        /// from AVMakeCall, code 6, so choosing the other wrapper sends a different operation.
        /// </summary>
        public long Invoke_asnCtiMakeCall(AsnCtiMakeCallArgument argument, AsnCtiMakeCallResult result, AsnCtiMakeCallError error, int timeout = -1)
            => AsnInvoke(argument, result, error, timeout, (int)ENetUCOperation.CtiMakeCall);
        public long Invoke_asnCtiMergeCalls(AsnCtiMergeCallsArgument argument, AsnCtiMergeCallsResult result, AsnRequestError error, int timeout = -1)
            => AsnInvoke(argument, result, error, timeout, (int)ENetUCOperation.CtiMergeCalls);
        public long Invoke_asnCtiPickupCall(AsnCtiPickupCallArgument argument, AsnCtiPickupCallResult result, AsnRequestError error, int timeout = -1)
            => AsnInvoke(argument, result, error, timeout, (int)ENetUCOperation.CtiPickupCall);
        public long Invoke_asnCtiRedirectCall(AsnCtiRedirectCallArgument argument, AsnCtiRedirectCallResult result, AsnRequestError error, int timeout = -1)
            => AsnInvoke(argument, result, error, timeout, (int)ENetUCOperation.CtiRedirectCall);
        public long Invoke_asnCtiRemoveForward(AsnCtiRemoveForwardArgument argument, AsnCtiRemoveForwardResult result, AsnRequestError error, int timeout = -1)
            => AsnInvoke(argument, result, error, timeout, (int)ENetUCOperation.CtiRemoveForward);
        public long Invoke_asnCtiSetForward(AsnCtiSetForwardArgument argument, AsnCtiSetForwardResult result, AsnRequestError error, int timeout = -1)
            => AsnInvoke(argument, result, error, timeout, (int)ENetUCOperation.CtiSetForward);
        public long Invoke_asnCtiSetupConference(AsnCtiSetupConferenceArgument argument, AsnCtiSetupConferenceResult result, AsnRequestError error, int timeout = -1)
            => AsnInvoke(argument, result, error, timeout, (int)ENetUCOperation.CtiSetupConference);
        public long Invoke_asnCtiSnapshotPhoneLine(AsnCtiSnapshotPhoneLineArgument argument, AsnCtiSnapshotPhoneLineResult result, AsnCtiSnapshotPhoneLineError error, int timeout = -1)
            => AsnInvoke(argument, result, error, timeout, (int)ENetUCOperation.CtiSnapshotPhoneLine);
        public long Invoke_asnCtiStartCallRecording(AsnCtiStartCallRecordingArgument argument, AsnCtiStartCallRecordingResult result, AsnRequestError error, int timeout = -1)
            => AsnInvoke(argument, result, error, timeout, (int)ENetUCOperation.CtiStartCallRecording);
        public long Invoke_asnCtiStopCallRecording(AsnCtiStopCallRecordingArgument argument, AsnCtiStopCallRecordingResult result, AsnRequestError error, int timeout = -1)
            => AsnInvoke(argument, result, error, timeout, (int)ENetUCOperation.CtiStopCallRecording);
        public long Invoke_asnCtiSwapHold(AsnCtiSwapHoldArgument argument, AsnCtiSwapHoldResult result, AsnRequestError error, int timeout = -1)
            => AsnInvoke(argument, result, error, timeout, (int)ENetUCOperation.CtiSwapHold);
        public long Invoke_asnCustomNoteSet(AsnCustomNoteSetArgument argument, AsnCustomNoteSetResult result, AsnRequestError error, int timeout = -1)
            => AsnInvoke(argument, result, error, timeout, (int)ENetUCOperation.CustomNoteSet);
        public long Invoke_asnDeleteJournalEntries(AsnDeleteJournalEntriesArgument argument, AsnDeleteJournalEntriesResult result, AsnRequestError error, int timeout = -1)
            => AsnInvoke(argument, result, error, timeout, (int)ENetUCOperation.DeleteJournalEntries);
        public long Invoke_asnFindContacts(AsnFindContactsArgument argument, AsnFindContactsResult result, AsnRequestError error, int timeout = -1)
            => AsnInvoke(argument, result, error, timeout, (int)ENetUCOperation.FindContacts);
        public long Invoke_asnGetClientCapabilities(AsnGetClientCapabilitiesArgument argument, AsnGetClientCapabilitiesResult result, AsnRequestError error, int timeout = -1)
            => AsnInvoke(argument, result, error, timeout, (int)ENetUCOperation.GetClientCapabilities);
        public long Invoke_asnGetClientXMLContent(AsnGetClientXMLContentArgument argument, AsnGetClientXMLContentResult result, AsnRequestError error, int timeout = -1)
            => AsnInvoke(argument, result, error, timeout, (int)ENetUCOperation.GetClientXMLContent);
        public long Invoke_asnGetDatabaseManagerSettings(AsnGetDatabaseManagerSettingsArgument argument, AsnGetDatabaseManagerSettingsResult result, AsnRequestError error, int timeout = -1)
            => AsnInvoke(argument, result, error, timeout, (int)ENetUCOperation.GetDatabaseManagerSettings);
        public long Invoke_asnGetJournalEntries(AsnGetJournalEntriesArgument argument, AsnGetJournalEntriesResult result, AsnRequestError error, int timeout = -1)
            => AsnInvoke(argument, result, error, timeout, (int)ENetUCOperation.GetJournalEntries);
        public long Invoke_asnGetJournalEntriesCount(AsnGetJournalEntriesCountArgument argument, AsnGetJournalEntriesCountResult result, AsnRequestError error, int timeout = -1)
            => AsnInvoke(argument, result, error, timeout, (int)ENetUCOperation.GetJournalEntriesCount);
        public long Invoke_asnGetLicensedFeatureCount(AsnGetLicensedFeatureCountArgument argument, AsnGetLicensedFeatureCountResult result, AsnRequestError error, int timeout = -1)
            => AsnInvoke(argument, result, error, timeout, (int)ENetUCOperation.GetLicensedFeatureCount);
        public long Invoke_asnGetLocationInformation(AsnGetLocationInformationArgument argument, AsnGetLocationInformationResult result, AsnRequestError error, int timeout = -1)
            => AsnInvoke(argument, result, error, timeout, (int)ENetUCOperation.GetLocationInformation);
        /// <summary>
        /// This takes the same argument type as Invoke_asnGetLocationInformation but sends code 88
        /// and expects AsnGetLocationInformation2Result. The caller must pass that result type, not
        /// the one for code 87.
        /// </summary>
        public long Invoke_asnGetLocationInformation2(AsnGetLocationInformationArgument argument, AsnGetLocationInformation2Result result, AsnRequestError error, int timeout = -1)
            => AsnInvoke(argument, result, error, timeout, (int)ENetUCOperation.GetLocationInformation2);
        /// <summary>
        /// The argument and result types are exactly those of Invoke_asnGetMetaSettings. Only the
        /// code differs: 89 here, 90 there.
        /// </summary>
        public long Invoke_asnGetMetaPhoneBooksSettings(AsnGetMetaSettingsArgument argument, AsnGetMetaSettingsResult result, AsnRequestError error, int timeout = -1)
            => AsnInvoke(argument, result, error, timeout, (int)ENetUCOperation.GetMetaPhoneBooksSettings);
        public long Invoke_asnGetMetaSettings(AsnGetMetaSettingsArgument argument, AsnGetMetaSettingsResult result, AsnRequestError error, int timeout = -1)
            => AsnInvoke(argument, result, error, timeout, (int)ENetUCOperation.GetMetaSettings);
        public long Invoke_asnGetOfflineJournal(AsnGetOfflineJournalArgument argument, AsnGetOfflineJournalResult result, AsnRequestError error, int timeout = -1)
            => AsnInvoke(argument, result, error, timeout, (int)ENetUCOperation.GetOfflineJournal);
        public long Invoke_asnGetSettingsDynamicGroupRights(AsnGetSettingsDynamicGroupRightsArgument argument, AsnGetSettingsDynamicGroupRightsResult result, AsnGetSettingsDynamicGroupRightsError error, int timeout = -1)
            => AsnInvoke(argument, result, error, timeout, (int)ENetUCOperation.GetSettingsDynamicGroupRights);
        public long Invoke_asnGetSettingsDynamicRights(AsnGetSettingsDynamicRightsArgument argument, AsnGetSettingsDynamicRightsResult result, AsnGetSettingsDynamicGroupRightsError error, int timeout = -1)
            => AsnInvoke(argument, result, error, timeout, (int)ENetUCOperation.GetSettingsDynamicRights);
        public long Invoke_asnGetSettingsGlobalDynamicRights(AsnGetSettingsGlobalDynamicRightsArgument argument, AsnGetSettingsGlobalDynamicRightsResult result, AsnGetSettingsGlobalDynamicRightsError error, int timeout = -1)
            => AsnInvoke(argument, result, error, timeout, (int)ENetUCOperation.GetSettingsGlobalDynamicRights);
        public long Invoke_asnGetTaskEntryCount(AsnGetTaskEntryCountArgument argument, AsnGetTaskEntryCountResult result, AsnRequestError error, int timeout = -1)
            => AsnInvoke(argument, result, error, timeout, (int)ENetUCOperation.GetTaskEntryCount);
        public long Invoke_asnGetUserManagerSettings(AsnGetUserManagerSettingsArgument argument, AsnGetUserManagerSettingsResult result, AsnGetUserManagerSettingsError error, int timeout = -1)
            => AsnInvoke(argument, result, error, timeout, (int)ENetUCOperation.GetUserManagerSettings);
        public long Invoke_asnJournalEntryGet(AsnJournalEntryGetArgument argument, AsnJournalEntryGetResult result, AsnRequestError error, int timeout = -1)
            => AsnInvoke(argument, result, error, timeout, (int)ENetUCOperation.JournalEntryGet);
        /// <summary>
        /// Logon is a waited request (code 102) with its own error type. The matching Logoff below
        /// is one-way and carries no result or error object.
        /// </summary>
        public long Invoke_asnLogon(AsnLogonArgument argument, AsnLogonResult result, AsnLogonError error, int timeout = -1)
            => AsnInvoke(argument, result, error, timeout, (int)ENetUCOperation.Logon);
        public long Invoke_asnMarkAllJournalEntriesAsRead(AsnMarkAllJournalEntriesAsReadArgument argument, AsnMarkAllJournalEntriesAsReadResult result, AsnRequestError error, int timeout = -1)
            => AsnInvoke(argument, result, error, timeout, (int)ENetUCOperation.MarkAllJournalEntriesAsRead);
        public long Invoke_asnMobileRegisterDevice(AsnMobileRegisterDeviceArgument argument, AsnMobileRegisterDeviceResult result, AsnMobileRegisterDeviceError error, int timeout = -1)
            => AsnInvoke(argument, result, error, timeout, (int)ENetUCOperation.MobileRegisterDevice);
        public long Invoke_asnNegotiateServerConnection(AsnNegotiateServerConnectionArgument argument, AsnNegotiateServerConnectionResult result, AsnNegotiateServerConnectionError error, int timeout = -1)
            => AsnInvoke(argument, result, error, timeout, (int)ENetUCOperation.NegotiateServerConnection);
        public long Invoke_asnOpenContacts(AsnOpenContactsArgument argument, AsnOpenContactsResult result, AsnRequestError error, int timeout = -1)
            => AsnInvoke(argument, result, error, timeout, (int)ENetUCOperation.OpenContacts);
        public long Invoke_asnRequestLargeProfileImage(AsnRequestLargeProfileImageArgument argument, AsnRequestLargeProfileImageResult result, AsnRequestError error, int timeout = -1)
            => AsnInvoke(argument, result, error, timeout, (int)ENetUCOperation.RequestLargeProfileImage);
        public long Invoke_asnSetActivityContentPush(AsnSetActivityContentPushArgument argument, AsnSetActivityContentPushResult result, AsnRequestError error, int timeout = -1)
            => AsnInvoke(argument, result, error, timeout, (int)ENetUCOperation.SetActivityContentPush);
        public long Invoke_asnSetClientAuthentication(AsnSetClientAuthenticationArgument argument, AsnSetClientAuthenticationResult result, AsnRequestError error, int timeout = -1)
            => AsnInvoke(argument, result, error, timeout, (int)ENetUCOperation.SetClientAuthentication);
        public long Invoke_asnSetClientIdleState(AsnSetClientIdleStateArgument argument, AsnSetClientIdleStateResult result, AsnRequestError error, int timeout = -1)
            => AsnInvoke(argument, result, error, timeout, (int)ENetUCOperation.SetClientIdleState);
        public long Invoke_asnSetClientXMLContent(AsnSetClientXMLContentArgument argument, AsnSetClientXMLContentResult result, AsnRequestError error, int timeout = -1)
            => AsnInvoke(argument, result, error, timeout, (int)ENetUCOperation.SetClientXMLContent);
        public long Invoke_asnSetSettingsDynamicRights(AsnSetSettingsDynamicRightsArgument argument, AsnSetSettingsDynamicRightsResult result, AsnSetSettingsDynamicRightsError error, int timeout = -1)
            => AsnInvoke(argument, result, error, timeout, (int)ENetUCOperation.SetSettingsDynamicRights);
        /// <summary>
        /// This wrapper sends code 124 like any other request. Nothing else in this class acts on
        /// its result.
        /// </summary>
        public long Invoke_asnStartTLS(AsnStartTLSArgument argument, AsnStartTLSResult result, AsnRequestError error, int timeout = -1)
            => AsnInvoke(argument, result, error, timeout, (int)ENetUCOperation.StartTLS);
        public long Invoke_asnTaskAddEntry(AsnTaskAddEntryArgument argument, AsnTaskAddEntryResult result, AsnRequestError error, int timeout = -1)
            => AsnInvoke(argument, result, error, timeout, (int)ENetUCOperation.TaskAddEntry);
        public long Invoke_asnTaskDelegateEntries(AsnTaskDelegateEntriesArgument argument, AsnTaskDelegateEntriesResult result, AsnRequestError error, int timeout = -1)
            => AsnInvoke(argument, result, error, timeout, (int)ENetUCOperation.TaskDelegateEntries);
        public long Invoke_asnTaskGetEntries(AsnTaskGetEntriesArgument argument, AsnTaskGetEntriesResult result, AsnRequestError error, int timeout = -1)
            => AsnInvoke(argument, result, error, timeout, (int)ENetUCOperation.TaskGetEntries);
        public long Invoke_asnTaskModifyEntries(AsnTaskModifyEntriesArgument argument, AsnTaskModifyEntriesResult result, AsnRequestError error, int timeout = -1)
            => AsnInvoke(argument, result, error, timeout, (int)ENetUCOperation.TaskModifyEntries);
        public long Invoke_asnTaskRemoveEntries(AsnTaskRemoveEntriesArgument argument, AsnTaskRemoveEntriesResult result, AsnRequestError error, int timeout = -1)
            => AsnInvoke(argument, result, error, timeout, (int)ENetUCOperation.TaskRemoveEntries);
        public long Invoke_asnTaskSetEntriesReminder(AsnTaskSetEntriesReminderArgument argument, AsnTaskSetEntriesReminderResult result, AsnRequestError error, int timeout = -1)
            => AsnInvoke(argument, result, error, timeout, (int)ENetUCOperation.TaskSetEntriesReminder);
        public long Invoke_asnTaskSetEntriesState(AsnTaskSetEntriesStateArgument argument, AsnTaskSetEntriesStateResult result, AsnRequestError error, int timeout = -1)
            => AsnInvoke(argument, result, error, timeout, (int)ENetUCOperation.TaskSetEntriesState);
        public long Invoke_asnUpdateCallAndJournalContactAndNumber(AsnUpdateCallAndJournalContactAndNumberArgument argument, AsnUpdateCallAndJournalContactAndNumberResult result, AsnRequestError error, int timeout = -1)
            => AsnInvoke(argument, result, error, timeout, (int)ENetUCOperation.UpdateCallAndJournalContactAndNumber);
        public long Invoke_asnUpdateJournalMemo(AsnUpdateJournalMemoArgument argument, AsnUpdateJournalMemoResult result, AsnRequestError error, int timeout = -1)
            => AsnInvoke(argument, result, error, timeout, (int)ENetUCOperation.UpdateJournalMemo);
        public long Invoke_asnUpdateJournalReadFlag(AsnUpdateJournalReadFlagArgument argument, AsnUpdateJournalReadFlagResult result, AsnRequestError error, int timeout = -1)
            => AsnInvoke(argument, result, error, timeout, (int)ENetUCOperation.UpdateJournalReadFlag);
        public long Invoke_asnUpdateJournalSubject(AsnUpdateJournalSubjectArgument argument, AsnUpdateJournalSubjectResult result, AsnRequestError error, int timeout = -1)
            => AsnInvoke(argument, result, error, timeout, (int)ENetUCOperation.UpdateJournalSubject);
        #endregion

        #region One-way messages
        /// <summary>
        /// Each Event_ wrapper forwards only the argument and the code to AsnEvent: no result
        /// object, no error object and no timeout. The five AV codes, ClientCapabilitiesChanged,
        /// CtiNotifyLineCallInformationChanged and SetClientCapabilities also appear in the
        /// incoming table. For those, the same code travels both ways with the same argument type
        /// as the matching event.
        /// </summary>
        public long Event_asnAVAlert(AsnAVAlertArgument argument) => AsnEvent(argument, (int)ENetUCOperation.AVAlert);
        public long Event_asnAVCallMessage(AsnAVCallMessageArgument argument) => AsnEvent(argument, (int)ENetUCOperation.AVCallMessage);
        public long Event_asnAVCallStateChanged(AsnAVCallStateChangedArgument argument) => AsnEvent(argument, (int)ENetUCOperation.AVCallStateChanged);
        public long Event_asnAVConnect(AsnAVConnectArgument argument) => AsnEvent(argument, (int)ENetUCOperation.AVConnect);
        public long Event_asnAVDropCall(AsnAVDropCallArgument argument) => AsnEvent(argument, (int)ENetUCOperation.AVDropCall);
        /// <summary>
        /// ActivitySourceRegister (13) is a waited request with a result, but
        /// ActivitySourceUnregister (14) exists only as this one-way message.
        /// </summary>
        public long Event_asnActivitySourceUnregister(AsnActivitySourceUnregisterArgument argument) => AsnEvent(argument, (int)ENetUCOperation.ActivitySourceUnregister);
        public long Event_asnClientCapabilitiesChanged(AsnClientCapabilitiesChangedArgument argument) => AsnEvent(argument, (int)ENetUCOperation.ClientCapabilitiesChanged);
        public long Event_asnCtiNotifyLineCallInformationChanged(AsnCtiNotifyLineCallInformationChangedArgument argument) => AsnEvent(argument, (int)ENetUCOperation.CtiNotifyLineCallInformationChanged);
        public long Event_asnKeepAlive(AsnKeepAliveArgument argument) => AsnEvent(argument, (int)ENetUCOperation.KeepAlive);
        public long Event_asnLogoff(AsnLogoffArgument argument) => AsnEvent(argument, (int)ENetUCOperation.Logoff);
        /// <summary>
        /// This sends code 112. Code 105 (MyPresenceRightsChallenge) is handled separately: it is
        /// received by the ROSEInterface dispatcher and raises the MyPresenceRightsChallenge event.
        /// </summary>
        public long Event_asnRequestMyPresenceRightsChallenge(AsnRequestMyPresenceRightsChallengeArgument argument) => AsnEvent(argument, (int)ENetUCOperation.RequestMyPresenceRightsChallenge);
        /// <summary>
        /// This sends code 113. STUNandTURNConfigChanged (114) is only received, through the AV
        /// dispatcher, and raises its own event.
        /// </summary>
        public long Event_asnRequestSTUNandTURN(AsnRequestSTUNandTURNArgument argument) => AsnEvent(argument, (int)ENetUCOperation.RequestSTUNandTURN);
        /// <summary>
        /// Code 117 is also in the incoming table under Common. A SetClientCapabilities sent by the
        /// peer raises the SetClientCapabilities event with this same argument type.
        /// </summary>
        public long Event_asnSetClientCapabilities(AsnSetClientCapabilitiesArgument argument) => AsnEvent(argument, (int)ENetUCOperation.SetClientCapabilities);
        #endregion

        #region Events for what the server sends
        /// <summary>
        /// Each delegate and event pair serves one incoming table entry. The 47 events declared
        /// here match the 47 entries by name and argument type. No method raises these events
        /// directly. Dispatch reads each event's backing field by reflection and invokes it with
        /// this object as sender and the freshly decoded argument.
        /// </summary>
        public delegate void asnAVAlert(object sender, AsnAVAlertArgument argument);
        /// <summary>
        /// As a field-like event, AVAlert gets a private backing field of the same name. That field
        /// is what Dispatch reads, so turning it into an event with explicit add and remove
        /// accessors would break the lookup.
        /// </summary>
        public event asnAVAlert AVAlert;
        public delegate void asnAVCallMessage(object sender, AsnAVCallMessageArgument argument);
        public event asnAVCallMessage AVCallMessage;
        public delegate void asnAVCallStateChanged(object sender, AsnAVCallStateChangedArgument argument);
        public event asnAVCallStateChanged AVCallStateChanged;
        public delegate void asnAVConnect(object sender, AsnAVConnectArgument argument);
        public event asnAVConnect AVConnect;
        public delegate void asnAVDropCall(object sender, AsnAVDropCallArgument argument);
        public event asnAVDropCall AVDropCall;
        /// <summary>
        /// AVNewCall (7) is only received. No Invoke_ or Event_ wrapper sends it, unlike the other
        /// AV notifications.
        /// </summary>
        public delegate void asnAVNewCall(object sender, AsnAVNewCallArgument argument);
        public event asnAVNewCall AVNewCall;
        /// <summary>
        /// The event name and the argument type differ in form here: ActivitySourceContentPush
        /// delivers AsnGetActivityContentPushArgument. The table entry carries the same type, and
        /// the two must stay equal or DynamicInvoke rejects the argument.
        /// </summary>
        public delegate void asnActivitySourceContentPush(object sender, AsnGetActivityContentPushArgument argument);
        public event asnActivitySourceContentPush ActivitySourceContentPush;
        public delegate void asnClientCapabilitiesChanged(object sender, AsnClientCapabilitiesChangedArgument argument);
        public event asnClientCapabilitiesChanged ClientCapabilitiesChanged;
        /// <summary>
        /// The argument is AsnContactAbsentState, not an ...Argument type. The table entry for code
        /// 33 names exactly this type, and Dispatch decodes the incoming bytes into it.
        /// </summary>
        public delegate void asnContactAbsentStateChanged(object sender, AsnContactAbsentState argument);
        public event asnContactAbsentStateChanged ContactAbsentStateChanged;
        public delegate void asnContactAppointmentStateChanged(object sender, AsnContactAppointmentState argument);
        public event asnContactAppointmentStateChanged ContactAppointmentStateChanged;
        public delegate void asnContactCallInformationChanged(object sender, AsnContactCallInformationChangedArgument argument);
        public event asnContactCallInformationChanged ContactCallInformationChanged;
        /// <summary>
        /// The argument type is AsnCustomNote, the same one the table entry for code 36 names.
        /// </summary>
        public delegate void asnContactCustomNoteChanged(object sender, AsnCustomNote argument);
        public event asnContactCustomNoteChanged ContactCustomNoteChanged;
        public delegate void asnContactPhoneForwardStateChanged(object sender, AsnContactPhoneForwardStateChangedArgument argument);
        public event asnContactPhoneForwardStateChanged ContactPhoneForwardStateChanged;
        public delegate void asnContactStatusResultEvent(object sender, AsnContactStatusResultEntry argument);
        public event asnContactStatusResultEvent ContactStatusResultEvent;
        /// <summary>
        /// This event receives the same AsnConversationMessage type that
        /// Invoke_asnConversationMessage sends. Incoming code 43 is routed here by the ChatV2
        /// dispatcher.
        /// </summary>
        public delegate void asnConversationMessage(object sender, AsnConversationMessage argument);
        public event asnConversationMessage ConversationMessage;
        public delegate void asnConversationStatus(object sender, AsnConversationStatusArgument argument);
        public event asnConversationStatus ConversationStatus;
        public delegate void asnCtiNotifyConferenceCreated(object sender, AsnCtiNotifyConferenceCreatedArgument argument);
        public event asnCtiNotifyConferenceCreated CtiNotifyConferenceCreated;
        public delegate void asnCtiNotifyConferenceDestroyed(object sender, AsnCtiNotifyConferenceDestroyedArgument argument);
        public event asnCtiNotifyConferenceDestroyed CtiNotifyConferenceDestroyed;
        public delegate void asnCtiNotifyConferencePartyAdded(object sender, AsnCtiNotifyConferencePartyAddedArgument argument);
        public event asnCtiNotifyConferencePartyAdded CtiNotifyConferencePartyAdded;
        public delegate void asnCtiNotifyConferencePartyRemoved(object sender, AsnCtiNotifyConferencePartyRemovedArgument argument);
        public event asnCtiNotifyConferencePartyRemoved CtiNotifyConferencePartyRemoved;
        public delegate void asnCtiNotifyLineAddRemove(object sender, AsnCtiNotifyLineAddRemoveArgument argument);
        public event asnCtiNotifyLineAddRemove CtiNotifyLineAddRemove;
        public delegate void asnCtiNotifyLineCallFeaturesChanged(object sender, AsnCtiNotifyLineCallFeaturesChangedArgument argument);
        public event asnCtiNotifyLineCallFeaturesChanged CtiNotifyLineCallFeaturesChanged;
        /// <summary>
        /// Code 64 is both sent by Event_asnCtiNotifyLineCallInformationChanged and received
        /// through the CTI dispatcher, with one argument type for both.
        /// </summary>
        public delegate void asnCtiNotifyLineCallInformationChanged(object sender, AsnCtiNotifyLineCallInformationChangedArgument argument);
        public event asnCtiNotifyLineCallInformationChanged CtiNotifyLineCallInformationChanged;
        public delegate void asnCtiNotifyLineDoNotDisturbChanged(object sender, AsnCtiNotifyLineDoNotDisturbChangedArgument argument);
        public event asnCtiNotifyLineDoNotDisturbChanged CtiNotifyLineDoNotDisturbChanged;
        public delegate void asnCtiNotifyLineForwardingChanged(object sender, AsnCtiNotifyLineForwardingChangedArgument argument);
        public event asnCtiNotifyLineForwardingChanged CtiNotifyLineForwardingChanged;
        public delegate void asnCtiNotifyLineInfoChanged(object sender, AsnCtiNotifyLineInfoChangedArgument argument);
        public event asnCtiNotifyLineInfoChanged CtiNotifyLineInfoChanged;
        public delegate void asnCtiNotifyLineRemoteOfficeChanged(object sender, AsnCtiNotifyLineRemoteOfficeChangedArgument argument);
        public event asnCtiNotifyLineRemoteOfficeChanged CtiNotifyLineRemoteOfficeChanged;
        public delegate void asnJournalEntryChanged(object sender, AsnJournalEntryChangedArgument argument);
        public event asnJournalEntryChanged JournalEntryChanged;
        public delegate void asnLocationInformationChanged(object sender, AsnLocationInformationChangedArgument argument);
        public event asnLocationInformationChanged LocationInformationChanged;
        public delegate void asnMyPresenceRightsChallenge(object sender, AsnMyPresenceRightsChallengeArgument argument);
        public event asnMyPresenceRightsChallenge MyPresenceRightsChallenge;
        public delegate void asnMyUpdateClientContent(object sender, AsnMyUpdateClientContentArgument argument);
        public event asnMyUpdateClientContent MyUpdateClientContent;
        /// <summary>
        /// OperationComplete (109) has no sending wrapper. It reaches handlers only through the
        /// ROSEInterface dispatcher.
        /// </summary>
        public delegate void asnOperationComplete(object sender, AsnOperationCompleteArgument argument);
        public event asnOperationComplete OperationComplete;
        public delegate void asnPresenceStateChanged(object sender, AsnPresenceState argument);
        public event asnPresenceStateChanged PresenceStateChanged;
        public delegate void asnSTUNandTURNConfigChanged(object sender, AsnSTUNandTURNConfigChangedArgument argument);
        public event asnSTUNandTURNConfigChanged STUNandTURNConfigChanged;
        /// <summary>
        /// Raised for an incoming code 117 in the Common module. The same code is sent by
        /// Event_asnSetClientCapabilities.
        /// </summary>
        public delegate void asnSetClientCapabilities(object sender, AsnSetClientCapabilitiesArgument argument);
        public event asnSetClientCapabilities SetClientCapabilities;
        public delegate void asnSettingsDynamicGroupRightsChanged(object sender, AsnSettingsDynamicGroupRightsChangedArgument argument);
        public event asnSettingsDynamicGroupRightsChanged SettingsDynamicGroupRightsChanged;
        public delegate void asnSettingsDynamicRightsChanged(object sender, AsnSettingsDynamicRightsChangedArgument argument);
        public event asnSettingsDynamicRightsChanged SettingsDynamicRightsChanged;
        public delegate void asnSettingsGlobalDynamicRightsChanged(object sender, AsnSettingsGlobalDynamicRightsChangedArgument argument);
        public event asnSettingsGlobalDynamicRightsChanged SettingsGlobalDynamicRightsChanged;
        public delegate void asnTaskItemsAdded(object sender, AsnTaskItemsAddedArgument argument);
        public event asnTaskItemsAdded TaskItemsAdded;
        public delegate void asnTaskItemsModified(object sender, AsnTaskItemsModifiedArgument argument);
        public event asnTaskItemsModified TaskItemsModified;
        public delegate void asnTaskItemsRemoved(object sender, AsnTaskItemsRemovedArgument argument);
        public event asnTaskItemsRemoved TaskItemsRemoved;
        public delegate void asnUpdateMyAbsentState(object sender, AsnUpdateMyAbsentStateArgument argument);
        public event asnUpdateMyAbsentState UpdateMyAbsentState;
        public delegate void asnUpdateMyAppointment(object sender, AsnUpdateMyAppointmentArgument argument);
        public event asnUpdateMyAppointment UpdateMyAppointment;
        public delegate void asnUpdateMyCallInformation(object sender, AsnUpdateMyCallInformationArgument argument);
        public event asnUpdateMyCallInformation UpdateMyCallInformation;
        public delegate void asnUpdateMyContactConfiguration(object sender, AsnUpdateMyContactConfigurationArgument argument);
        public event asnUpdateMyContactConfiguration UpdateMyContactConfiguration;
        public delegate void asnUpdateMyCustomNote(object sender, AsnUpdateMyCustomNoteArgument argument);
        public event asnUpdateMyCustomNote UpdateMyCustomNote;
        public delegate void asnUpdateMyPhoneForwardState(object sender, AsnUpdateMyPhoneForwardStateArgument argument);
        public event asnUpdateMyPhoneForwardState UpdateMyPhoneForwardState;
        #endregion

        #region Dispatchers
        /// <summary>
        /// No table entry names Transport, so this dispatcher answers ROSE_REJECT_UNKNOWNOPERATION
        /// for every code. An operation of this module needs a table entry with E_MODULE.Transport,
        /// and a matching event, before it can raise anything.
        /// </summary>
        public long OnInvokeENetUC_TransportROSE(InvokePDU invoke) { return Dispatch(invoke, E_MODULE.Transport); }
        /// <summary>
        /// Like Transport, no table entry names Auth, so every code is rejected here. The same
        /// holds for Admin, UMReplicator, Chat, PresenceV2, ClientUpdate and System below.
        /// </summary>
        public long OnInvokeENetUC_AuthROSE(InvokePDU invoke) { return Dispatch(invoke, E_MODULE.Auth); }
        /// <summary>
        /// ROSEInterface owns the contact, presence, dynamic-rights, UpdateMy* and
        /// OperationComplete entries. For example, code 110 raises PresenceStateChanged here, while
        /// every other dispatcher rejects it.
        /// </summary>
        public long OnInvokeENetROSEInterfaceROSE(InvokePDU invoke) { return Dispatch(invoke, E_MODULE.ROSEInterface); }
        public long OnInvokeENetUC_CommonROSE(InvokePDU invoke) { return Dispatch(invoke, E_MODULE.Common); }
        /// <summary>
        /// AV owns the six AV notifications and STUNandTURNConfigChanged. Example: code 3 matches
        /// AVCallStateChanged, whose module is AV, so this dispatcher decodes it and raises the
        /// event. The ROSEInterface dispatcher rejects the same code because the module differs.
        /// </summary>
        public long OnInvokeENetUC_AVROSE(InvokePDU invoke) { return Dispatch(invoke, E_MODULE.AV); }
        public long OnInvokeENetUC_AdminROSE(InvokePDU invoke) { return Dispatch(invoke, E_MODULE.Admin); }
        /// <summary>
        /// CTI owns the eleven CtiNotify* entries, for conference and line changes. CTI requests
        /// such as CtiMakeCall have no table entry, so an incoming one is rejected.
        /// </summary>
        public long OnInvokeENetUC_CTIROSE(InvokePDU invoke) { return Dispatch(invoke, E_MODULE.CTI); }
        public long OnInvokeENetUC_UMReplicatorROSE(InvokePDU invoke) { return Dispatch(invoke, E_MODULE.UMReplicator); }
        public long OnInvokeENetUC_ChatV2ROSE(InvokePDU invoke) { return Dispatch(invoke, E_MODULE.ChatV2); }
        public long OnInvokeENetUC_ChatROSE(InvokePDU invoke) { return Dispatch(invoke, E_MODULE.Chat); }
        /// <summary>
        /// Journal has a single entry, JournalEntryChanged (97). Any other code is rejected here.
        /// </summary>
        public long OnInvokeENetUC_JournalROSE(InvokePDU invoke) { return Dispatch(invoke, E_MODULE.Journal); }
        public long OnInvokeENetUC_PresenceV2ROSE(InvokePDU invoke) { return Dispatch(invoke, E_MODULE.PresenceV2); }
        /// <summary>
        /// ClientContent has a single entry, MyUpdateClientContent (106).
        /// </summary>
        public long OnInvokeENetUC_ClientContentROSE(InvokePDU invoke) { return Dispatch(invoke, E_MODULE.ClientContent); }
        public long OnInvokeENetUC_ClientUpdateROSE(InvokePDU invoke) { return Dispatch(invoke, E_MODULE.ClientUpdate); }
        public long OnInvokeENetUC_SystemROSE(InvokePDU invoke) { return Dispatch(invoke, E_MODULE.System); }

        /// <summary>
        /// Decodes the argument of an incoming operation of the module given and raises its event.
        /// </summary>
        private long Dispatch(InvokePDU invoke, E_MODULE module)
        {
            // operationValue.mValue is cast straight to the enum. C# allows such a cast for any
            // integer, so a code outside 1 to 144, or one without an entry, simply misses the
            // lookup instead of failing.
            Incoming incoming;
            // Both a missing entry and an entry of another module give the reject code. That
            // result lets the caller go on to the next dispatcher, so each known code is accepted
            // by exactly one dispatcher. Example: code 97 matches Journal, so the CTI dispatcher
            // returns reject and the Journal dispatcher handles it.
            if (!s_Incoming.TryGetValue((ENetUCOperation)invoke.operationValue.mValue, out incoming) || incoming.Module != module)
                return ROSE_REJECT_UNKNOWNOPERATION;

            // AsnCodec.Create builds an empty instance of the entry's type. It uses the
            // parameterless constructor if one exists, otherwise a constructor taking an object
            // array, called with an empty array. For a type built on AsnSeq, that empty array
            // skips Fill, so every field stays null until Decode sets it.
            Asn1Type argument = AsnCodec.Create(incoming.ArgumentType);
            // With no argument bytes, nothing is decoded and handlers receive the empty instance,
            // for example an AsnSeq type with all fields null. Decoding failures are not caught
            // here. They leave Dispatch as exceptions before any event is raised and before any
            // return code is produced.
            if (invoke.argument != null)
                argument.Decode(new Asn1BerDecodeBuffer(invoke.argument.mValue));

            // The field is looked up on ENetROSEInterfaceROSE, not on GetType(). Type.GetField
            // with NonPublic does not return private fields declared on a base class, so the
            // runtime type of a derived instance would miss the event's backing field. GetValue
            // reads the current subscriber delegate, or null when nobody has subscribed.
            Delegate handler = (Delegate)typeof(ENetROSEInterfaceROSE)
                .GetField(incoming.Event, BindingFlags.Instance | BindingFlags.NonPublic).GetValue(this);
            // The delegate read above is a snapshot, since delegates are immutable: subscribing or
            // unsubscribing during the call does not change who is called this time. DynamicInvoke
            // binds the argument by its runtime type and throws ArgumentException if it does not
            // fit the delegate. A handler's exception comes out wrapped in
            // TargetInvocationException, and the handlers after it in the list are not called.
            if (handler != null)
                handler.DynamicInvoke(this, argument);
            // ROSE_NOERROR is returned once the code and module match, whether or not any handler
            // was subscribed. The argument is created and decoded even when nobody listens.
            return ROSE_NOERROR;
        }
        #endregion
    }
}
