/*
 * Stand-in for WinSNMP (wsnmp32.dll), a Windows DLL that is not to be had here: libwsnmp32.so,
 * with only the calls that src/SNMPAPI.vb declares. The SNMP work is handed on to net-snmp.
 * Handles are small numbers, counted from 1 for each kind of object; objects live until the
 * process ends. A sent message is answered on a thread of its own, which then calls the
 * session's callback. The structures mirror the layouts of SNMPAPI's.
 */
#include <net-snmp/net-snmp-config.h>
#include <net-snmp/net-snmp-includes.h>
#include <arpa/inet.h>
#include <pthread.h>
#include <stdint.h>

enum { SES, ENT, CTX, PDU, VBL, KINDS, MAX = 4096 };
enum { ALLOC_ERROR = 2, CONTEXT_INVALID = 3, ENTITY_INVALID = 5, ENTITY_UNKNOWN = 6, INDEX_INVALID = 7,
       NOOP = 8, OID_INVALID = 9, PDU_INVALID = 12, SESSION_INVALID = 13, SYNTAX_INVALID = 14,
       VBL_INVALID = 15, MODE_INVALID = 16, NOT_INITIALIZED = 18, TL_TIMEOUT = 108, TL_OTHER = 199 };

typedef struct { int len; uint32_t *ptr; } smiOID;
typedef struct { int len; u_char *ptr; } smiOCTETS;
typedef struct { int syntax; int valueA; void *valueB; } smiVALUE;
typedef int (*callback)(intptr_t hSession, intptr_t hWnd, int wMsg, int wParam, int lParam, intptr_t lpClientData);

typedef struct message { struct message *next; intptr_t src, dst, context, pdu; int error; } message;
typedef struct { callback fn; intptr_t data; int closed; message *first; } session;
typedef struct { char address[INET_ADDRSTRLEN]; long version; } entity;
typedef struct { session *s; intptr_t session, src, dst, context; netsnmp_session peer; netsnmp_pdu *pdu; } request;

static void *table[KINDS][MAX];
static int count[KINDS], started, last_error, translate_mode, retransmit_mode = 1;
static pthread_mutex_t lock = PTHREAD_MUTEX_INITIALIZER;

static int fail(int error)
{
    last_error = error;
    return 0;
}

static intptr_t add(int kind, void *object)
{
    intptr_t handle = 0;
    pthread_mutex_lock(&lock);
    if (count[kind] < MAX) {
        table[kind][count[kind]++] = object;
        handle = count[kind];
    } else
        fail(ALLOC_ERROR);
    pthread_mutex_unlock(&lock);
    return handle;
}

static void *get(int kind, intptr_t handle, int error)
{
    if (handle < 1 || handle > count[kind]) {
        fail(error);
        return NULL;
    }
    return table[kind][handle - 1];
}

static session *live(intptr_t handle)
{
    session *s = get(SES, handle, SESSION_INVALID);
    if (s && s->closed) {
        fail(SESSION_INVALID);
        return NULL;
    }
    return s;
}

int SnmpStartup(int *major, int *minor, int *level, int *translate, int *retransmit)
{
    if (!started++)
        init_snmp("wsnmp32");
    *major = 2; *minor = 0; *level = 2;
    *translate = translate_mode; *retransmit = retransmit_mode;
    return 1;
}

int SnmpCleanup(void)
{
    if (!started)
        return fail(NOT_INITIALIZED);
    if (!--started) {
        pthread_mutex_lock(&lock);
        for (int i = 0; i < count[SES]; i++)
            ((session *)table[SES][i])->closed = 1;
        memset(count, 0, sizeof count);
        pthread_mutex_unlock(&lock);
    }
    return 1;
}

int SnmpGetLastError(intptr_t hSession)
{
    return last_error;
}

int SnmpSetTranslateMode(int mode)
{
    if (mode < 0 || mode > 2)
        return fail(MODE_INVALID);
    translate_mode = mode;
    return 1;
}

int SnmpSetRetransmitMode(int mode)
{
    if (mode < 0 || mode > 1)
        return fail(MODE_INVALID);
    retransmit_mode = mode;
    return 1;
}

