/* Stand-in for tapi32.dll (Windows Telephony API), for running 011_SyteTra's TAPI classes
 * (T_Line, T_CALL, ECSTA/T_Agent_RALLAREX4400) under Mono. Mapped by dllmap in
 * 011_SyteTra/src/SyteTra.dll.config. It simulates one telephone line device (device 0) with
 * one address, the calls on it and the agent state of an ECSTA switch, and hands the line and
 * call messages each request causes to lineGetMessage (the code initialises with USEEVENT).
 * The functions follow the declarations in TK/TAPI/TAPI32.vb and ECSTA/ECSTA.vb as the code
 * calls them. Asynchronous requests return a positive request ID and a LINE_REPLY whose
 * dwParam3 carries the new call handle. A remote party answers an outgoing call after
 * TAPISTUB_ANSWER_MS (default 1500 ms) of ringing; a number listed in TAPISTUB_BUSY (separated by
 * commas) is busy. TAPISTUB_ADDRESS sets the line's address (default 201).
 * For tests: tapistub_offer(caller, called) offers an incoming call and returns its handle;
 * tapistub_hangup(hCall) lets the remote party hang up (DISCONNECTED until the agent drops it).
 * From outside the process: the lines "offer <caller> [called]" and "hangup [hCall]" (without a
 * handle the connected, else the offered call) appended to the file or FIFO that TAPISTUB_COMMANDS names. */
#include <pthread.h>
#include <stdlib.h>
#include <string.h>
#include <stdio.h>
#include <time.h>
#include <unistd.h>

#include "structs.h"

enum { LINE_CALLINFO = 1, LINE_CALLSTATE = 2, LINE_DEVSPECIFIC = 4, LINE_REPLY = 12 };
enum { S_IDLE = 1, S_OFFERING = 2, S_DIALTONE = 8, S_DIALING = 0x10, S_RINGBACK = 0x20, S_BUSY = 0x40,
       S_CONNECTED = 0x100, S_PROCEEDING = 0x200, S_ONHOLD = 0x400, S_CONFERENCED = 0x800,
       S_ONHOLDPENDCONF = 0x1000, S_ONHOLDPENDTRANSFER = 0x2000, S_DISCONNECTED = 0x4000 };
enum { F_ACCEPT = 1, F_ADDTOCONF = 2, F_ANSWER = 4, F_BLINDTRANSFER = 8, F_COMPLETETRANSF = 0x20,
       F_DIAL = 0x40, F_DROP = 0x80, F_HOLD = 0x800, F_REDIRECT = 0x20000, F_SETUPCONF = 0x1000000,
       F_SETUPTRANSFER = 0x2000000, F_SWAPHOLD = 0x4000000, F_UNHOLD = 0x8000000 };
enum { I_ORIGIN = 0x100, I_CALLERID = 0x8000, I_CALLEDID = 0x10000, I_CONNECTEDID = 0x20000,
       I_REDIRECTIONID = 0x40000 };
enum { O_OUTBOUND = 1, O_INTERNAL = 2, O_EXTERNAL = 4, O_CONFERENCE = 0x40, O_INBOUND = 0x80 };
#define ERR_BADDEVICEID ((int)0x80000002)
#define ERR_INCOMPATIBLEAPIVERSION ((int)0x8000000D)
#define ERR_INVALADDRESS ((int)0x80000011)
#define ERR_INVALCALLHANDLE ((int)0x80000019)
#define ERR_INVALCALLSTATE ((int)0x8000001D)
#define ERR_INVALCONFCALLHANDLE ((int)0x80000021)
#define ERR_INVALLINEHANDLE ((int)0x8000002C)
#define ERR_OPERATIONFAILED ((int)0x80000049)

#define LINEAPP 1
#define HLINE 1001
#define ADDRESS address()
#define MAXCALLS 16
#define API_VERSION 0x20000
#define BUSYSTATES (S_CONNECTED | S_DIALTONE | S_DIALING | S_PROCEEDING | S_RINGBACK | S_BUSY)

typedef struct { int used, h, state, origin, related; char caller[64], called[64], connected[64], redirection[64]; } call_t;
typedef struct msg { LPLINEMESSAGE m; double due; int applied; struct msg *next; } msg_t;

