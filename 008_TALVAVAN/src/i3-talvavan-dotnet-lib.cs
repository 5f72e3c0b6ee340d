/*
 * Defines integer-backed enumerations for team and agent state. Two of them are bit masks that say
 * which team or agent values changed and can be combined. The others are plain codes for call
 * causes, call states and line states, with each value standing alone.
 */
using TALVAVAN;

namespace TALVAVAN {
    /// <summary>
    /// Each member is a distinct power of two, so members combine with bitwise OR and are tested
    /// with AND. No Flags attribute is applied, so ToString on a combination such as 3 prints the
    /// number instead of member names.
    /// </summary>
    public enum ACDTeamStateChanges : int {
        RALLAREX_ST_TEAM_NUMBER_OF_LOGGED_AGENTS = 1,
        RALLAREX_ST_TEAM_NUMBER_OF_AFFECTED_AGENTS = 2,
        RALLAREX_ST_TEAM_NUMBER_OF_WITHDRAWED_AGENTS = 4,
        RALLAREX_ST_TEAM_NUMBER_OF_BUSY_AGENTS = 8,
        RALLAREX_ST_TEAM_NUMBER_OF_FREE_AGENTS = 16,
        RALLAREX_ST_TEAM_NUMBER_OF_ACD_CALLS = 32,
        RALLAREX_ST_TEAM_NUMBER_OF_PRIVATE_CALLS = 64,
        RALLAREX_ST_TEAM_NUMBER_OF_WAITING_CALLS = 128,
        RALLAREX_ST_TEAM_MAXIMUM_WAITING_TIME = 256,
        RALLAREX_ST_TEAM_AVERAGE_WAITING_TIME = 512,
        /// <summary>
        /// 1023 is the sum of the ten flags from 1 to 512, so it sets exactly those bits. For
        /// example, 1023 &amp; 8 is 8.
        /// </summary>
        RALLAREX_ST_TEAM_ALL_PARAMETERS = 1023
    }

    /// <summary>
    /// The codes are not contiguous: 5, 6, 8 and others are skipped. Casting an undefined integer
    /// still yields a value of this type, so Enum.IsDefined is needed to spot unknown codes.
    /// </summary>
    public enum AgentCallCauses : int {
        RALLAREX_CALL_CAUSE_NONE = 1,
        RALLAREX_CALL_CAUSE_BUSY = 2,
        RALLAREX_CALL_CAUSE_NOTOBTAINABLE = 3,
        RALLAREX_CALL_CAUSE_DONOTDISTURB = 4,
        RALLAREX_CALL_CAUSE_OVERFLOW = 7,
        RALLAREX_CALL_CAUSE_TRUNKSBUSY = 9,
        RALLAREX_CALL_CAUSE_REDIRECTEDINCOMING = 14,
        RALLAREX_CALL_CAUSE_REDIRECTEDOUTGOING = 15
    }

    /// <summary>
    /// Zero is named UNKNOWN, so a default-initialised field or variable of this type reads as
    /// unknown.
    /// </summary>
    public enum AgentCallStates : int {
        RALLAREX_CALL_STATE_UNKNOWN = 0,
        RALLAREX_CALL_STATE_RECORDING = 4,
        RALLAREX_CALL_STATE_DIALING = 5,
        RALLAREX_CALL_STATE_CALLING = 6,
        RALLAREX_CALL_STATE_RINGING = 7,
        RALLAREX_CALL_STATE_TALKING = 8,
        RALLAREX_CALL_STATE_HELD = 9,
        RALLAREX_CALL_STATE_CONFERENCED = 11,
        RALLAREX_CALL_STATE_BUSYTONE = 12,
        RALLAREX_CALL_STATE_BLOCKED = 13,
        RALLAREX_CALL_STATE_WAITING = 14,
        RALLAREX_CALL_STATE_RELEASING = 15,
        RALLAREX_CALL_STATE_INIT = 17
    }