intptr_t SnmpCreateSession(intptr_t hWnd, int wMsg, callback fn, intptr_t data)
{
    session *s;
    if (!started)
        return fail(NOT_INITIALIZED);
    s = calloc(1, sizeof *s);
    s->fn = fn;
    s->data = data;
    return add(SES, s);
}

int SnmpClose(intptr_t hSession)
{
    session *s = live(hSession);
    if (!s)
        return 0;
    pthread_mutex_lock(&lock);
    s->closed = 1;
    pthread_mutex_unlock(&lock);
    return 1;
}

/* No name database: the string must be an IPv4 address. Mode 1 speaks SNMPv1, else SNMPv2c. */
intptr_t SnmpStrToEntity(intptr_t hSession, const char *text)
{
    struct in_addr address;
    entity *e;
    if (!live(hSession))
        return 0;
    if (!text || inet_pton(AF_INET, text, &address) != 1)
        return fail(ENTITY_UNKNOWN);
    e = malloc(sizeof *e);
    inet_ntop(AF_INET, &address, e->address, sizeof e->address);
    e->version = translate_mode == 1 ? SNMP_VERSION_1 : SNMP_VERSION_2c;
    return add(ENT, e);
}

/* A context's octets are the community. */
intptr_t SnmpStrToContext(intptr_t hSession, smiOCTETS *octets)
{
    smiOCTETS *c;
    if (!live(hSession))
        return 0;
    c = malloc(sizeof *c);
    c->len = octets->len;
    c->ptr = netsnmp_memdup(octets->ptr, octets->len);
    return add(CTX, c);
}

int SnmpStrToOid(const char *text, smiOID *name)
{
    oid subids[MAX_OID_LEN];
    size_t n = MAX_OID_LEN;
    if (!text || !read_objid(text, subids, &n))
        return fail(OID_INVALID);
    name->len = n;
    name->ptr = malloc(n * sizeof *name->ptr);
    for (size_t i = 0; i < n; i++)
        name->ptr[i] = subids[i];
    return n;
}

intptr_t SnmpCreateVbl(intptr_t hSession, smiOID *name, smiVALUE *value)
{
    netsnmp_variable_list *list = NULL;
    oid subids[MAX_OID_LEN];
    if (!live(hSession))
        return 0;
    if (name->len < 1 || name->len > MAX_OID_LEN)
        return fail(OID_INVALID);
    for (int i = 0; i < name->len; i++)
        subids[i] = name->ptr[i];
    if (!snmp_varlist_add_variable(&list, subids, name->len, value->syntax, value->valueB, value->valueA))
        return fail(SYNTAX_INVALID);
    return add(VBL, list);
}

intptr_t SnmpCreatePdu(intptr_t hSession, int type, int request_id, int error_status, int error_index, intptr_t vbl)
{
    netsnmp_variable_list *list = NULL;
    netsnmp_pdu *pdu;
    if (!live(hSession) || (vbl && !(list = get(VBL, vbl, VBL_INVALID))))
        return 0;
    pdu = snmp_pdu_create(type);
    if (request_id)
        pdu->reqid = request_id;
    pdu->errstat = error_status;
    pdu->errindex = error_index;
    pdu->variables = snmp_clone_varbind(list);
    return add(PDU, pdu);
}

/* Waits for the agent's answer, queues it as a message and calls the session's callback:
 * wParam 0 for a message, or the request id with lParam TL_TIMEOUT when none came. */
static void *exchange(void *argument)
{
    request *r = argument;
    netsnmp_pdu *response = NULL;
    int id = r->pdu->reqid, closed, error;
    void *peer = snmp_sess_open(&r->peer);
    int status = peer ? snmp_sess_synch_response(peer, r->pdu, &response) : STAT_ERROR;
    message *m = calloc(1, sizeof *m), **end;
    if (peer)
        snmp_sess_close(peer);
    m->src = r->dst;
    m->dst = r->src;
    m->context = r->context;
    m->error = error = status == STAT_SUCCESS ? 0 : status == STAT_TIMEOUT ? TL_TIMEOUT : TL_OTHER;
    if (!error)
        m->pdu = add(PDU, response);
    pthread_mutex_lock(&lock);
    if (!(closed = r->s->closed)) {
        for (end = &r->s->first; *end; end = &(*end)->next)
            ;
        *end = m;
    }
    pthread_mutex_unlock(&lock);
    if (!closed)
        r->s->fn(r->session, 0, 0, error ? id : 0, error, r->s->data);
    else
        free(m);
    free(r);
    return NULL;
}