static pthread_mutex_t mx = PTHREAD_MUTEX_INITIALIZER;
static pthread_cond_t cv = PTHREAD_COND_INITIALIZER;
static msg_t *head, *tail;
static call_t calls[MAXCALLS];
static int next_call = 66000, next_req = 1, line_open;
static int agent_state, agent_detail;   /* 0 = no agent logged on */
static char agent_no[32], agent_group[32], agent_pw[32], agent_proacd[32];

static double now_ms(void) { struct timespec t; clock_gettime(CLOCK_REALTIME, &t); return t.tv_sec * 1000.0 + t.tv_nsec / 1e6; }
static int answer_ms(void) { const char *e = getenv("TAPISTUB_ANSWER_MS"); return e ? atoi(e) : 1500; }
static const char *address(void) { const char *e = getenv("TAPISTUB_ADDRESS"); return e && e[0] ? e : "201"; }
static int busy(const char *n) {
    const char *e = getenv("TAPISTUB_BUSY"); size_t l = strlen(n);
    for (const char *p = e; l && p && (p = strstr(p, n)); p++)
        if ((p == e || p[-1] == ',') && (p[l] == ',' || !p[l])) return 1;
    return 0;
}

static call_t *find_any(int h);
/* A call takes the state of a LINE_CALLSTATE once that message is due. Caller holds mx. */
static void advance(void) {
    double t = now_ms();
    for (msg_t *n = head; n && n->due <= t; n = n->next)
        if (!n->applied && n->m.dwMessageID == 2) {
            call_t *c = find_any(n->m.hDevice);
            n->applied = 1;
            if (c) { c->state = n->m.dwParam1; if (c->state == 1) c->used = 0; }
        }
}
/* Queues a message due delay ms after the one queued before it. Caller holds mx. */
static void post(int dev, int id, int p1, int p2, int p3, int delay) {
    msg_t *n = calloc(1, sizeof *n);
    double t = now_ms(), base = tail && tail->due > t ? tail->due : t;
    n->m.hDevice = dev; n->m.dwMessageID = id; n->m.dwParam1 = p1; n->m.dwParam2 = p2; n->m.dwParam3 = p3;
    n->due = base + delay;
    if (tail) tail->next = n; else head = n;
    tail = n;
    advance();
    pthread_cond_broadcast(&cv);
}
static call_t *find(int h) { for (int i = 0; i < MAXCALLS; i++) if (calls[i].used && calls[i].h == h) return &calls[i]; return NULL; }
static call_t *find_state(int mask, call_t *not) { for (int i = 0; i < MAXCALLS; i++) if (calls[i].used && &calls[i] != not && (calls[i].state & mask)) return &calls[i]; return NULL; }
static int active_calls(void) { int n = 0; for (int i = 0; i < MAXCALLS; i++) if (calls[i].used) n++; return n; }
static call_t *new_call(int origin, const char *caller, const char *called) {
    for (int i = 0; i < MAXCALLS; i++) if (!calls[i].used) {
        call_t *c = &calls[i]; memset(c, 0, sizeof *c);
        c->used = 1; c->h = ++next_call; c->origin = origin;
        snprintf(c->caller, sizeof c->caller, "%s", caller ? caller : "");
        snprintf(c->called, sizeof c->called, "%s", called ? called : "");
        return c;
    }
    return NULL;
}
/* An IDLE call keeps answering lineGetCallStatus/Info until its slot is taken again. */
static void set_state(call_t *c, int s, int delay) { post(c->h, LINE_CALLSTATE, s, 0, 0, delay); }
static int reply(int result, int p3) { int r = next_req++; post(0, LINE_REPLY, r, result, p3, 0); return r; }
/* Places a string in the variable part; its size counts the terminating NUL, as TAPI's does.
 * The next string starts on that NUL: Mono marshals the Char() Buffer of the declarations as
 * one ANSI string and would cut it at the first NUL, and the callers never read the NUL. */
static void copy_str(char *buf, int header, int total, int *used, int *off, int *size, const char *s) {
    int n = (int)strlen(s) + 1;
    if (!s[0] || *used + n > total) return;
    memcpy(buf + (*used - header), s, n);
    *off = *used; *size = n; *used += n - 1;
}
static call_t *find_any(int h) { for (int i = 0; i < MAXCALLS; i++) if (calls[i].h == h) return &calls[i]; return NULL; }