    /// <summary>
    /// Bit mask of seventeen single-bit flags, from 1 up to 65536.
    /// </summary>
    public enum AgentLineStateChanges : int {
        RALLAREX_ST_AGENT_SERVICE_STATE = 1,
        RALLAREX_ST_AGENT_SERVICE_STATE_DATE = 2,
        RALLAREX_ST_AGENT_LAST_LOGIN_DATE = 4,
        RALLAREX_ST_AGENT_STATE = 8,
        RALLAREX_ST_AGENT_STATE_DATE = 16,
        RALLAREX_ST_AGENT_NUMBER_OF_WITHDRAWS = 32,
        RALLAREX_ST_AGENT_WITHDRAW_DURATION = 64,
        RALLAREX_ST_AGENT_NUMBER_OF_ACD_CALLS = 128,
        RALLAREX_ST_AGENT_ACD_CALLS_DURATION = 256,
        RALLAREX_ST_AGENT_NUMBER_OF_PRIVATE_CALLS = 512,
        RALLAREX_ST_AGENT_PRIVATE_CALLS_DURATION = 1024,
        RALLAREX_ST_AGENT_NUMBER_OF_INTERCEPTED_CALLS = 2048,
        RALLAREX_ST_AGENT_NUMBER_OF_TRANSFERRED_CALLS = 4096,
        RALLAREX_ST_AGENT_NUMBER_OF_REFUSED_CALLS = 8192,
        RALLAREX_ST_AGENT_SERVED_PILOT = 16384,
        RALLAREX_ST_AGENT_PAUSE_AFTER_WRAPUP = 32768,
        RALLAREX_ST_AGENT_LOGIN_TIME = 65536,
        /// <summary>
        /// -1 sets all 32 bits in two's complement, so it covers every flag above plus bits that no
        /// member defines. The team mask instead uses exactly 1023.
        /// </summary>
        RALLAREX_ST_AGENT_ALL_PARAMETERS = -1
    }

    /// <summary>
    /// The codes run from 0 to 25 without gaps, and the default value 0 is UNKNOWN.
    /// </summary>
    public enum AgentLineStates : int {
        RALLAREX_LINE_STATE_UNKNOWN = 0,
        RALLAREX_LINE_STATE_FREE = 1,
        RALLAREX_LINE_STATE_LOCK_OUT = 2,
        RALLAREX_LINE_STATE_OUT_OF_SERVICE = 3,
        RALLAREX_LINE_STATE_RINGING_ACD = 4,
        RALLAREX_LINE_STATE_TALKING_ACD = 5,
        RALLAREX_LINE_STATE_CONSULTATING_ACD = 6,
        RALLAREX_LINE_STATE_HELP = 7,
        RALLAREX_LINE_STATE_CONFERENCING_ACD = 8,
        RALLAREX_LINE_STATE_TRANSACTION = 9,
        RALLAREX_LINE_STATE_PAUSE = 10,
        RALLAREX_LINE_STATE_WRAPUP = 11,
        RALLAREX_LINE_STATE_SILENT_LISTENING = 12,
        RALLAREX_LINE_STATE_MONITORED = 13,
        RALLAREX_LINE_STATE_RECORDING = 14,
        RALLAREX_LINE_STATE_LOGOFF = 15,
        RALLAREX_LINE_STATE_HELD = 16,
        RALLAREX_LINE_STATE_DIALING = 17,
        RALLAREX_LINE_STATE_RINGING = 18,
        RALLAREX_LINE_STATE_INTERNAL_TALKING = 19,
        RALLAREX_LINE_STATE_EXTERNAL_TALKING = 20,
        RALLAREX_LINE_STATE_CONSULTING = 21,
        RALLAREX_LINE_STATE_CONFERENCING = 22,
        RALLAREX_LINE_STATE_BUSY_TONE = 23,
        RALLAREX_LINE_STATE_BLOCKED = 24,
        RALLAREX_LINE_STATE_TALKING_ACD_OUT = 25
    }
}