int SnmpSendMsg(intptr_t hSession, intptr_t src, intptr_t dst, intptr_t context, intptr_t pdu)
{
    session *s;
    entity *to;
    smiOCTETS *community;
    netsnmp_pdu *sent;
    request *r;
    pthread_t thread;
    if (!(s = live(hSession)) || !(to = get(ENT, dst, ENTITY_INVALID)) ||
        !(community = get(CTX, context, CONTEXT_INVALID)) || !(sent = get(PDU, pdu, PDU_INVALID)))
        return 0;
    r = calloc(1, sizeof *r);
    r->s = s;
    r->session = hSession;
    r->src = src;
    r->dst = dst;
    r->context = context;
    snmp_sess_init(&r->peer);
    r->peer.peername = to->address;
    r->peer.version = to->version;
    r->peer.community = community->ptr;
    r->peer.community_len = community->len;
    r->peer.retries = retransmit_mode ? SNMP_DEFAULT_RETRIES : 0;
    r->pdu = snmp_clone_pdu(sent);
    if (pthread_create(&thread, NULL, exchange, r))
        return fail(ALLOC_ERROR);
    pthread_detach(thread);
    return 1;
}

int SnmpRecvMsg(intptr_t hSession, intptr_t *src, intptr_t *dst, intptr_t *context, intptr_t *pdu)
{
    session *s = live(hSession);
    message *m;
    int error;
    if (!s)
        return 0;
    pthread_mutex_lock(&lock);
    if ((m = s->first))
        s->first = m->next;
    pthread_mutex_unlock(&lock);
    if (!m)
        return fail(NOOP);
    if (!(error = m->error)) {
        *src = m->src;
        *dst = m->dst;
        *context = m->context;
        *pdu = m->pdu;
    }
    free(m);
    return error ? fail(error) : 1;
}

int SnmpGetPduData(intptr_t pdu, int *type, int *request_id, int *error_status, int *error_index, intptr_t *vbl)
{
    netsnmp_pdu *p = get(PDU, pdu, PDU_INVALID);
    if (!p)
        return 0;
    *type = p->command;
    *request_id = p->reqid;
    *error_status = p->errstat;
    *error_index = p->errindex;
    *vbl = add(VBL, p->variables);
    return *vbl != 0;
}

int SnmpCountVbl(intptr_t vbl)
{
    int n = 0;
    for (netsnmp_variable_list *v = get(VBL, vbl, VBL_INVALID); v; v = v->next_variable)
        n++;
    return n;
}

/* Integer syntaxes give their number in valueA; the others their length in valueA and bytes in valueB. */
int SnmpGetVb(intptr_t vbl, int index, smiOID *name, smiVALUE *value)
{
    netsnmp_variable_list *v = get(VBL, vbl, VBL_INVALID);
    if (!v)
        return 0;
    for (int i = 1; v && i < index; i++)
        v = v->next_variable;
    if (!v || index < 1)
        return fail(INDEX_INVALID);
    name->len = v->name_length;
    name->ptr = malloc(v->name_length * sizeof *name->ptr);
    for (size_t i = 0; i < v->name_length; i++)
        name->ptr[i] = v->name[i];
    value->syntax = v->type;
    switch (v->type) {
    case ASN_INTEGER: case ASN_COUNTER: case ASN_GAUGE: case ASN_TIMETICKS: case ASN_UINTEGER:
        value->valueA = *v->val.integer;
        value->valueB = NULL;
        break;
    default:
        value->valueA = v->val_len;
        value->valueB = v->val.string;
    }
    return 1;
}