static void start_commands(void);
int lineInitializeExA(int *app, int inst, void *cb, const char *name, int *numdevs, int *api, void *p) {
    static pthread_once_t once = PTHREAD_ONCE_INIT;
    pthread_once(&once, start_commands);
    *app = LINEAPP; *numdevs = 1; *api = API_VERSION; return 0;
}
int lineShutdown(int app) { return app == LINEAPP ? 0 : (int)0x80000015; }
int lineNegotiateAPIVersion(int app, int dev, int lo, int hi, int *api, LINEEXTENSIONID *ext) {
    if (dev != 0) return ERR_BADDEVICEID;
    if (lo > API_VERSION || hi < API_VERSION) return ERR_INCOMPATIBLEAPIVERSION;
    *api = API_VERSION;
    /* the ECSTA extension of the simulated switch */
    ext->dwExtensionID0 = 0x1787F890; ext->dwExtensionID1 = 0x2BEA11D4; ext->dwExtensionID2 = (int)0x9EE500E0; ext->dwExtensionID3 = 0x292539C9;
    return 0;
}
int lineNegotiateExtVersion(int app, int dev, int api, int lo, int hi, int *ext) { if (dev != 0) return ERR_BADDEVICEID; *ext = 0x10000; return 0; }
int lineOpenA(int app, int dev, int *hline, int api, int ext, int inst, int priv, int media, void *p) {
    if (dev != 0) return ERR_BADDEVICEID;
    pthread_mutex_lock(&mx); line_open = 1; pthread_mutex_unlock(&mx);
    *hline = HLINE; return 0;
}
int lineClose(int hline) { if (hline != HLINE) return ERR_INVALLINEHANDLE; line_open = 0; return 0; }

int lineGetMessage(int app, LPLINEMESSAGE *m, int timeout) {
    double end = now_ms() + timeout;
    pthread_mutex_lock(&mx);
    for (;;) {
        double t = now_ms();
        advance();
        if (head && head->due <= t) {
            msg_t *n = head; head = n->next; if (!head) tail = NULL;
            *m = n->m; free(n);
            pthread_mutex_unlock(&mx); return 0;
        }
        if (t >= end) break;
        double until = head && head->due < end ? head->due : end;
        struct timespec ts; ts.tv_sec = (time_t)(until / 1000); ts.tv_nsec = (long)((until - ts.tv_sec * 1000.0) * 1e6);
        pthread_cond_timedwait(&cv, &mx, &ts);
    }
    pthread_mutex_unlock(&mx);
    return ERR_OPERATIONFAILED;
}

int lineGetDevCapsA(int app, int dev, int api, int ext, LINEDEVCAPS *c) {
    if (dev != 0) return ERR_BADDEVICEID;
    int total = c->dwTotalSize, header = (int)offsetof(LINEDEVCAPS, Buffer), used = header;
    memset(c, 0, sizeof *c); c->dwTotalSize = total;
    copy_str(c->Buffer, header, total, &used, &c->dwProviderInfoOffset, &c->dwProviderInfoSize, "ECSTA TAPI stand-in");
    copy_str(c->Buffer, header, total, &used, &c->dwSwitchInfoOffset, &c->dwSwitchInfoSize, "simulated switch");
    char name[80]; snprintf(name, sizeof name, "Simulated Line %s", ADDRESS);
    copy_str(c->Buffer, header, total, &used, &c->dwLineNameOffset, &c->dwLineNameSize, name);
    c->dwNeededSize = c->dwUsedSize = used + 1;
    c->dwPermanentLineID = 0x10000; c->dwStringFormat = 1; c->dwAddressModes = 1; c->dwNumAddresses = 1;
    c->dwBearerModes = 1; c->dwMediaModes = 4; c->dwMaxNumActiveCalls = 1; c->dwAnswerMode = 2;
    c->dwLineStates = 0x1FFFFFF; c->dwLineFeatures = 0x1 | 0x2 | 0x8;
    return 0;
}
int lineGetAddressCapsA(int app, int dev, int addr, int api, int ext, LINEADDRESSCAPS *c) {
    if (dev != 0) return ERR_BADDEVICEID;
    int total = c->dwTotalSize, header = (int)offsetof(LINEADDRESSCAPS, Buffer), used = header;
    memset(c, 0, sizeof *c); c->dwTotalSize = total;
    copy_str(c->Buffer, header, total, &used, &c->dwAddressOffset, &c->dwAddressSize, ADDRESS);
    c->dwNeededSize = c->dwUsedSize = used + 1;
    c->dwCallStates = 0x7FFF; c->dwMaxNumActiveCalls = 1; c->dwMaxNumOnHoldCalls = 2;
    c->dwMaxNumOnHoldPendingCalls = 1; c->dwMaxNumConference = 3; c->dwMaxNumTransConf = 3;
    c->dwCallFeatures = F_ANSWER | F_DROP | F_HOLD | F_UNHOLD | F_SWAPHOLD | F_REDIRECT | F_DIAL | F_SETUPTRANSFER | F_SETUPCONF | F_COMPLETETRANSF | F_ADDTOCONF;
    c->dwTransferModes = 3; c->dwAddressFeatures = 0x2 | 0x20;
    return 0;
}
int lineGetLineDevStatusA(int hline, LINEDEVSTATUS *s) {
    if (hline != HLINE) return ERR_INVALLINEHANDLE;
    int total = s->dwTotalSize; memset(s, 0, sizeof *s);
    pthread_mutex_lock(&mx); advance();
    s->dwTotalSize = total; s->dwNeededSize = s->dwUsedSize = (int)offsetof(LINEDEVSTATUS, Buffer);
    s->dwNumOpens = line_open; s->dwOpenMediaModes = 4; s->dwNumActiveCalls = active_calls();
    s->dwNumOnHoldCalls = find_state(S_ONHOLD | S_ONHOLDPENDTRANSFER | S_ONHOLDPENDCONF, NULL) ? 1 : 0;
    /* MAKECALL only while no call is talking or being set up: then 011 sets up a consultation call */
    s->dwLineFeatures = 0x1 | 0x2 | (find_state(BUSYSTATES, NULL) ? 0 : 0x8); s->dwDevStatusFlags = 1; s->dwAvailableMediaModes = 4;
    pthread_mutex_unlock(&mx);
    return 0;
}
int lineGetAddressStatusA(int hline, int addr, LINEADDRESSSTATUS *s) {
    if (hline != HLINE) return ERR_INVALLINEHANDLE;
    int total = s->dwTotalSize; memset(s, 0, sizeof *s);
    pthread_mutex_lock(&mx); advance();
    s->dwTotalSize = total; s->dwNeededSize = s->dwUsedSize = (int)offsetof(LINEADDRESSSTATUS, Buffer);
    s->dwNumActiveCalls = active_calls(); s->dwNumInUse = s->dwNumActiveCalls ? 1 : 0;
    /* a new call can be placed while no call is talking or being set up */
    s->dwAddressFeatures = find_state(BUSYSTATES, NULL) ? 0 : 0x2;
    pthread_mutex_unlock(&mx);
    return 0;
}
static int features(call_t *c) {
    call_t *held = find_state(S_ONHOLD | S_ONHOLDPENDTRANSFER, c), *talking = find_state(S_CONNECTED | S_RINGBACK, c);
    if (!c->used) return 0;
    switch (c->state) {
    case S_OFFERING: return F_ACCEPT | F_ANSWER | F_DROP | F_REDIRECT;
    case S_DIALTONE: return F_DIAL | F_DROP;
    case S_DIALING: case S_PROCEEDING: case S_BUSY: return F_DROP;
    case S_RINGBACK: return F_DROP | (held ? F_COMPLETETRANSF : 0);
    case S_CONNECTED: return F_DROP | F_HOLD | F_BLINDTRANSFER | F_SETUPTRANSFER | F_SETUPCONF | (held ? F_COMPLETETRANSF | F_SWAPHOLD : 0);
    case S_ONHOLD: case S_ONHOLDPENDTRANSFER: return F_DROP | F_UNHOLD | (talking ? F_COMPLETETRANSF | F_SWAPHOLD : 0);
    case S_ONHOLDPENDCONF: return F_DROP | F_ADDTOCONF;
    case S_CONFERENCED: case S_DISCONNECTED: return F_DROP;
    }
    return 0;
}
int lineGetCallStatus(int hcall, LINECALLSTATUS *s) {
    pthread_mutex_lock(&mx); advance();
    call_t *c = find_any(hcall);
    int total = s->dwTotalSize; memset(s, 0, sizeof *s);
    s->dwTotalSize = total; s->dwNeededSize = s->dwUsedSize = (int)offsetof(LINECALLSTATUS, Buffer);
    s->dwCallPrivilege = 4;
    s->dwCallState = c ? c->state : S_IDLE;
    s->dwCallFeatures = c ? features(c) : 0;
    pthread_mutex_unlock(&mx);
    return c ? 0 : ERR_INVALCALLHANDLE;
}
int lineGetCallInfoA(int hcall, LINECALLINFO *i) {
    pthread_mutex_lock(&mx); advance();
    call_t *c = find_any(hcall);
    if (!c) { pthread_mutex_unlock(&mx); return ERR_INVALCALLHANDLE; }
    int total = i->dwTotalSize, header = (int)offsetof(LINECALLINFO, Buffer), used = header;
    memset(i, 0, sizeof *i); i->dwTotalSize = total;
    i->hLine = HLINE; i->dwLineDeviceID = 0; i->dwAddressID = 0; i->dwBearerMode = 1; i->dwMediaMode = 4;
    i->dwCallID = c->h; i->dwRelatedCallID = c->related; i->dwOrigin = c->origin; i->dwCallStates = 0x7FFF;
    i->dwNumOwners = 1;
    copy_str(i->Buffer, header, total, &used, &i->dwCallerIDOffset, &i->dwCallerIDSize, c->caller);
    copy_str(i->Buffer, header, total, &used, &i->dwCalledIDOffset, &i->dwCalledIDSize, c->called);
    copy_str(i->Buffer, header, total, &used, &i->dwConnectedIDOffset, &i->dwConnectedIDSize, c->connected);
    copy_str(i->Buffer, header, total, &used, &i->dwRedirectionIDOffset, &i->dwRedirectionIDSize, c->redirection);
    i->dwCallerIDFlags = c->caller[0] ? 0x4 : 0x20; i->dwCalledIDFlags = c->called[0] ? 0x4 : 0x20;
    i->dwConnectedIDFlags = c->connected[0] ? 0x4 : 0x20; i->dwRedirectionIDFlags = c->redirection[0] ? 0x4 : 0x20;
    i->dwNeededSize = i->dwUsedSize = used + 1;
    pthread_mutex_unlock(&mx);
    return 0;
}
int lineSetCallPrivilege(int hcall, int priv) { return find(hcall) ? 0 : ERR_INVALCALLHANDLE; }

/* ----- call control; each returns a request ID, or a LINEERR when refused at once ----- */
#define BEGIN(h) pthread_mutex_lock(&mx); advance(); call_t *c = find(h); if (!c) { pthread_mutex_unlock(&mx); return ERR_INVALCALLHANDLE; }
#define REFUSE(e) do { pthread_mutex_unlock(&mx); return (e); } while (0)
#define DONE(r) do { int _r = (r); pthread_mutex_unlock(&mx); return _r; } while (0)

static void ring_and_connect(call_t *c) {
    set_state(c, S_PROCEEDING, 0);
    post(c->h, LINE_CALLINFO, I_CALLEDID | I_ORIGIN, 0, 0, 0);
    if (busy(c->called)) { post(c->h, LINE_CALLSTATE, S_BUSY, 1 /* LINEBUSYMODE_STATION */, 0, 200); return; }
    set_state(c, S_RINGBACK, 200);
    /* the remote party answers */
    snprintf(c->connected, sizeof c->connected, "%s", c->called);
    post(c->h, LINE_CALLINFO, I_CONNECTEDID, 0, 0, answer_ms());
    set_state(c, S_CONNECTED, 0);
}
int lineMakeCallA(int hline, int *hcall, const char *dest, int cc, void *p) {
    if (hline != HLINE) return ERR_INVALLINEHANDLE;
    if (!dest || !dest[0]) return ERR_INVALADDRESS;
    pthread_mutex_lock(&mx);
    advance();
    if (find_state(BUSYSTATES, NULL)) REFUSE(ERR_INVALCALLSTATE);
    call_t *c = new_call(O_OUTBOUND | (strlen(dest) > 4 ? O_EXTERNAL : O_INTERNAL), ADDRESS, dest);
    if (!c) REFUSE(ERR_OPERATIONFAILED);
    *hcall = c->h;
    int r = reply(0, c->h);
    ring_and_connect(c);
    DONE(r);
}
int lineDialA(int hcall, const char *dest, int cc) {
    BEGIN(hcall);
    if (c->state != S_DIALTONE) REFUSE(ERR_INVALCALLSTATE);
    snprintf(c->called, sizeof c->called, "%s", dest);
    c->origin = O_OUTBOUND | (strlen(dest) > 4 ? O_EXTERNAL : O_INTERNAL);
    int r = reply(0, c->h);
    ring_and_connect(c);
    DONE(r);
}
int lineAnswer(int hcall, const char *uui, int size) {
    BEGIN(hcall);
    if (c->state != S_OFFERING) REFUSE(ERR_INVALCALLSTATE);
    int r = reply(0, c->h);
    snprintf(c->connected, sizeof c->connected, "%s", c->caller);
    post(c->h, LINE_CALLINFO, I_CONNECTEDID, 0, 0, 0);
    set_state(c, S_CONNECTED, 0);
    DONE(r);
}
int lineDrop(int hcall, const char *uui, int size) {
    BEGIN(hcall);
    int r = reply(0, c->h);
    set_state(c, S_IDLE, 0);
    DONE(r);
}
int lineHold(int hcall) {
    BEGIN(hcall);
    if (c->state != S_CONNECTED) REFUSE(ERR_INVALCALLSTATE);
    int r = reply(0, c->h);
    set_state(c, S_ONHOLD, 0);
    DONE(r);
}
int lineUnhold(int hcall) {
    BEGIN(hcall);
    if (!(c->state & (S_ONHOLD | S_ONHOLDPENDTRANSFER))) REFUSE(ERR_INVALCALLSTATE);
    if (find_state(S_CONNECTED, c)) REFUSE(ERR_INVALCALLSTATE);
    int r = reply(0, c->h);
    set_state(c, S_CONNECTED, 0);
    DONE(r);
}
int lineSwapHold(int hactive, int hheld) {
    BEGIN(hactive);
    call_t *h = find(hheld);
    if (!h) REFUSE(ERR_INVALCALLHANDLE);
    if (c->state != S_CONNECTED || !(h->state & (S_ONHOLD | S_ONHOLDPENDTRANSFER))) REFUSE(ERR_INVALCALLSTATE);
    int r = reply(0, c->h);
    set_state(c, S_ONHOLD, 0);
    set_state(h, S_CONNECTED, 0);
    DONE(r);
}
int lineRedirectA(int hcall, const char *dest, int cc) {
    BEGIN(hcall);
    if (c->state != S_OFFERING) REFUSE(ERR_INVALCALLSTATE);
    if (!dest || !dest[0]) REFUSE(ERR_INVALADDRESS);
    int r = reply(0, c->h);
    snprintf(c->redirection, sizeof c->redirection, "%s", dest);
    post(c->h, LINE_CALLINFO, I_REDIRECTIONID, 0, 0, 0);
    set_state(c, S_IDLE, 0);
    DONE(r);
}
int lineSetupTransferA(int hcall, int *hconsult, void *p) {
    BEGIN(hcall);
    if (c->state != S_CONNECTED) REFUSE(ERR_INVALCALLSTATE);
    call_t *n = new_call(O_OUTBOUND, ADDRESS, "");
    if (!n) REFUSE(ERR_OPERATIONFAILED);
    n->related = c->h; *hconsult = n->h;
    int r = reply(0, n->h);
    set_state(c, S_ONHOLDPENDTRANSFER, 0);
    set_state(n, S_DIALTONE, 0);
    DONE(r);
}
int lineCompleteTransfer(int hcall, int hconsult, int *hconf, int mode) {
    BEGIN(hcall);
    call_t *k = find(hconsult);
    if (!k || k == c) REFUSE(ERR_INVALCALLHANDLE);
    call_t *held = (c->state & (S_ONHOLD | S_ONHOLDPENDTRANSFER)) ? c : k, *other = held == c ? k : c;
    if (!(held->state & (S_ONHOLD | S_ONHOLDPENDTRANSFER)) || !(other->state & (S_CONNECTED | S_RINGBACK))) REFUSE(ERR_INVALCALLSTATE);
    int r;
    if (mode == 1) { /* transfer: both parties are joined and leave this line */
        r = reply(0, 0);
        set_state(held, S_IDLE, 0);
        set_state(other, S_IDLE, 0);
    } else { /* conference: a new conference call holds both parties */
        call_t *f = new_call(O_CONFERENCE, ADDRESS, "");
        if (!f) REFUSE(ERR_OPERATIONFAILED);
        if (hconf) *hconf = f->h;
        held->related = other->related = f->h;
        r = reply(0, f->h);
        set_state(held, S_CONFERENCED, 0);
        set_state(other, S_CONFERENCED, 0);
        set_state(f, S_CONNECTED, 0);
    }
    DONE(r);
}
int lineSetupConferenceA(int hcall, int hline, int *hconf, int *hconsult, int parties, void *p) {
    BEGIN(hcall);
    if (c->state != S_CONNECTED) REFUSE(ERR_INVALCALLSTATE);
    call_t *f = new_call(O_CONFERENCE, ADDRESS, ""), *n = f ? new_call(O_OUTBOUND, ADDRESS, "") : NULL;
    if (!n) REFUSE(ERR_OPERATIONFAILED);
    c->related = n->related = f->h; *hconf = f->h; *hconsult = n->h;
    int r = reply(0, n->h);
    set_state(c, S_CONFERENCED, 0);
    set_state(f, S_ONHOLDPENDCONF, 0);
    set_state(n, S_DIALTONE, 0);
    DONE(r);
}
int lineAddToConference(int hconf, int hconsult) {
    BEGIN(hconf);
    call_t *k = find(hconsult);
    if (!k) REFUSE(ERR_INVALCALLHANDLE);
    if (c->state != S_ONHOLDPENDCONF || c->origin != O_CONFERENCE) REFUSE(ERR_INVALCONFCALLHANDLE);
    if (!(k->state & (S_CONNECTED | S_RINGBACK | S_PROCEEDING))) REFUSE(ERR_INVALCALLSTATE);
    int r = reply(0, c->h);
    k->related = c->h;
    set_state(k, S_CONFERENCED, 0);
    set_state(c, S_CONNECTED, 0);
    DONE(r);
}

/* ----- ECSTA agent state (lineDevSpecific / lineDevSpecificFeature) ----- */
typedef struct { int dwAgentState; char AgentNumber[32], GroupNumber[32], Password[32], LastCallCode[32];
                 int dwFlags, dwAgentStateDetails; char ProACDDeviceNumber[32], LogOnName[32]; } DEVSPECIFIC20D;
typedef struct { int dwAgentStateRequest; char AgentNumber[32], GroupNumber[32], Password[32], ProACDDeviceNumber[32];
                 int dwAgentStateDetail; } AGENTSTATEREQUEST21;
enum { A_NOAGENT = 0, A_NOTREADY = 1, A_READY = 2, A_BUSY = 3, A_WORKINGAFTERCALL = 4 };

int lineDevSpecific(int hline, int addr, int hcall, void *params, int size) {
    if (hline != HLINE) return ERR_INVALLINEHANDLE;
    if (size < (int)sizeof(DEVSPECIFIC20D)) return ERR_OPERATIONFAILED;
    DEVSPECIFIC20D *d = params;
    pthread_mutex_lock(&mx);
    memset(d, 0, sizeof *d);
    d->dwAgentState = agent_state; d->dwAgentStateDetails = agent_detail;
    memcpy(d->AgentNumber, agent_no, 32); memcpy(d->GroupNumber, agent_group, 32);
    memcpy(d->Password, agent_pw, 32); memcpy(d->ProACDDeviceNumber, agent_proacd, 32);
    memcpy(d->LogOnName, agent_no, 32);
    DONE(reply(0, 0));
}
int lineDevSpecificFeature(int hline, int feature, AGENTSTATEREQUEST21 *q, int size) {
    if (hline != HLINE) return ERR_INVALLINEHANDLE;
    if (feature != 1 || size < (int)sizeof(AGENTSTATEREQUEST21)) return ERR_OPERATIONFAILED;
    pthread_mutex_lock(&mx);
    int ok = 1;
    switch (q->dwAgentStateRequest) {
    case 0: /* LogIn */
        if (!q->AgentNumber[0]) { ok = 0; break; }
        memcpy(agent_no, q->AgentNumber, 32); memcpy(agent_group, q->GroupNumber, 32);
        memcpy(agent_pw, q->Password, 32); memcpy(agent_proacd, q->ProACDDeviceNumber, 32);
        agent_state = A_READY; agent_detail = 0; break;
    case 1: /* LogOut */
        if (agent_state == A_NOAGENT) { ok = 0; break; }
        memset(agent_no, 0, 32); memset(agent_group, 0, 32); memset(agent_pw, 0, 32); memset(agent_proacd, 0, 32);
        agent_state = A_NOAGENT; agent_detail = 0; break;
    case 2: case 3: case 4: case 5: /* NotReady, Ready, Busy, WorkingAfterCall */
        if (agent_state == A_NOAGENT) { ok = 0; break; }
        agent_state = q->dwAgentStateRequest == 2 ? A_NOTREADY : q->dwAgentStateRequest == 3 ? A_READY :
                      q->dwAgentStateRequest == 4 ? A_BUSY : A_WORKINGAFTERCALL;
        agent_detail = q->dwAgentStateRequest == 2 ? q->dwAgentStateDetail : 0; break;
    default: ok = 0;
    }
    int r = reply(ok ? 0 : ERR_OPERATIONFAILED, 0);
    if (ok) post(HLINE, LINE_DEVSPECIFIC, 0, 0, 0, 0);
    DONE(r);
}

/* ----- test hook: an incoming call from caller to called (default: the line's address) ----- */
int tapistub_offer(const char *caller, const char *called) {
    pthread_mutex_lock(&mx);
    call_t *c = new_call(O_INBOUND | (caller && strlen(caller) > 4 ? O_EXTERNAL : O_INTERNAL), caller, called && called[0] ? called : ADDRESS);
    if (!c) REFUSE(0);
    set_state(c, S_OFFERING, 0);
    post(c->h, LINE_CALLINFO, I_CALLERID | I_CALLEDID | I_ORIGIN, 0, 0, 0);
    DONE(c->h);
}

/* ----- test hook: the remote party hangs up; as on a real line the call stays DISCONNECTED
 * until the agent drops it (lineDrop: IDLE). Returns 0, or a LINEERR. ----- */
int tapistub_hangup(int hcall) {
    BEGIN(hcall);
    if (c->state & (S_IDLE | S_DISCONNECTED)) REFUSE(ERR_INVALCALLSTATE);
    post(c->h, LINE_CALLSTATE, S_DISCONNECTED, 1 /* LINEDISCONNECTMODE_NORMAL */, 0, 0);
    DONE(0);
}

/* ----- the two test hooks from outside the process (TAPISTUB_COMMANDS): lines appended to the
 * file or written to the FIFO are read as they come ----- */
static void *read_commands(void *path) {
    FILE *f = NULL; char line[256], cmd[16], a[64], b[64];
    for (;;) {
        if (!f && !(f = fopen(path, "r"))) { sleep(1); continue; }
        if (!fgets(line, sizeof line, f)) { clearerr(f); usleep(200000); continue; }
        int n = sscanf(line, "%15s %63s %63s", cmd, a, b);
        if (n >= 2 && !strcmp(cmd, "offer")) {
            fprintf(stderr, "tapistub: offer %s: call %d\n", a, tapistub_offer(a, n > 2 ? b : ""));
        } else if (n >= 1 && !strcmp(cmd, "hangup")) {
            int h = n > 1 ? atoi(a) : 0;
            pthread_mutex_lock(&mx); advance();
            call_t *c = h ? NULL : find_state(S_CONNECTED, NULL);
            if (!h && !c) c = find_state(S_OFFERING, NULL);
            if (c) h = c->h;
            pthread_mutex_unlock(&mx);
            fprintf(stderr, "tapistub: hangup %d: %d\n", h, tapistub_hangup(h));
        } else if (n >= 1) fprintf(stderr, "tapistub: unknown command %s\n", cmd);
    }
    return NULL;
}
static void start_commands(void) {
    pthread_t t; char *path = getenv("TAPISTUB_COMMANDS");
    if (path && path[0] && !pthread_create(&t, NULL, read_commands, path)) pthread_detach(t);
}
