/*
 * LantetixDS.c - stand-in for the vendor's native IDS client library LantetixDS.dll and for the
 * Lantetix IDS data servers behind it (login/directory, symbol search, Galsato keys, chains, daily
 * history, intraday, realtime, spool monitor and price contribution). The server side runs in this
 * library: no socket is opened, every answer is computed from LantetixDS.data (found beside this
 * library, or through the environment variable LANTETIXDS_DATA) and from the values contributed
 * in this process. The exported functions are those that 002_Lantetix/src/LantetixDSDll.cs
 * declares and calls; callbacks are delivered from one worker thread of the library, as the real
 * client does from its network thread.
 *
 * Build: gcc -shared -fPIC -O2 -pthread -o LantetixDS.dll LantetixDS.c -lm -ldl (see Makefile).
 */
#define _GNU_SOURCE
#include <ctype.h>
#include <dlfcn.h>
#include <math.h>
#include <pthread.h>
#include <stdarg.h>
#include <stdint.h>
#include <stdio.h>
#include <stdlib.h>
#include <string.h>
#include <strings.h>
#include <sys/stat.h>
#include <time.h>

#define EXPORT __attribute__((visibility("default")))

/* ------------------------------------------------------------------------------------------ */
/* Callback shapes (LantetixDSDll.cs; StdCall means nothing on x86-64)                         */
/* ------------------------------------------------------------------------------------------ */
typedef int (*EnumProc)(int type, const void *data, void *context);
typedef int (*ErrorProc)(int level, int no, const char *text, void *context);
typedef int (*ConnectedProc)(const void *data, void *context);
typedef int (*DisconnectedProc)(const void *data, void *context);
typedef int (*RealtimeProc)(int pid, int sid, const void *data, int len, void *context);
typedef int (*RealtimeExProc)(int pid, int sid, const char *host, int port, const void *data, int len, void *context);
typedef int (*ClientServerProc)(int pid, int sid, const void *data, int len, int request, int replyNu, int userData);
typedef int (*ClientServerEx2Proc)(int pid, int sid, const char *host, int port, const void *data, int len,
                                   int request, int replyNu, int userData, void *context);

/* Enumerate type codes (LantetixDSDll.Enums) */
enum { ENUM_PROVIDERS = 0, ENUM_EXCHANGES = 1, ENUM_PROVFEEDS = 2, ENUM_ENDLOGIN = -1 };

/* Service types (IdsServices.ServiceType) */
enum { ST_REALTIME = 0, ST_DELAYED = 1, ST_HISTORICAL = 2, ST_MNGMT = 6, ST_SYMBOLS = 10, ST_FX_TRADING = 25,
       ST_FREETEXT_SEARCH = 26, ST_SYMBOLS_EXTRA = 33, ST_PRICE_CONTRIBUTION = 39 };

/* Request codes (Realtime.Request, Tags.cs RequestType, LantetixComms.Requests) */
enum { REQ_FEEDS = 5, REQ_SYMBOL_HIST = 12, REQ_INTRADAY = 27, REQ_FIND_SYMBOL = 33, REQ_CHAIN_LIST = 38,
       REQ_CHAIN_CONTENT = 39, REQ_GALSATO_TO_LANTETIX = 108 };

/* Tags (Realtime.Defs and Tags.cs) */
enum {
    T_SEPARATOR = 0, T_SYMBOL = 5, T_FEED = 6, T_BID = 7, T_ASK = 8, T_LAST = 9, T_ACVOLUME = 16, T_TIME = 17,
    T_SOURCE_SEQNU = 18, T_OPEN = 23, T_HIGH = 24, T_LOW = 25, T_TURNOVER = 26, T_FULLNAME = 29, T_ISIN = 30,
    T_DATE = 31, T_IN_DATA_BEGIN = 58, T_IN_DATA_END = 59, T_LOOKUP_QUERY = 60, T_LIMIT = 61, T_SOURCE_FEED = 62,
    T_DATA_SIZE = 63, T_SYMBOL_SUBTYPE = 513, T_SORT = 517, T_SYMBOL_TYPE = 518, T_CURRENCY = 521,
    T_DIV_DATE = 532, T_DIVIDEND = 533, T_FROM_DATE = 545, T_TO_DATE = 546, T_GALSATO_KEY = 775,
    T_TRADES_RESOLUTION = 1286, T_START_TIME = 1299, T_END_TIME = 1300, T_OHLC_VOLUME1 = 1616,
    T_ADJ_FACTOR = 4129, T_ADJ_DATE = 4131, T_EXCH_SYMBOL = 8200, T_CHAIN_NAME = 8214, T_CHAIN_DESCR = 8215,
    T_CHAIN_FEED = 8219, T_CHAIN_TYPE = 8221, T_CHAIN_PROVIDER_ID = 8225, T_MIC = 8245, T_OPERATING_MIC = 8251,
    T_CHAIN_SYMBOL_FEED = 8264, T_CHAIN_SYMBOL_TICKER = 8265, T_COMPANY_ID = 8608, T_BLOOMBERG_TICKER = 8624,
    T_CHECKPOINT_PHASE1 = 20485, T_CHECKPOINT_PHASE2 = 20486, T_CHECKPOINT_PHASE3 = 20487,
    T_SETUP_TIMEZONE = 20488, T_SPOOL_SOURCE_PROCESS = 20489, T_SPOOL_SOURCE_MACHINE = 20490
};

/* IDS data types (Ids.cs) */
enum { IDS_IDSINT = 0, IDS_FLOAT = 1, IDS_DOUBLE = 2, IDS_INT = 3, IDS_BCD = 4, IDS_DELTA_BCD = 5,
       IDS_STRING = 17, IDS_BYTES = 22, IDS_INT64 = 26 };

/* ------------------------------------------------------------------------------------------ */
/* Structures handed to the callbacks, byte for byte as LantetixDSDll.cs marshals them         */
/* ------------------------------------------------------------------------------------------ */
#pragma pack(push, 1)
typedef struct {
    int size; int pid; char providerName[60]; int sid; char host[60]; int port; int conntype;
    char serviceDescr[100]; int serviceType; char url[256]; int info1, info2, info3, info4, info5;
    char url2[256]; int freeService; int userData; int priority; int tagSet; int lastLostConnection;
    int disconnects;
} EnumProviderService;

typedef struct {
    int size; int country; char exchCode[4]; int dataType; int feedNu; char description[60]; int userdata;
    char mainIndex[17]; char subIndex[17]; int startTime; int endTime; int timeOffset; int newsTickers;
    int uFeedNu; int wrapToFeed; int feedTimeOffset; int localTimeOffset; char newExchCode[16];
    int logoNumber; int mainindexFeed; int volIndexFeed; char volIndex[17]; int parentFeed;
    char customCode[2048]; char reuters[16]; char mic[16]; int optionFeed;
} EnumExchanges;

typedef struct {
    int size; int provider; int service; int feed; int userdata; int feedProp; int minAppVersion; int decimals;
    int minDelaySecs; int maxDelaySecs; double contractSize; char url[256]; int mblLevels; int feedTimeOffset;
    int localTimeOffset;
} ProviderFeeds;

typedef struct {
    int size; int pid; char address[60]; char reason[60]; int sid; int port; int firstConnect; int encrypted;
    char encryptionMethod[32]; int info1, info2, info3, info4, info5; int exCall;
} ConnectedData;

typedef struct {
    int size; int pid; char address[60]; char reason[60]; int sid; int port; int lastDisconnect; int exCall;
} DisconnectedData;
#pragma pack(pop)

/* _stProxyParams has no StructLayout: default sequential layout, which is unpadded here. */
typedef struct {
    int size; unsigned int optionalFields; char userName[64]; char password[32]; char host[256]; int port;
} ProxyParams;

/* ------------------------------------------------------------------------------------------ */
/* The data of the servers (LantetixDS.data)                                                   */
/* ------------------------------------------------------------------------------------------ */
#define MAXLIST 64
typedef struct { int all; int n; int v[MAXLIST]; } IntList;
typedef struct { char login[64]; char pwd[128]; IntList feeds; int contrib; } User;
typedef struct { char token[256]; char login[64]; } Token;
typedef struct {
    int nu; char code[16]; char descr[60]; int country; int dataType; int timeOffset; int startTime, endTime;
    int decimals; int contrib;
} Feed;
typedef struct {
    int pid, sid; char pname[60]; char sdescr[100]; int stype; int nhosts; char hosts[4][60]; int ports[4];
    IntList feeds; int refs; int everConnected;
} Provider;
typedef struct {
    int feed; char ticker[32]; char name[96]; char isin[16]; char ccy[8]; int type; char galsato[32];
    char company[32]; char bloomberg[40]; char mic[8]; char exch[32]; double ref;
} Instr;
typedef struct { int feed; char name[40]; char type[16]; char descr[100]; int n; int mfeed[MAXLIST]; char mtick[MAXLIST][32]; } Chain;
typedef struct { int feed; char ticker[32]; int first, last; double start, step, swing, vol; } DailyRule;
typedef struct { int feed; char ticker[32]; int date; double amount; char ccy[8]; } Dividend;
typedef struct { int feed; char ticker[32]; int date; double factor; } Split;
typedef struct { int feed; char ticker[32]; int date; /* 0: replayed every day */ int n, cap; int *time; double *price, *vol; } TickDay;
typedef struct { int id; char path[128]; char tz[40]; char phase[3][40]; int seqnu; char machine[40]; char process[40]; } Spool;

#define MAXUSERS 32
#define MAXTOKENS 16
#define MAXFEEDS 64
#define MAXPROV 64
#define MAXINSTR 256
#define MAXCHAINS 32
#define MAXRULES 64
#define MAXTICKDAYS 16
#define MAXSPOOLS 64

typedef struct {
    char path[1024];
    User users[MAXUSERS]; int nusers;
    Token tokens[MAXTOKENS]; int ntokens;
    Feed feeds[MAXFEEDS]; int nfeeds;
    Provider prov[MAXPROV]; int nprov;
    Instr instr[MAXINSTR]; int ninstr;
    Chain chains[MAXCHAINS]; int nchains;
    DailyRule daily[MAXRULES]; int ndaily;
    Dividend divs[MAXRULES]; int ndivs;
    Split splits[MAXRULES]; int nsplits;
    TickDay ticks[MAXTICKDAYS]; int nticks;
    Spool spools[MAXSPOOLS]; int nspools;
} Data;

/* Contributed values, per feed+symbol */
typedef struct { int tag; int kind; /* 0 int, 1 double, 2 string */ long long i; double d; char *s; } CField;
typedef struct { int feed; char symbol[64]; int n, cap; CField *f; } CRecord;

/* Subscriptions */
typedef struct { int pid, sid; char host[60]; int port; int feed; char symbol[64]; /* "" = whole feed */ int datatype; } Sub;

/* ------------------------------------------------------------------------------------------ */
/* Global state                                                                                */
/* ------------------------------------------------------------------------------------------ */
static pthread_mutex_t g_lock = PTHREAD_MUTEX_INITIALIZER;      /* data, session, store, subscriptions */
static Data *D;                                                   /* loaded data, NULL if none */
static char g_loadError[1200];
static int g_user = -1;                                           /* logged-in user (index in D->users) */
static int g_logged;
static char g_host[128]; static int g_port;
static int g_gen;                                                 /* session generation */
static FILE *g_log;

static int g_contribUser = -1;                                    /* contribution session user */
static int g_copenFeed; static char g_copenSym[64]; static int g_copen;
static CRecord g_pending;                                         /* values set since ContributeOpen */
static CRecord *g_store; static int g_nstore, g_capstore;
static Sub *g_subs; static int g_nsubs, g_capsubs;

static int g_proxyType; static char g_proxyHost[256]; static int g_proxyPort;
static int g_proxy2Type, g_proxy2Default; static ProxyParams g_proxy2;

static struct {
    EnumProc en; void *enCtx; ErrorProc er; void *erCtx; ConnectedProc co; void *coCtx;
    DisconnectedProc di; void *diCtx; RealtimeProc rt; void *rtCtx; RealtimeExProc rtx; void *rtxCtx;
    ClientServerProc cs; ClientServerEx2Proc csx; void *csxCtx;
} CB;

/* ------------------------------------------------------------------------------------------ */
/* Small helpers                                                                               */
/* ------------------------------------------------------------------------------------------ */
static void scopy(char *dst, size_t n, const char *src) {
    if (!n) return;
    if (!src) src = "";
    size_t k = strnlen(src, n - 1);
    memmove(dst, src, k);
    dst[k] = 0;
}

static void logf_(const char *fmt, ...) {
    if (!g_log) return;
    time_t t = time(NULL); struct tm tm; localtime_r(&t, &tm);
    fprintf(g_log, "%04d-%02d-%02d %02d:%02d:%02d ", tm.tm_year + 1900, tm.tm_mon + 1, tm.tm_mday, tm.tm_hour, tm.tm_min, tm.tm_sec);
    va_list ap; va_start(ap, fmt); vfprintf(g_log, fmt, ap); va_end(ap);
    fputc('\n', g_log); fflush(g_log);
}

static double round_to(double v, int dec) { double m = pow(10, dec); return floor(v * m + 0.5) / m; }

/* Days since 1970-01-01 for a YYYYMMDD date, and back (proleptic Gregorian). */
static int days_from_ymd(int ymd) {
    int y = ymd / 10000, m = ymd / 100 % 100, d = ymd % 100;
    y -= m <= 2;
    int era = (y >= 0 ? y : y - 399) / 400;
    int yoe = y - era * 400;
    int doy = (153 * (m + (m > 2 ? -3 : 9)) + 2) / 5 + d - 1;
    int doe = yoe * 365 + yoe / 4 - yoe / 100 + doy;
    return era * 146097 + doe - 719468;
}
static int ymd_from_days(int z) {
    z += 719468;
    int era = (z >= 0 ? z : z - 146096) / 146097;
    int doe = z - era * 146097;
    int yoe = (doe - doe / 1460 + doe / 36524 - doe / 146096) / 365;
    int y = yoe + era * 400;
    int doy = doe - (365 * yoe + yoe / 4 - yoe / 100);
    int mp = (5 * doy + 2) / 153;
    int d = doy - (153 * mp + 2) / 5 + 1;
    int m = mp + (mp < 10 ? 3 : -9);
    y += m <= 2;
    return y * 10000 + m * 100 + d;
}
static int is_weekend_days(int days) { int w = ((days % 7) + 11) % 7; /* 0 = Sunday */ return w == 0 || w == 6; }
static int today_ymd(void) { time_t t = time(NULL); struct tm tm; localtime_r(&t, &tm); return (tm.tm_year + 1900) * 10000 + (tm.tm_mon + 1) * 100 + tm.tm_mday; }

static int list_has(const IntList *l, int v) {
    if (l->all) return 1;
    for (int i = 0; i < l->n; i++) if (l->v[i] == v) return 1;
    return 0;
}

/* ------------------------------------------------------------------------------------------ */
/* IDS encoding (the inverse of Ids.cs DecodeIDS, the same scheme as MakeIDS.cs)               */
/* ------------------------------------------------------------------------------------------ */
typedef struct { unsigned char *p; int len, cap; } Buf;

static void b_put(Buf *b, const void *src, int n) {
    if (b->len + n > b->cap) {
        int nc = b->cap ? b->cap * 2 : 1024;
        while (nc < b->len + n) nc *= 2;
        b->p = realloc(b->p, nc); b->cap = nc;
    }
    memcpy(b->p + b->len, src, n); b->len += n;
}
static void b_byte(Buf *b, int v) { unsigned char c = (unsigned char)v; b_put(b, &c, 1); }

/* Variable-length unsigned integer, as MakeIDS.AddIdsInt writes it. */
static void ids_uint(Buf *b, uint64_t d) {
    int num = 0;
    if (d < 64ULL) { b_byte(b, (int)d); return; }
    else if (d < 8192ULL) { b_byte(b, 0x80 | (d & 0x1f)); d >>= 5; num = 1; }
    else if (d < 1048576ULL) { b_byte(b, 0xc0 | (d & 0xf)); d >>= 4; num = 2; }
    else if (d < 134217728ULL) { b_byte(b, 0xe0 | (d & 0x7)); d >>= 3; num = 3; }
    else if (d < 17179869184ULL) { b_byte(b, 0xf0 | (d & 0x3)); d >>= 2; num = 4; }
    else if (d < 2199023255552ULL) { b_byte(b, 0xf8 | (d & 1)); d >>= 1; num = 5; }
    else { b_byte(b, 0xfc); num = 6; }
    for (int i = 0; i < num; i++) { b_byte(b, (int)(d & 0xff)); d >>= 8; }
}

static void put_int64(Buf *b, int tag, long long v) {
    ids_uint(b, tag); ids_uint(b, IDS_INT64); ids_uint(b, 8);
    unsigned char x[8]; for (int i = 0; i < 8; i++) x[i] = (unsigned char)((unsigned long long)v >> (8 * i));
    b_put(b, x, 8);
}
/* An integer: the variable-length form of up to four bytes (0 .. 2^27-1), an 8-byte integer
   otherwise. */
static void put_int(Buf *b, int tag, long long v) {
    if (v >= 0 && v < 134217728LL) { ids_uint(b, tag); ids_uint(b, IDS_IDSINT); ids_uint(b, (uint64_t)v); }
    else put_int64(b, tag, v);
}
static void put_str(Buf *b, int tag, const char *s) {
    int n = (int)strlen(s ? s : "");
    ids_uint(b, tag); ids_uint(b, IDS_STRING); ids_uint(b, n); b_put(b, s ? s : "", n);
}
static void put_dbl(Buf *b, int tag, double v) {
    ids_uint(b, tag); ids_uint(b, IDS_DOUBLE); b_put(b, &v, 8);
}
/* Packed BCD as DecodeIDS.GetBCD reads it: the first nibble is the count of the nibbles that
   follow; digits, 0xA for the decimal point, 0xB (first) for the sign. At most 15 nibbles. */
static void put_bcd(Buf *b, int tag, double v, int maxdec) {
    char s[64]; int neg = v < 0; double a = fabs(v); int ok = 0;
    for (int dec = maxdec; dec >= 0; dec--) {
        snprintf(s, sizeof s, "%.*f", dec, a);
        char *dot = strchr(s, '.');
        if (dot) { char *e = s + strlen(s) - 1; while (e > dot && *e == '0') *e-- = 0; if (e == dot) *e = 0; }
        if (!strcmp(s, "0")) neg = 0;
        if ((int)strlen(s) + neg <= 15) { ok = 1; break; }
    }
    if (!ok) { put_dbl(b, tag, v); return; }
    int nib[16], n = 0;
    if (neg) nib[n++] = 0xB;
    for (char *c = s; *c; c++) nib[n++] = *c == '.' ? 0xA : *c - '0';
    ids_uint(b, tag); ids_uint(b, IDS_BCD);
    b_byte(b, (n << 4) | nib[0]);
    for (int k = 1; 2 * k - 1 < n; k++) {
        int hi = nib[2 * k - 1], lo = 2 * k < n ? nib[2 * k] : 0;
        b_byte(b, (hi << 4) | lo);
    }
}
static void put_sep(Buf *b, int tag) { put_int(b, tag, 0); }

/* ------------------------------------------------------------------------------------------ */
/* IDS decoding of requests                                                                    */
/* ------------------------------------------------------------------------------------------ */
typedef struct { int tag, type; long long i; double d; const char *s; int slen; } Item;

static int ids_read(const unsigned char *p, int len, int *pos, uint64_t *out) {
    if (*pos >= len) return 0;
    unsigned char b = p[(*pos)++];
    int n = 0; while (n < 8 && (b & (0x80 >> n))) n++;
    int bits = n == 0 ? 7 : (n >= 6 ? 0 : 6 - n);
    uint64_t v = b & ((1u << bits) - 1); int shift = bits;
    for (int i = 0; i < n; i++) { if (*pos >= len) return 0; v |= (uint64_t)p[(*pos)++] << shift; shift += 8; }
    *out = v; return 1;
}
static double bcd_read(const unsigned char *p, int len) {
    if (len <= 0) return 0;
    int n = p[0] >> 4; double ip = 0, fp = 0, scale = 1; int dec = 0, sign = 0;
    for (int i = 1; i <= n; i++) {
        int byte = i / 2, nb;
        if (byte >= len) break;
        nb = (i & 1) ? (p[byte] & 0xF) : (p[byte] >> 4);
        if (nb < 10) { if (dec) { scale /= 10; fp += nb * scale; } else ip = ip * 10 + nb; }
        else if (nb == 0xA) dec = 1;
        else if (nb == 0xB) sign = 1;
        else if (nb >= 0xC) { double m = pow(10, nb - 0xA); ip *= m; }
    }
    return sign ? -(ip + fp) : ip + fp;
}
static int item_next(const unsigned char *p, int len, int *pos, Item *it) {
    if (*pos >= len) return 0;
    int access = 0; uint64_t tag, type, a, v;
    if (p[*pos] == 0xFF) { (*pos)++; access = 1; }
    if (!ids_read(p, len, pos, &tag)) return 0;
    if (access && !ids_read(p, len, pos, &a)) return 0;
    if (!ids_read(p, len, pos, &type)) return 0;
    memset(it, 0, sizeof *it); it->tag = (int)tag; it->type = (int)type;
    switch (type) {
    case IDS_IDSINT:
        if (!ids_read(p, len, pos, &v)) return 0;
        it->i = (long long)v; it->d = (double)v; break;
    case IDS_FLOAT: { float f; if (*pos + 4 > len) return 0; memcpy(&f, p + *pos, 4); *pos += 4; it->d = f; it->i = (long long)f; break; }
    case IDS_DOUBLE: { if (*pos + 8 > len) return 0; memcpy(&it->d, p + *pos, 8); *pos += 8; it->i = (long long)it->d; break; }
    case IDS_INT: { int32_t x; if (*pos + 4 > len) return 0; memcpy(&x, p + *pos, 4); *pos += 4; it->i = x; it->d = x; break; }
    case IDS_BCD: case IDS_DELTA_BCD: {
        int l = 1 + (p[*pos] >> 4) / 2; if (*pos + l > len) l = len - *pos;
        it->d = bcd_read(p + *pos, l); it->i = (long long)it->d; *pos += l; break; }
    default: {
        if (!ids_read(p, len, pos, &v)) return 0;
        int l = (int)v; if (l < 0 || *pos + l > len) l = len - *pos;
        it->s = (const char *)p + *pos; it->slen = l; *pos += l;
        if (type == IDS_INT64 && l == 8) { uint64_t x = 0; for (int i = 0; i < 8; i++) x |= (uint64_t)(unsigned char)it->s[i] << (8 * i); it->i = (long long)x; it->d = (double)it->i; }
        else if (type == IDS_STRING) { char t[64]; int k = l < 63 ? l : 63; memcpy(t, it->s, k); t[k] = 0; it->i = atoll(t); it->d = atof(t); }
        break; }
    }
    return 1;
}
static void item_str(const Item *it, char *dst, int n) {
    if (it->s) { int k = it->slen < n - 1 ? it->slen : n - 1; memcpy(dst, it->s, k); dst[k] = 0; }
    else snprintf(dst, n, "%lld", it->i);
}

/* ------------------------------------------------------------------------------------------ */
/* Loading LantetixDS.data                                                                     */
/* ------------------------------------------------------------------------------------------ */
static char *trim(char *s) {
    while (isspace((unsigned char)*s)) s++;
    char *e = s + strlen(s); while (e > s && isspace((unsigned char)e[-1])) *--e = 0;
    return s;
}
static int split_fields(char *line, char **f, int max) {
    int n = 0; char *p = line;
    while (n < max) { char *bar = strchr(p, '|'); if (bar) *bar = 0; f[n++] = trim(p); if (!bar) break; p = bar + 1; }
    for (int i = n; i < max; i++) f[i] = "";
    return n;
}
static void parse_list(const char *s, IntList *l) {
    memset(l, 0, sizeof *l);
    if (!strcmp(s, "*")) { l->all = 1; return; }
    const char *p = s;
    while (*p && l->n < MAXLIST) { while (*p == ',' || isspace((unsigned char)*p)) p++; if (!*p) break; l->v[l->n++] = atoi(p); while (*p && *p != ',') p++; }
}
static int parse_date(const char *s) { return *s == '*' ? 0 : atoi(s); }

static const char *data_path(char *buf, size_t n) {
    const char *env = getenv("LANTETIXDS_DATA");
    if (env && *env) { scopy(buf, n, env); return buf; }
    Dl_info info;
    if (dladdr((void *)&data_path, &info) && info.dli_fname) {
        scopy(buf, n, info.dli_fname);
        char *slash = strrchr(buf, '/');
        if (slash) slash[1] = 0; else buf[0] = 0;
        strncat(buf, "LantetixDS.data", n - strlen(buf) - 1);
        return buf;
    }
    scopy(buf, n, "LantetixDS.data");
    return buf;
}

static void free_data(Data *d) {
    if (!d) return;
    for (int i = 0; i < d->nticks; i++) { free(d->ticks[i].time); free(d->ticks[i].price); free(d->ticks[i].vol); }
    free(d);
}

static Data *load_data(char *err, size_t errn) {
    char path[1024]; data_path(path, sizeof path);
    FILE *fp = fopen(path, "r");
    if (!fp) { snprintf(err, errn, "cannot open the data file %s", path); return NULL; }
    Data *d = calloc(1, sizeof *d);
    scopy(d->path, sizeof d->path, path);
    char line[4096]; int lineno = 0; TickDay *cur = NULL;
    while (fgets(line, sizeof line, fp)) {
        lineno++;
        char *s = trim(line);
        if (!*s || *s == '#') continue;
        char *f[16]; int nf = split_fields(s, f, 16);
        const char *k = f[0];
        if (!strcmp(k, "USER") && nf >= 5 && d->nusers < MAXUSERS) {
            User *u = &d->users[d->nusers++];
            scopy(u->login, sizeof u->login, f[1]); scopy(u->pwd, sizeof u->pwd, f[2]);
            parse_list(f[3], &u->feeds); u->contrib = atoi(f[4]);
        } else if (!strcmp(k, "TOKEN") && nf >= 3 && d->ntokens < MAXTOKENS) {
            Token *t = &d->tokens[d->ntokens++];
            scopy(t->token, sizeof t->token, f[1]); scopy(t->login, sizeof t->login, f[2]);
        } else if (!strcmp(k, "FEED") && nf >= 11 && d->nfeeds < MAXFEEDS) {
            Feed *x = &d->feeds[d->nfeeds++];
            x->nu = atoi(f[1]); scopy(x->code, sizeof x->code, f[2]); scopy(x->descr, sizeof x->descr, f[3]);
            x->country = atoi(f[4]); x->dataType = atoi(f[5]); x->timeOffset = atoi(f[6]);
            x->startTime = atoi(f[7]); x->endTime = atoi(f[8]); x->decimals = atoi(f[9]); x->contrib = atoi(f[10]);
        } else if (!strcmp(k, "PROVIDER") && nf >= 8 && d->nprov < MAXPROV) {
            Provider *p = &d->prov[d->nprov++];
            p->pid = atoi(f[1]); p->sid = atoi(f[2]); scopy(p->pname, sizeof p->pname, f[3]);
            scopy(p->sdescr, sizeof p->sdescr, f[4]); p->stype = atoi(f[5]);
            char hosts[512]; scopy(hosts, sizeof hosts, f[6]);
            for (char *tok = strtok(hosts, ","); tok && p->nhosts < 4; tok = strtok(NULL, ",")) {
                tok = trim(tok); char *colon = strrchr(tok, ':');
                int port = 0; if (colon) { *colon = 0; port = atoi(colon + 1); }
                scopy(p->hosts[p->nhosts], 60, tok); p->ports[p->nhosts++] = port;
            }
            parse_list(f[7], &p->feeds);
        } else if (!strcmp(k, "INSTR") && nf >= 13 && d->ninstr < MAXINSTR) {
            Instr *x = &d->instr[d->ninstr++];
            x->feed = atoi(f[1]); scopy(x->ticker, sizeof x->ticker, f[2]); scopy(x->name, sizeof x->name, f[3]);
            scopy(x->isin, sizeof x->isin, f[4]); scopy(x->ccy, sizeof x->ccy, f[5]); x->type = atoi(f[6]);
            scopy(x->galsato, sizeof x->galsato, f[7]); scopy(x->company, sizeof x->company, f[8]);
            scopy(x->bloomberg, sizeof x->bloomberg, f[9]); scopy(x->mic, sizeof x->mic, f[10]);
            scopy(x->exch, sizeof x->exch, f[11]); x->ref = atof(f[12]);
        } else if (!strcmp(k, "CHAIN") && nf >= 6 && d->nchains < MAXCHAINS) {
            Chain *c = &d->chains[d->nchains++];
            c->feed = atoi(f[1]); scopy(c->name, sizeof c->name, f[2]); scopy(c->type, sizeof c->type, f[3]);
            scopy(c->descr, sizeof c->descr, f[4]);
            char mem[2048]; scopy(mem, sizeof mem, f[5]);
            for (char *tok = strtok(mem, ","); tok && c->n < MAXLIST; tok = strtok(NULL, ",")) {
                tok = trim(tok); char *colon = strchr(tok, ':'); if (!colon) continue;
                *colon = 0; c->mfeed[c->n] = atoi(tok); scopy(c->mtick[c->n], 32, trim(colon + 1)); c->n++;
            }
        } else if (!strcmp(k, "DAILY") && nf >= 9 && d->ndaily < MAXRULES) {
            DailyRule *r = &d->daily[d->ndaily++];
            r->feed = atoi(f[1]); scopy(r->ticker, sizeof r->ticker, f[2]); r->first = atoi(f[3]); r->last = atoi(f[4]);
            r->start = atof(f[5]); r->step = atof(f[6]); r->swing = atof(f[7]); r->vol = atof(f[8]);
        } else if (!strcmp(k, "DIVIDEND") && nf >= 6 && d->ndivs < MAXRULES) {
            Dividend *x = &d->divs[d->ndivs++];
            x->feed = atoi(f[1]); scopy(x->ticker, sizeof x->ticker, f[2]); x->date = atoi(f[3]);
            x->amount = atof(f[4]); scopy(x->ccy, sizeof x->ccy, f[5]);
        } else if (!strcmp(k, "SPLIT") && nf >= 5 && d->nsplits < MAXRULES) {
            Split *x = &d->splits[d->nsplits++];
            x->feed = atoi(f[1]); scopy(x->ticker, sizeof x->ticker, f[2]); x->date = atoi(f[3]); x->factor = atof(f[4]);
        } else if (!strcmp(k, "TICKS") && nf >= 4 && d->nticks < MAXTICKDAYS) {
            cur = &d->ticks[d->nticks++];
            cur->feed = atoi(f[1]); scopy(cur->ticker, sizeof cur->ticker, f[2]); cur->date = parse_date(f[3]);
        } else if (!strcmp(k, "T") && nf >= 4 && cur) {
            if (cur->n == cur->cap) {
                cur->cap = cur->cap ? cur->cap * 2 : 64;
                cur->time = realloc(cur->time, cur->cap * sizeof(int));
                cur->price = realloc(cur->price, cur->cap * sizeof(double));
                cur->vol = realloc(cur->vol, cur->cap * sizeof(double));
            }
            cur->time[cur->n] = atoi(f[1]); cur->price[cur->n] = atof(f[2]); cur->vol[cur->n] = atof(f[3]); cur->n++;
        } else if (!strcmp(k, "SPOOL") && nf >= 10 && d->nspools < MAXSPOOLS) {
            Spool *x = &d->spools[d->nspools++];
            x->id = atoi(f[1]); scopy(x->path, sizeof x->path, f[2]); scopy(x->tz, sizeof x->tz, f[3]);
            for (int i = 0; i < 3; i++) scopy(x->phase[i], 40, f[4 + i]);
            x->seqnu = atoi(f[7]); scopy(x->machine, sizeof x->machine, f[8]); scopy(x->process, sizeof x->process, f[9]);
        } else {
            fprintf(stderr, "LantetixDS: %s:%d: line not understood: %s\n", path, lineno, k);
        }
    }
    fclose(fp);
    return d;
}

/* Loads the data if none is loaded yet (or reloads when asked). Caller holds g_lock. */
static int ensure_data(int reload) {
    if (D && !reload) return 1;
    char err[1200];
    Data *nd = load_data(err, sizeof err);
    if (!nd) { scopy(g_loadError, sizeof g_loadError, err); return D != NULL; }
    /* keep the connection counts of providers that still exist */
    if (D) {
        for (int i = 0; i < nd->nprov; i++)
            for (int j = 0; j < D->nprov; j++)
                if (D->prov[j].pid == nd->prov[i].pid && D->prov[j].sid == nd->prov[i].sid) {
                    nd->prov[i].refs = D->prov[j].refs; nd->prov[i].everConnected = D->prov[j].everConnected;
                }
        free_data(D);
    }
    D = nd; g_loadError[0] = 0;
    return 1;
}

/* ------------------------------------------------------------------------------------------ */
/* Look-ups on the data (caller holds g_lock)                                                  */
/* ------------------------------------------------------------------------------------------ */
static Feed *find_feed(int nu) { for (int i = 0; i < D->nfeeds; i++) if (D->feeds[i].nu == nu) return &D->feeds[i]; return NULL; }
static Provider *find_prov(int pid, int sid) { if (!D) return NULL; for (int i = 0; i < D->nprov; i++) if (D->prov[i].pid == pid && D->prov[i].sid == sid) return &D->prov[i]; return NULL; }
static Instr *find_instr(int feed, const char *ticker) {
    for (int i = 0; i < D->ninstr; i++) if (D->instr[i].feed == feed && !strcasecmp(D->instr[i].ticker, ticker)) return &D->instr[i];
    return NULL;
}
static DailyRule *find_daily(int feed, const char *t) { for (int i = 0; i < D->ndaily; i++) if (D->daily[i].feed == feed && !strcasecmp(D->daily[i].ticker, t)) return &D->daily[i]; return NULL; }
static int user_has_feed(int feed) { return g_user >= 0 && list_has(&D->users[g_user].feeds, feed) && find_feed(feed); }
static int prov_serves(const Provider *p, int feed) { return list_has(&p->feeds, feed); }

/* Authenticates a login/password pair, or an access token given with an empty login. */
static int authenticate(const char *login, const char *pwd) {
    if (!D) return -1;
    if (!login || !*login) {
        for (int i = 0; i < D->ntokens; i++)
            if (pwd && !strcmp(D->tokens[i].token, pwd))
                for (int j = 0; j < D->nusers; j++) if (!strcasecmp(D->users[j].login, D->tokens[i].login)) return j;
        return -1;
    }
    for (int j = 0; j < D->nusers; j++)
        if (!strcasecmp(D->users[j].login, login) && pwd && !strcmp(D->users[j].pwd, pwd)) return j;
    return -1;
}

/* ------------------------------------------------------------------------------------------ */
/* Worker thread and its queue                                                                 */
/* ------------------------------------------------------------------------------------------ */
enum { EV_LOGIN, EV_REQUEST, EV_CONNECTED, EV_DISCONNECTED, EV_REALTIME };
typedef struct Ev {
    int kind, gen; int pid, sid; char host[60]; int port; int request, userData; int first; int exCall;
    unsigned char *data; int len; char login[128]; char pwd[512];
    struct Ev *next;
} Ev;

static pthread_mutex_t q_lock = PTHREAD_MUTEX_INITIALIZER;
static pthread_cond_t q_cond = PTHREAD_COND_INITIALIZER;
static Ev *q_head, *q_tail;
static int q_started;

/* The worker lives while there is work: it ends once the queue has stayed empty for a short
   while, and the next event starts a new one. A thread that has called into Mono stays attached
   to the runtime until it ends, and Mono will not shut down while such a thread waits here. */
#define WORKER_LINGER_MS 20
static void handle(Ev *e);
static void *worker(void *arg) {
    (void)arg;
    pthread_mutex_lock(&q_lock);
    for (;;) {
        while (!q_head) {
            struct timespec ts; clock_gettime(CLOCK_REALTIME, &ts);
            ts.tv_nsec += WORKER_LINGER_MS * 1000000L;
            if (ts.tv_nsec >= 1000000000L) { ts.tv_sec++; ts.tv_nsec -= 1000000000L; }
            if (pthread_cond_timedwait(&q_cond, &q_lock, &ts) != 0 && !q_head) {
                q_started = 0;
                pthread_mutex_unlock(&q_lock);
                return NULL;
            }
        }
        Ev *e = q_head; q_head = e->next; if (!q_head) q_tail = NULL;
        pthread_mutex_unlock(&q_lock);
        pthread_mutex_lock(&g_lock); int current = e->gen == g_gen; pthread_mutex_unlock(&g_lock);
        if (current) handle(e);
        free(e->data); free(e);
        pthread_mutex_lock(&q_lock);
    }
}
/* Caller holds g_lock (for g_gen). */
static Ev *ev_new(int kind) { Ev *e = calloc(1, sizeof *e); e->kind = kind; e->gen = g_gen; return e; }
static void ev_push(Ev *e) {
    pthread_mutex_lock(&q_lock);
    if (q_tail) q_tail->next = e; else q_head = e;
    q_tail = e;
    if (!q_started) {
        pthread_t t; pthread_attr_t a; pthread_attr_init(&a); pthread_attr_setdetachstate(&a, PTHREAD_CREATE_DETACHED);
        if (pthread_create(&t, &a, worker, NULL) == 0) q_started = 1;
        pthread_attr_destroy(&a);
    } else pthread_cond_signal(&q_cond);
    pthread_mutex_unlock(&q_lock);
}
static void ev_clear(void) {
    pthread_mutex_lock(&q_lock);
    while (q_head) { Ev *e = q_head; q_head = e->next; free(e->data); free(e); }
    q_tail = NULL;
    pthread_mutex_unlock(&q_lock);
}

static void call_error(int level, int no, const char *text) {
    pthread_mutex_lock(&g_lock); ErrorProc p = CB.er; void *c = CB.erCtx; pthread_mutex_unlock(&g_lock);
    if (p) p(level, no, text, c);
}
static void call_enum(int type, const void *data) {
    pthread_mutex_lock(&g_lock); EnumProc p = CB.en; void *c = CB.enCtx; pthread_mutex_unlock(&g_lock);
    if (p) p(type, data, c);
}

/* ------------------------------------------------------------------------------------------ */
/* Login and directory                                                                         */
/* ------------------------------------------------------------------------------------------ */
typedef struct { int type; int size; void *data; } EnumItem;

static void do_login(Ev *e) {
    pthread_mutex_lock(&g_lock);
    int haveData = D != NULL;
    char loadErr[1300]; snprintf(loadErr, sizeof loadErr, "Login failed: the server has no data (%s)", g_loadError);
    int u = haveData ? authenticate(e->login, e->pwd) : -1;
    if (u < 0) {
        g_logged = 0; g_user = -1;
        logf_("login refused for '%s'", e->login);
        pthread_mutex_unlock(&g_lock);
        call_error(2, 1, haveData ? "Login failed: invalid user name, password or access token" : loadErr);
        return;
    }
    g_user = u; g_logged = 1;
    logf_("login accepted for '%s' at %s:%d", D->users[u].login, g_host, g_port);

    /* Collect the directory under the lock, then hand it over without it. */
    int cap = D->nfeeds + D->nprov * (4 + MAXFEEDS) + 1, n = 0;
    EnumItem *items = calloc(cap, sizeof *items);
    for (int i = 0; i < D->nfeeds; i++) {
        Feed *f = &D->feeds[i];
        if (!user_has_feed(f->nu)) continue;
        EnumExchanges *x = calloc(1, sizeof *x);
        x->size = sizeof *x; x->country = f->country; x->dataType = f->dataType; x->feedNu = f->nu; x->uFeedNu = f->nu;
        if (strlen(f->code) <= 3) scopy(x->exchCode, sizeof x->exchCode, f->code);
        scopy(x->newExchCode, sizeof x->newExchCode, f->code);
        scopy(x->description, sizeof x->description, f->descr);
        x->startTime = f->startTime; x->endTime = f->endTime; x->feedTimeOffset = f->timeOffset;
        int sgn = f->timeOffset < 0 ? -1 : 1, a = abs(f->timeOffset);
        x->localTimeOffset = sgn * ((a / 10000) * 60 + (a / 100 % 100)); /* minutes from UTC */
        x->timeOffset = x->localTimeOffset;
        items[n++] = (EnumItem){ ENUM_EXCHANGES, sizeof *x, x };
    }
    for (int i = 0; i < D->nprov; i++) {
        Provider *p = &D->prov[i]; int any = 0;
        for (int j = 0; j < D->nfeeds; j++) if (prov_serves(p, D->feeds[j].nu) && user_has_feed(D->feeds[j].nu)) any = 1;
        if (!any) continue;
        for (int h = 0; h < p->nhosts; h++) {
            EnumProviderService *x = calloc(1, sizeof *x);
            x->size = sizeof *x; x->pid = p->pid; x->sid = p->sid; scopy(x->providerName, sizeof x->providerName, p->pname);
            scopy(x->host, sizeof x->host, p->hosts[h]); x->port = p->ports[h]; scopy(x->serviceDescr, sizeof x->serviceDescr, p->sdescr);
            x->serviceType = p->stype; x->priority = h; x->freeService = 0;
            items[n++] = (EnumItem){ ENUM_PROVIDERS, sizeof *x, x };
        }
    }
    for (int i = 0; i < D->nprov; i++) {
        Provider *p = &D->prov[i];
        for (int j = 0; j < D->nfeeds; j++) {
            Feed *f = &D->feeds[j];
            if (!prov_serves(p, f->nu) || !user_has_feed(f->nu) || n >= cap - 1) continue;
            ProviderFeeds *x = calloc(1, sizeof *x);
            x->size = sizeof *x; x->provider = p->pid; x->service = p->sid; x->feed = f->nu;
            x->feedProp = 1 | 4; /* available, approved */ x->decimals = f->decimals; x->contractSize = 1.0;
            x->maxDelaySecs = p->stype == ST_DELAYED ? 900 : 0; x->minDelaySecs = x->maxDelaySecs;
            x->feedTimeOffset = f->timeOffset;
            int sgn = f->timeOffset < 0 ? -1 : 1, a = abs(f->timeOffset);
            x->localTimeOffset = sgn * ((a / 10000) * 60 + (a / 100 % 100));
            items[n++] = (EnumItem){ ENUM_PROVFEEDS, sizeof *x, x };
        }
    }
    char hello[300];
    snprintf(hello, sizeof hello, "Connected to %s:%d, logged in as %s", *g_host ? g_host : "(default server)", g_port, D->users[u].login);
    pthread_mutex_unlock(&g_lock);

    call_error(0, 0, hello);
    for (int i = 0; i < n; i++) { call_enum(items[i].type, items[i].data); free(items[i].data); }
    free(items);
    call_enum(ENUM_ENDLOGIN, NULL);
}

/* ------------------------------------------------------------------------------------------ */
/* Replies                                                                                     */
/* ------------------------------------------------------------------------------------------ */
#define CHUNK_MAX 4000
typedef struct { Buf *c; int n; } Reply;
static Buf *rep_new(Reply *r) { r->c = realloc(r->c, (r->n + 1) * sizeof(Buf)); memset(&r->c[r->n], 0, sizeof(Buf)); return &r->c[r->n++]; }
static Buf *rep_cur(Reply *r) { return r->n ? &r->c[r->n - 1] : rep_new(r); }
/* Starts a new chunk when the current one is full; returns 1 if it did. */
static int rep_split(Reply *r) { if (rep_cur(r)->len >= CHUNK_MAX) { rep_new(r); return 1; } return 0; }
static void rep_free(Reply *r) { for (int i = 0; i < r->n; i++) free(r->c[i].p); free(r->c); }

/* -- symbol search ------------------------------------------------------------------------- */
typedef struct { int idx; int sort; } Hit;
static int hit_cmp(const void *a, const void *b) { return ((const Hit *)b)->sort - ((const Hit *)a)->sort; }

static void put_field(Buf *b, int tag, const Instr *x) {
    switch (tag) {
    case T_BLOOMBERG_TICKER: if (*x->bloomberg) put_str(b, tag, x->bloomberg); break;
    case T_GALSATO_KEY: if (*x->galsato) put_str(b, tag, x->galsato); break;
    case T_CURRENCY: put_str(b, tag, x->ccy); break;
    case T_COMPANY_ID: if (*x->company) put_str(b, tag, x->company); break;
    case T_EXCH_SYMBOL: put_str(b, tag, *x->exch ? x->exch : x->ticker); break;
    default: break; /* the base fields are always sent; other tags are not held by this server */
    }
}

static void do_search(const Provider *p, const unsigned char *q, int qlen, Reply *r) {
    char query[256] = ""; int limit = 0, nextra = 0, extra[32], nfeeds = 0, feeds[MAXLIST];
    Item it; int pos = 0;
    while (item_next(q, qlen, &pos, &it)) {
        if (it.tag == T_LOOKUP_QUERY) item_str(&it, query, sizeof query);
        else if (it.tag == T_LIMIT) limit = (int)it.i;
        else if (it.tag == T_IN_DATA_BEGIN && nextra < 32) extra[nextra++] = (int)it.i;
        else if (it.tag == T_FEED && nfeeds < MAXLIST) feeds[nfeeds++] = (int)it.i;
    }
    /* words of the query, each of which must occur in the ticker, the name or the ISIN, or be the
       instrument code FEEDCODE:TICKER */
    char words[16][64]; int nw = 0; char qc[256]; scopy(qc, sizeof qc, query);
    for (char *w = strtok(qc, " \t"); w && nw < 16; w = strtok(NULL, " \t")) scopy(words[nw++], 64, w);
    char whole[256]; scopy(whole, sizeof whole, trim(query));
    Hit *hits = calloc(D->ninstr + 1, sizeof *hits); int nh = 0;
    for (int i = 0; nw && i < D->ninstr; i++) {
        Instr *x = &D->instr[i]; int inReq = nfeeds == 0;
        for (int k = 0; k < nfeeds; k++) if (feeds[k] == x->feed) inReq = 1;
        if (!inReq || !prov_serves(p, x->feed) || !user_has_feed(x->feed)) continue;
        int all = 1; char code[64]; snprintf(code, sizeof code, "%s:%s", find_feed(x->feed)->code, x->ticker);
        for (int k = 0; k < nw && all; k++)
            if (!strcasestr(x->ticker, words[k]) && !strcasestr(x->name, words[k]) && !strcasestr(x->isin, words[k]) && strcasecmp(code, words[k])) all = 0;
        if (!all) continue;
        int score;
        if (!strcasecmp(x->ticker, whole)) score = 900;
        else if (!strcasecmp(x->isin, whole)) score = 850;
        else if (!strncasecmp(x->ticker, whole, strlen(whole))) score = 700;
        else if (!strncasecmp(x->name, whole, strlen(whole))) score = 500;
        else score = 300;
        hits[nh].idx = i; hits[nh].sort = score; nh++;
    }
    qsort(hits, nh, sizeof *hits, hit_cmp);
    if (limit > 0 && nh > limit) nh = limit;
    for (int h = 0; h < nh; h++) {
        Instr *x = &D->instr[hits[h].idx];
        rep_split(r); Buf *b = rep_cur(r);
        put_int(b, T_FEED, x->feed); put_str(b, T_SYMBOL, x->ticker); put_str(b, T_FULLNAME, x->name);
        put_str(b, T_ISIN, x->isin); put_int(b, T_SYMBOL_TYPE, x->type);
        if (*x->mic) { put_str(b, T_MIC, x->mic); put_str(b, T_OPERATING_MIC, x->mic); }
        put_int(b, T_SORT, hits[h].sort);
        for (int k = 0; k < nextra; k++) put_field(b, extra[k], x);
        put_sep(b, T_IN_DATA_END);
    }
    logf_("search '%s' limit %d on %d feeds: %d hits", query, limit, nfeeds, nh);
    free(hits);
}

/* -- Galsato key look-up ------------------------------------------------------------------- */
static void do_galsato(const unsigned char *q, int qlen, Reply *r) {
    char key[128] = ""; Item it; int pos = 0;
    while (item_next(q, qlen, &pos, &it)) if (it.tag == T_GALSATO_KEY) item_str(&it, key, sizeof key);
    char *k = trim(key); int n = 0;
    for (int i = 0; *k && i < D->ninstr; i++) {
        Instr *x = &D->instr[i];
        if (!*x->galsato || !user_has_feed(x->feed)) continue;
        int match;
        if (k[0] == '.') match = !strcasecmp(x->ticker, k + 1);                /* ".TICKER" */
        else if (strchr(k, '.')) match = !strcasecmp(x->galsato, k);           /* "company.listing" */
        else match = !strncasecmp(x->galsato, k, strlen(k)) && x->galsato[strlen(k)] == '.'; /* every listing */
        if (!match) continue;
        rep_split(r); Buf *b = rep_cur(r);
        put_int(b, T_FEED, x->feed); put_str(b, T_SYMBOL, x->ticker); put_str(b, T_GALSATO_KEY, x->galsato);
        put_sep(b, T_IN_DATA_END); n++;
    }
    logf_("galsato look-up '%s': %d hits", k, n);
}

/* -- chains -------------------------------------------------------------------------------- */
static void do_chain_list(const Provider *p, const unsigned char *q, int qlen, Reply *r) {
    int feed = -1; Item it; int pos = 0;
    while (item_next(q, qlen, &pos, &it)) if (it.tag == T_FEED) feed = (int)it.i;
    if (!prov_serves(p, feed) || !user_has_feed(feed)) return;
    for (int i = 0, s = 0; i < D->nchains; i++) {
        Chain *c = &D->chains[i]; if (c->feed != feed) continue;
        rep_split(r); Buf *b = rep_cur(r);
        put_int(b, T_FEED, feed); put_str(b, T_CHAIN_NAME, c->name); put_str(b, T_CHAIN_DESCR, c->descr);
        put_str(b, T_CHAIN_TYPE, c->type); put_int(b, T_CHAIN_FEED, c->feed); put_int(b, T_CHAIN_PROVIDER_ID, p->pid);
        put_int(b, T_SORT, ++s); put_sep(b, T_IN_DATA_END);
    }
}
static void do_chain_content(const Provider *p, const unsigned char *q, int qlen, Reply *r) {
    int feed = -1; char name[64] = ""; Item it; int pos = 0;
    while (item_next(q, qlen, &pos, &it)) {
        if (it.tag == T_FEED) feed = (int)it.i;
        else if (it.tag == T_CHAIN_NAME) item_str(&it, name, sizeof name);
    }
    if (!prov_serves(p, feed) || !user_has_feed(feed)) return;
    for (int i = 0; i < D->nchains; i++) {
        Chain *c = &D->chains[i];
        if (c->feed != feed || strcasecmp(c->name, trim(name))) continue;
        for (int m = 0; m < c->n; m++) {
            Instr *x = find_instr(c->mfeed[m], c->mtick[m]);
            rep_split(r); Buf *b = rep_cur(r);
            put_int(b, T_FEED, c->mfeed[m]); put_str(b, T_SYMBOL, c->mtick[m]);
            put_str(b, T_CHAIN_NAME, c->name); put_int(b, T_CHAIN_FEED, c->feed);
            put_int(b, T_CHAIN_SYMBOL_FEED, c->mfeed[m]); put_str(b, T_CHAIN_SYMBOL_TICKER, c->mtick[m]);
            if (x) {
                put_str(b, T_ISIN, x->isin); put_str(b, T_FULLNAME, x->name); put_int(b, T_SYMBOL_TYPE, x->type);
                put_int(b, T_SYMBOL_SUBTYPE, 0); put_str(b, T_CURRENCY, x->ccy); put_str(b, T_EXCH_SYMBOL, *x->exch ? x->exch : x->ticker);
            }
            put_int(b, T_SORT, m + 1); put_sep(b, T_IN_DATA_END);
        }
    }
}

/* -- daily history ------------------------------------------------------------------------- */
typedef struct { int date; double o, h, l, c, v, t; } Bar;

static double split_factor_at(int feed, const char *t, int ymd) {
    double f = 1;
    for (int i = 0; i < D->nsplits; i++)
        if (D->splits[i].feed == feed && !strcasecmp(D->splits[i].ticker, t) && D->splits[i].date <= ymd) f *= D->splits[i].factor;
    return f;
}
/* The rule of a DAILY line (see LantetixDS.data) with the splits and dividends applied. */
static int gen_daily(const DailyRule *r, int decimals, Bar **out) {
    int d0 = days_from_ymd(r->first), d1 = days_from_ymd(r->last), n = 0;
    Bar *bars = calloc(d1 - d0 + 2 > 0 ? d1 - d0 + 2 : 1, sizeof *bars);
    double prev = r->start, sw = fabs(r->swing);
    for (int d = d0; d <= d1; d++) {
        if (is_weekend_days(d)) continue;
        int ymd = ymd_from_days(d);
        double bc = r->start + r->step * n + r->swing * (((3 * n) % 7) - 3) / 3.0;
        double bo = n == 0 ? r->start : prev;
        double bh = (bo > bc ? bo : bc) + sw / 2, bl = (bo < bc ? bo : bc) - sw / 2;
        if (bl < 0.01) bl = 0.01;
        double bv = floor(r->vol * (1 + ((5 * n) % 9) / 10.0) + 0.5);
        double sf = split_factor_at(r->feed, r->ticker, ymd), dv = 0;
        for (int i = 0; i < D->ndivs; i++) {
            Dividend *x = &D->divs[i];
            if (x->feed == r->feed && !strcasecmp(x->ticker, r->ticker) && x->date <= ymd)
                dv += x->amount * sf / split_factor_at(r->feed, r->ticker, x->date);
        }
        Bar *b = &bars[n];
        b->date = ymd;
        b->o = round_to(bo * sf - dv, decimals); b->h = round_to(bh * sf - dv, decimals);
        b->l = round_to(bl * sf - dv, decimals); b->c = round_to(bc * sf - dv, decimals);
        b->v = floor(bv / sf + 0.5); b->t = round_to(b->v * (b->o + b->c) / 2, 2);
        prev = bc; n++;
    }
    *out = bars;
    return n;
}

static void do_history(const Provider *p, const unsigned char *q, int qlen, Reply *r) {
    int feed = -1, from = 0, to = 0, flags = 2; char ticker[64] = ""; Item it; int pos = 0;
    while (item_next(q, qlen, &pos, &it)) {
        switch (it.tag) {
        case T_FEED: feed = (int)it.i; break;
        case T_SYMBOL: item_str(&it, ticker, sizeof ticker); break;
        case T_FROM_DATE: from = (int)it.i; break;
        case T_TO_DATE: to = (int)it.i; break;
        case T_OHLC_VOLUME1: flags = (int)it.i; break;
        }
    }
    Buf *b = rep_cur(r);
    put_int(b, T_FEED, feed); put_str(b, T_SYMBOL, ticker);
    if (!prov_serves(p, feed) || !user_has_feed(feed)) { logf_("history %d:%s refused", feed, ticker); return; }
    DailyRule *rule = find_daily(feed, ticker);
    Feed *f = find_feed(feed);
    int rows = 0;
    if (rule) {
        Bar *bars; int n = gen_daily(rule, f ? f->decimals : 2, &bars), prevDate = 0;
        for (int i = 0; i < n; i++) {
            Bar *x = &bars[i];
            if ((from && x->date < from) || (to && x->date > to)) continue;
            if (rep_split(r)) prevDate = 0;   /* each chunk starts with an absolute date */
            b = rep_cur(r);
            put_int(b, T_DATE, prevDate ? x->date - prevDate : x->date); prevDate = x->date;
            put_bcd(b, T_OPEN, x->o, 4); put_bcd(b, T_HIGH, x->h, 4); put_bcd(b, T_LOW, x->l, 4); put_bcd(b, T_LAST, x->c, 4);
            put_bcd(b, T_ACVOLUME, x->v, 0); put_bcd(b, T_TURNOVER, x->t, 2);
            put_sep(b, T_SEPARATOR);       /* tag 0: end of one transaction row */
            rows++;
        }
        free(bars);
    }
    b = rep_cur(r);
    int nd = 0, ns = 0;
    for (int i = 0; i < D->ndivs; i++) {          /* ascending, as listed in the data */
        Dividend *x = &D->divs[i];
        if (x->feed != feed || strcasecmp(x->ticker, ticker) || (from && x->date < from)) continue;
        put_int(b, T_DIV_DATE, x->date); put_str(b, T_CURRENCY, x->ccy); put_bcd(b, T_DIVIDEND, x->amount, 6); nd++;
    }
    for (int i = 0; i < D->nsplits; i++) {
        Split *x = &D->splits[i];
        if (x->feed != feed || strcasecmp(x->ticker, ticker) || (from && x->date < from)) continue;
        put_int(b, T_ADJ_DATE, x->date); put_bcd(b, T_ADJ_FACTOR, x->factor, 6); ns++;
    }
    logf_("history %d:%s %d..%d flags %d: %d rows, %d dividends, %d adjustments, %d chunks", feed, ticker, from, to, flags, rows, nd, ns, r->n);
}

/* -- intraday ------------------------------------------------------------------------------ */
static int hms_to_secs(int t) { return (t / 10000) * 3600 + (t / 100 % 100) * 60 + t % 100; }
static int secs_to_hms(int s) { return (s / 3600) * 10000 + (s / 60 % 60) * 100 + s % 60; }

static void do_intraday(const Provider *p, const unsigned char *q, int qlen, Reply *r) {
    int feed = -1, from = 0, to = 0, mode = 2, res = 1, st = 0, et = 0; char ticker[64] = ""; Item it; int pos = 0;
    while (item_next(q, qlen, &pos, &it)) {
        switch (it.tag) {
        case T_FEED: feed = (int)it.i; break;
        case T_SYMBOL: item_str(&it, ticker, sizeof ticker); break;
        case T_FROM_DATE: from = (int)it.i; break;
        case T_TO_DATE: to = (int)it.i; break;
        case T_OHLC_VOLUME1: mode = (int)it.i; break;
        case T_TRADES_RESOLUTION: res = (int)it.i; break;
        case T_START_TIME: st = (int)it.i; break;
        case T_END_TIME: et = (int)it.i; break;
        }
    }
    if (res <= 0) res = 1;
    if (!from) from = today_ymd();
    if (!to) to = from;
    if (to < from) { int t = to; to = from; from = t; }
    int s0 = hms_to_secs(st), s1 = et ? hms_to_secs(et) : 24 * 3600 - 1;
    Buf *b = rep_cur(r); put_int(b, T_FEED, feed); put_str(b, T_SYMBOL, ticker);
    if (!prov_serves(p, feed) || !user_has_feed(feed)) { logf_("intraday %d:%s refused", feed, ticker); return; }
    Feed *f = find_feed(feed); int dec = f ? f->decimals : 2;
    int records = 0;
    int d0 = days_from_ymd(from), d1 = days_from_ymd(to);
    if (d1 - d0 > 400) d0 = d1 - 400;
    for (int d = d0; d <= d1; d++) {
        int ymd = ymd_from_days(d);
        for (int k = 0; k < D->nticks; k++) {
            TickDay *td = &D->ticks[k];
            if (td->feed != feed || strcasecmp(td->ticker, ticker) || (td->date && td->date != ymd)) continue;
            if (mode == 1) {          /* every tick */
                for (int i = 0; i < td->n; i++) {
                    int s = hms_to_secs(td->time[i]); if (s < s0 || s > s1) continue;
                    rep_split(r); b = rep_cur(r);
                    put_int(b, T_DATE, ymd); put_int(b, T_TIME, td->time[i]);
                    put_bcd(b, T_LAST, td->price[i], 4); put_bcd(b, T_ACVOLUME, td->vol[i], 0);
                    put_bcd(b, T_TURNOVER, round_to(td->price[i] * td->vol[i], 2), 2);
                    put_sep(b, T_SEPARATOR); records++;
                }
            } else {                  /* bars of res minutes, stamped with their start time */
                int width = res * 60, i = 0;
                while (i < td->n) {
                    int s = hms_to_secs(td->time[i]);
                    if (s < s0 || s > s1) { i++; continue; }
                    int bucket = s / width * width;
                    double o = td->price[i], h = o, l = o, c = o, v = 0, t = 0;
                    while (i < td->n) {
                        int si = hms_to_secs(td->time[i]);
                        if (si / width * width != bucket) break;
                        if (si >= s0 && si <= s1) {
                            double px = td->price[i];
                            if (px > h) h = px;
                            if (px < l) l = px;
                            c = px; v += td->vol[i]; t += px * td->vol[i];
                        }
                        i++;
                    }
                    rep_split(r); b = rep_cur(r);
                    put_int(b, T_DATE, ymd); put_int(b, T_TIME, secs_to_hms(bucket));
                    put_bcd(b, T_OPEN, round_to(o, dec + 2), 4); put_bcd(b, T_HIGH, round_to(h, dec + 2), 4);
                    put_bcd(b, T_LOW, round_to(l, dec + 2), 4); put_bcd(b, T_LAST, round_to(c, dec + 2), 4);
                    put_bcd(b, T_ACVOLUME, v, 0); put_bcd(b, T_TURNOVER, round_to(t, 2), 2);
                    put_sep(b, T_SEPARATOR); records++;
                }
            }
        }
    }
    /* corporate actions that can touch the range */
    b = rep_cur(r);
    for (int i = 0; i < D->ndivs; i++) {
        Dividend *x = &D->divs[i];
        if (x->feed == feed && !strcasecmp(x->ticker, ticker) && x->date >= from) { put_int(b, T_DIV_DATE, x->date); put_bcd(b, T_DIVIDEND, x->amount, 6); }
    }
    for (int i = 0; i < D->nsplits; i++) {
        Split *x = &D->splits[i];
        if (x->feed == feed && !strcasecmp(x->ticker, ticker) && x->date >= from) { put_int(b, T_ADJ_DATE, x->date); put_bcd(b, T_ADJ_FACTOR, x->factor, 6); }
    }
    put_int(&r->c[0], T_DATA_SIZE, records);
    logf_("intraday %d:%s %d..%d mode %d res %d %06d-%06d: %d records, %d chunks", feed, ticker, from, to, mode, res, st, et, records, r->n);
}

/* -- symbol list of a feed (request 5); the spool table for the monitor feed --------------- */
static void do_feed_symbols(const Provider *p, const unsigned char *q, int qlen, Reply *r) {
    int feed = -1; Item it; int pos = 0;
    while (item_next(q, qlen, &pos, &it)) if (it.tag == T_FEED) feed = (int)it.i;
    if (!prov_serves(p, feed) || !user_has_feed(feed)) return;
    put_int(rep_cur(r), T_FEED, feed);
    for (int i = 0; i < D->nspools && feed == 6; i++) {
        Spool *s = &D->spools[i];
        rep_split(r); Buf *b = rep_cur(r);
        put_int(b, T_SYMBOL, s->id); put_str(b, T_FULLNAME, s->path); put_str(b, T_SETUP_TIMEZONE, s->tz);
        for (int k = 0; k < 3; k++) if (*s->phase[k]) put_str(b, T_CHECKPOINT_PHASE1 + k, s->phase[k]);
        put_int(b, T_SOURCE_SEQNU, s->seqnu); put_str(b, T_SPOOL_SOURCE_MACHINE, s->machine);
        put_str(b, T_SPOOL_SOURCE_PROCESS, s->process); put_sep(b, T_SEPARATOR);
    }
    for (int i = 0; i < D->ninstr; i++) {
        Instr *x = &D->instr[i]; if (x->feed != feed) continue;
        rep_split(r); Buf *b = rep_cur(r);
        put_str(b, T_SYMBOL, x->ticker); put_str(b, T_FULLNAME, x->name); put_str(b, T_ISIN, x->isin); put_sep(b, T_SEPARATOR);
    }
}

static const unsigned char g_empty[1] = { 0 };

static void do_request(Ev *e) {
    Reply r = { 0 };
    pthread_mutex_lock(&g_lock);
    Provider *p = find_prov(e->pid, e->sid);
    char host[60]; int port = e->port;
    scopy(host, sizeof host, e->host);
    if (p && g_logged) {
        if (!*host && p->nhosts) { scopy(host, sizeof host, p->hosts[0]); port = p->ports[0]; }
        int st = p->stype;
        switch (e->request) {
        case REQ_FIND_SYMBOL: if (st == ST_FREETEXT_SEARCH) do_search(p, e->data, e->len, &r); break;
        case REQ_GALSATO_TO_LANTETIX: if (st == ST_SYMBOLS_EXTRA) do_galsato(e->data, e->len, &r); break;
        case REQ_CHAIN_LIST: if (st == ST_SYMBOLS) do_chain_list(p, e->data, e->len, &r); break;
        case REQ_CHAIN_CONTENT: if (st == ST_SYMBOLS) do_chain_content(p, e->data, e->len, &r); break;
        case REQ_SYMBOL_HIST: if (st == ST_HISTORICAL) do_history(p, e->data, e->len, &r); break;
        case REQ_INTRADAY: if (st == ST_REALTIME || st == ST_DELAYED || st == ST_FX_TRADING) do_intraday(p, e->data, e->len, &r); break;
        case REQ_FEEDS: do_feed_symbols(p, e->data, e->len, &r); break;
        default: logf_("request %d to %d:%d is not served", e->request, e->pid, e->sid); break;
        }
    }
    ClientServerProc cs = CB.cs; ClientServerEx2Proc csx = CB.csx; void *ctx = CB.csxCtx;
    pthread_mutex_unlock(&g_lock);
    if (!r.n) rep_new(&r);        /* an empty answer is still a (last) reply */
    /* Only one kind of reply callback is fired: the wrapper registers both and would otherwise
       buffer every chunk twice. The Ex2 form (with host, port and context) is preferred. */
    for (int i = 0; i < r.n; i++) {
        int replyNu = (i == r.n - 1) ? 2 : (i == 0 ? 0 : 1);
        const void *data = r.c[i].len ? (const void *)r.c[i].p : (const void *)g_empty;
        if (csx) csx(e->pid, e->sid, host, port, data, r.c[i].len, e->request, replyNu, e->userData, ctx);
        else if (cs) cs(e->pid, e->sid, data, r.c[i].len, e->request, replyNu, e->userData);
    }
    rep_free(&r);
}

static void handle(Ev *e) {
    switch (e->kind) {
    case EV_LOGIN: do_login(e); break;
    case EV_REQUEST: do_request(e); break;
    case EV_CONNECTED: {
        ConnectedData c; memset(&c, 0, sizeof c);
        c.size = sizeof c; c.pid = e->pid; c.sid = e->sid; scopy(c.address, sizeof c.address, e->host);
        scopy(c.reason, sizeof c.reason, "connected"); c.port = e->port; c.firstConnect = e->first; c.exCall = e->exCall;
        pthread_mutex_lock(&g_lock); ConnectedProc p = CB.co; void *ctx = CB.coCtx; pthread_mutex_unlock(&g_lock);
        if (p) p(&c, ctx);
        break; }
    case EV_DISCONNECTED: {
        DisconnectedData c; memset(&c, 0, sizeof c);
        c.size = sizeof c; c.pid = e->pid; c.sid = e->sid; scopy(c.address, sizeof c.address, e->host);
        scopy(c.reason, sizeof c.reason, "disconnected by client"); c.port = e->port; c.lastDisconnect = (int)time(NULL); c.exCall = e->exCall;
        pthread_mutex_lock(&g_lock); DisconnectedProc p = CB.di; void *ctx = CB.diCtx; pthread_mutex_unlock(&g_lock);
        if (p) p(&c, ctx);
        break; }
    case EV_REALTIME: {
        pthread_mutex_lock(&g_lock);
        RealtimeExProc px = CB.rtx; void *cx = CB.rtxCtx; RealtimeProc pr = CB.rt; void *cr = CB.rtCtx;
        pthread_mutex_unlock(&g_lock);
        /* one of the two, for the same reason as the replies */
        if (px) px(e->pid, e->sid, e->host, e->port, e->data, e->len, cx);
        else if (pr) pr(e->pid, e->sid, e->data, e->len, cr);
        break; }
    }
}

/* ------------------------------------------------------------------------------------------ */
/* Realtime (caller holds g_lock)                                                              */
/* ------------------------------------------------------------------------------------------ */
static CRecord *store_find(int feed, const char *sym, int create) {
    for (int i = 0; i < g_nstore; i++) if (g_store[i].feed == feed && !strcasecmp(g_store[i].symbol, sym)) return &g_store[i];
    if (!create) return NULL;
    if (g_nstore == g_capstore) { g_capstore = g_capstore ? g_capstore * 2 : 16; g_store = realloc(g_store, g_capstore * sizeof *g_store); }
    CRecord *c = &g_store[g_nstore++]; memset(c, 0, sizeof *c); c->feed = feed; scopy(c->symbol, sizeof c->symbol, sym);
    return c;
}
static void crec_set(CRecord *c, const CField *v) {
    for (int i = 0; i < c->n; i++)
        if (c->f[i].tag == v->tag) { free(c->f[i].s); c->f[i] = *v; c->f[i].s = v->s ? strdup(v->s) : NULL; return; }
    if (c->n == c->cap) { c->cap = c->cap ? c->cap * 2 : 8; c->f = realloc(c->f, c->cap * sizeof *c->f); }
    c->f[c->n] = *v; c->f[c->n].s = v->s ? strdup(v->s) : NULL; c->n++;
}
static void crec_clear(CRecord *c) { for (int i = 0; i < c->n; i++) free(c->f[i].s); free(c->f); memset(c, 0, sizeof *c); }
static void put_cfields(Buf *b, const CRecord *c) {
    for (int i = 0; i < c->n; i++) {
        const CField *f = &c->f[i];
        if (f->kind == 0) put_int(b, f->tag, f->i);
        else if (f->kind == 1) put_bcd(b, f->tag, f->d, 6);
        else put_str(b, f->tag, f->s);
    }
}

/* The last price of an instrument: the last daily close, else the last tick, else the reference price. */
static int last_price(const Instr *x, double *px, int *date) {
    DailyRule *r = find_daily(x->feed, x->ticker);
    if (r) {
        Feed *f = find_feed(x->feed); Bar *bars; int n = gen_daily(r, f ? f->decimals : 2, &bars);
        if (n) { *px = bars[n - 1].c; *date = bars[n - 1].date; free(bars); return 1; }
        free(bars);
    }
    for (int k = 0; k < D->nticks; k++) {
        TickDay *td = &D->ticks[k];
        if (td->feed == x->feed && !strcasecmp(td->ticker, x->ticker) && td->n) { *px = td->price[td->n - 1]; *date = td->date ? td->date : today_ymd(); return 1; }
    }
    if (x->ref > 0) { *px = x->ref; *date = today_ymd(); return 1; }
    return 0;
}

/* The image of one feed+symbol; returns 0 when the servers know nothing of it. */
static int build_image(Buf *b, int feed, const char *sym) {
    int any = 0;
    if (feed == 6) {
        for (int i = 0; i < D->nspools; i++) {
            Spool *s = &D->spools[i];
            if (*sym && atoi(sym) != s->id) continue;
            put_int(b, T_FEED, 6); put_int(b, T_SYMBOL, s->id); put_int(b, T_SOURCE_SEQNU, s->seqnu); put_sep(b, T_SEPARATOR); any = 1;
        }
        return any;
    }
    for (int i = 0; i < D->ninstr; i++) {
        Instr *x = &D->instr[i];
        if (x->feed != feed || (*sym && strcasecmp(x->ticker, sym))) continue;
        put_int(b, T_FEED, feed); put_str(b, T_SYMBOL, x->ticker); put_str(b, T_FULLNAME, x->name);
        double px; int date;
        if (last_price(x, &px, &date)) { put_bcd(b, T_LAST, px, 4); put_int(b, T_DATE, date); }
        CRecord *c = store_find(feed, x->ticker, 0); if (c) put_cfields(b, c);
        put_sep(b, T_SEPARATOR); any = 1;
    }
    for (int i = 0; i < g_nstore; i++) {            /* contributed symbols that are not instruments */
        CRecord *c = &g_store[i];
        if (c->feed != feed || (*sym && strcasecmp(c->symbol, sym)) || find_instr(feed, c->symbol)) continue;
        put_int(b, T_FEED, feed); put_str(b, T_SYMBOL, c->symbol); put_cfields(b, c); put_sep(b, T_SEPARATOR); any = 1;
    }
    return any;
}

static void push_realtime(int pid, int sid, const char *host, int port, Buf *b) {
    Ev *e = ev_new(EV_REALTIME); e->pid = pid; e->sid = sid; scopy(e->host, sizeof e->host, host); e->port = port;
    e->data = b->p; e->len = b->len; b->p = NULL; b->len = b->cap = 0;
    ev_push(e);
}

static int subscribe(int pid, int sid, const char *host, int port, int nu, const int *feeds, char **symbols, int datatype) {
    if (!g_logged || !D) return -1;
    Provider *p = find_prov(pid, sid);
    if (!p) return -1;
    const char *h = host && *host ? host : (p->nhosts ? p->hosts[0] : "");
    int hp = host && *host ? port : (p->nhosts ? p->ports[0] : 0);
    int accepted = 0;
    for (int i = 0; i < nu; i++) {
        int feed = feeds[i]; const char *sym = symbols ? (symbols[i] ? symbols[i] : "") : "";
        if (!prov_serves(p, feed) || !user_has_feed(feed)) { logf_("subscription %d:%s on %d:%d refused", feed, sym, pid, sid); continue; }
        int dup = 0;
        for (int k = 0; k < g_nsubs; k++)
            if (g_subs[k].pid == pid && g_subs[k].sid == sid && g_subs[k].feed == feed && !strcasecmp(g_subs[k].symbol, sym)) dup = 1;
        if (!dup) {
            if (g_nsubs == g_capsubs) { g_capsubs = g_capsubs ? g_capsubs * 2 : 16; g_subs = realloc(g_subs, g_capsubs * sizeof *g_subs); }
            Sub *s = &g_subs[g_nsubs++]; s->pid = pid; s->sid = sid; scopy(s->host, sizeof s->host, h); s->port = hp;
            s->feed = feed; scopy(s->symbol, sizeof s->symbol, sym); s->datatype = datatype;
        }
        Buf b = { 0 };
        if (build_image(&b, feed, sym)) push_realtime(pid, sid, h, hp, &b);
        free(b.p);
        accepted++;
    }
    logf_("subscribe %d entries on %d:%d: %d accepted", nu, pid, sid, accepted);
    return 1;
}

/* ------------------------------------------------------------------------------------------ */
/* Exported functions                                                                          */
/* ------------------------------------------------------------------------------------------ */
static int init_common(const char *host, int port, const char *login, const char *password, const char *logPath) {
    pthread_mutex_lock(&g_lock);
    g_gen++; g_logged = 0; g_user = -1; g_nsubs = 0;
    scopy(g_host, sizeof g_host, host); g_port = port;
    if (g_log) { fclose(g_log); g_log = NULL; }
    if (logPath && *logPath) {
        char dir[1024]; scopy(dir, sizeof dir, logPath);
        for (char *c = dir; *c; c++) if (*c == '\\') *c = '/';
        struct stat sb; char file[1100];
        if (stat(dir, &sb) == 0 && S_ISDIR(sb.st_mode)) snprintf(file, sizeof file, "%s/LantetixDS.log", dir);
        else snprintf(file, sizeof file, "%s", dir);
        g_log = fopen(file, "a");
    }
    ensure_data(1);
    Ev *e = ev_new(EV_LOGIN);
    scopy(e->login, sizeof e->login, login); scopy(e->pwd, sizeof e->pwd, password);
    pthread_mutex_unlock(&g_lock);
    ev_clear();
    ev_push(e);
    return 1;
}

EXPORT int IDSInit(const char *host, int port, const char *login, const char *password, int appNu, int appver) {
    (void)appNu; (void)appver;
    return init_common(host, port, login, password, NULL);
}

EXPORT int IDSInit4(const char *host, int port, const char *login, const char *password, int appNu, int appver,
                    unsigned int flags, int ownerProviderId, const char *logPath) {
    (void)appNu; (void)appver; (void)flags; (void)ownerProviderId;
    return init_common(host, port, login, password, logPath);
}

EXPORT int IDSDone(void) {
    pthread_mutex_lock(&g_lock);
    g_gen++; g_logged = 0; g_user = -1; g_nsubs = 0;
    if (D) for (int i = 0; i < D->nprov; i++) D->prov[i].refs = 0;
    logf_("done");
    pthread_mutex_unlock(&g_lock);
    ev_clear();
    return 1;
}

EXPORT void IDSSetupProxy(int type, const char *host, int port) {
    pthread_mutex_lock(&g_lock);
    g_proxyType = type; scopy(g_proxyHost, sizeof g_proxyHost, host); g_proxyPort = port;
    pthread_mutex_unlock(&g_lock);
}

EXPORT void IDSSetupProxy2(int type, const ProxyParams *p, int defaultProxyID) {
    pthread_mutex_lock(&g_lock);
    g_proxy2Type = type; g_proxy2Default = defaultProxyID;
    memset(&g_proxy2, 0, sizeof g_proxy2);
    if (p) {
        size_t n = p->size > 0 && (size_t)p->size < sizeof g_proxy2 ? (size_t)p->size : sizeof g_proxy2;
        memcpy(&g_proxy2, p, n);
        g_proxy2.userName[sizeof g_proxy2.userName - 1] = 0; g_proxy2.password[sizeof g_proxy2.password - 1] = 0;
        g_proxy2.host[sizeof g_proxy2.host - 1] = 0;
    }
    pthread_mutex_unlock(&g_lock);
}

EXPORT void IDSSetEnumerate(EnumProc p, void *context) { pthread_mutex_lock(&g_lock); CB.en = p; CB.enCtx = context; pthread_mutex_unlock(&g_lock); }
EXPORT void IDSSetError(ErrorProc p, void *context) { pthread_mutex_lock(&g_lock); CB.er = p; CB.erCtx = context; pthread_mutex_unlock(&g_lock); }
EXPORT void IDSSetConnected(ConnectedProc p, void *context) { pthread_mutex_lock(&g_lock); CB.co = p; CB.coCtx = context; pthread_mutex_unlock(&g_lock); }
EXPORT void IDSSetDisconnected(DisconnectedProc p, void *context) { pthread_mutex_lock(&g_lock); CB.di = p; CB.diCtx = context; pthread_mutex_unlock(&g_lock); }
EXPORT void IDSSetReceiveRealtime(RealtimeProc p, void *context) { pthread_mutex_lock(&g_lock); CB.rt = p; CB.rtCtx = context; pthread_mutex_unlock(&g_lock); }
EXPORT void IDSSetReceiveRealtimeEx(RealtimeExProc p, void *context) { pthread_mutex_lock(&g_lock); CB.rtx = p; CB.rtxCtx = context; pthread_mutex_unlock(&g_lock); }
EXPORT void IDSSetReceiveClientServer(ClientServerProc p) { pthread_mutex_lock(&g_lock); CB.cs = p; pthread_mutex_unlock(&g_lock); }
EXPORT void IDSSetReceiveClientServerEx2(ClientServerEx2Proc p, void *context) { pthread_mutex_lock(&g_lock); CB.csx = p; CB.csxCtx = context; pthread_mutex_unlock(&g_lock); }

EXPORT int IDSSubscribeFeeds(int pid, int sid, int nuFeeds, const int *feeds, int datatype) {
    pthread_mutex_lock(&g_lock); int r = subscribe(pid, sid, NULL, 0, nuFeeds, feeds, NULL, datatype); pthread_mutex_unlock(&g_lock); return r;
}
EXPORT int IDSSubscribeFeedsEx(int pid, int sid, const char *host, int port, int nuFeeds, const int *feeds, int datatype) {
    pthread_mutex_lock(&g_lock); int r = subscribe(pid, sid, host, port, nuFeeds, feeds, NULL, datatype); pthread_mutex_unlock(&g_lock); return r;
}
EXPORT int IDSSubscribeSymbols(int pid, int sid, int nu, const int *feeds, char **symbols, int datatype) {
    pthread_mutex_lock(&g_lock); int r = subscribe(pid, sid, NULL, 0, nu, feeds, symbols, datatype); pthread_mutex_unlock(&g_lock); return r;
}
EXPORT int IDSSubscribeSymbolsEx(int pid, int sid, const char *host, int port, int nu, const int *feeds, char **symbols, int datatype) {
    pthread_mutex_lock(&g_lock); int r = subscribe(pid, sid, host, port, nu, feeds, symbols, datatype); pthread_mutex_unlock(&g_lock); return r;
}

static int connect_common(int pid, int sid, const char *host, int port, int ex) {
    pthread_mutex_lock(&g_lock);
    Provider *p = g_logged ? find_prov(pid, sid) : NULL;
    if (!p) { pthread_mutex_unlock(&g_lock); return 0; }
    if (p->refs++ == 0) {
        Ev *e = ev_new(EV_CONNECTED); e->pid = pid; e->sid = sid; e->exCall = ex;
        if (host && *host) { scopy(e->host, sizeof e->host, host); e->port = port; }
        else if (p->nhosts) { scopy(e->host, sizeof e->host, p->hosts[0]); e->port = p->ports[0]; }
        e->first = !p->everConnected; p->everConnected = 1;
        ev_push(e);
    }
    pthread_mutex_unlock(&g_lock);
    return 1;
}
static int disconnect_common(int pid, int sid, const char *host, int port, int ex) {
    pthread_mutex_lock(&g_lock);
    Provider *p = find_prov(pid, sid);
    if (!p || p->refs <= 0) { pthread_mutex_unlock(&g_lock); return 0; }
    if (--p->refs == 0) {
        Ev *e = ev_new(EV_DISCONNECTED); e->pid = pid; e->sid = sid; e->exCall = ex;
        if (host && *host) { scopy(e->host, sizeof e->host, host); e->port = port; }
        else if (p->nhosts) { scopy(e->host, sizeof e->host, p->hosts[0]); e->port = p->ports[0]; }
        ev_push(e);
    }
    pthread_mutex_unlock(&g_lock);
    return 1;
}
EXPORT int IDSConnectProvider(int pid, int sid) { return connect_common(pid, sid, NULL, 0, 0); }
EXPORT int IDSConnectProviderEx(int pid, int sid, const char *host, int port) { return connect_common(pid, sid, host, port, 1); }
EXPORT int IDSDisconnectProvider(int pid, int sid) { return disconnect_common(pid, sid, NULL, 0, 0); }
EXPORT int IDSDisconnectProviderEx(int pid, int sid, const char *host, int port) { return disconnect_common(pid, sid, host, port, 1); }

/* Returns 1 when the request is on its way (what LantetixComms.RequestData counts as success),
   -1 when there is no such provider or no session. The answer comes through the client/server
   callback with userData as given. */
static int send_common(int pid, int sid, const char *host, int port, int request, int userData, const void *data, int len) {
    pthread_mutex_lock(&g_lock);
    if (!g_logged || !find_prov(pid, sid)) { pthread_mutex_unlock(&g_lock); return -1; }
    Ev *e = ev_new(EV_REQUEST); e->pid = pid; e->sid = sid; e->request = request; e->userData = userData;
    if (host) { scopy(e->host, sizeof e->host, host); e->port = port; }
    if (len > 0 && data) { e->data = malloc(len); memcpy(e->data, data, len); e->len = len; }
    logf_("request %d to %d:%d, %d bytes, userData %d", request, pid, sid, len, userData);
    pthread_mutex_unlock(&g_lock);
    ev_push(e);
    return 1;
}
EXPORT int IDSSendRequest(int pid, int sid, int request, int userData, const void *data, int dataLen) {
    return send_common(pid, sid, NULL, 0, request, userData, data, dataLen);
}
EXPORT int IDSSendRequestEx(int pid, int sid, const char *host, int port, int request, int userData, const void *data, int dataLen) {
    return send_common(pid, sid, host, port, request, userData, data, dataLen);
}

/* -- contribution (bool results are 4-byte Win32 BOOLs: nonzero is true) -------------------- */
EXPORT int IDSContributionStart(const char *login, const char *password, int sharedMode) {
    (void)sharedMode;
    pthread_mutex_lock(&g_lock);
    ensure_data(0);
    int u = authenticate(login, password);
    int ok = u >= 0 && D->users[u].contrib;
    g_contribUser = ok ? u : -1; g_copen = 0;
    logf_("contribution start for '%s': %s", login ? login : "", ok ? "accepted" : "refused");
    pthread_mutex_unlock(&g_lock);
    return ok;
}
EXPORT int IDSContributionStop(void) {
    pthread_mutex_lock(&g_lock);
    int was = g_contribUser >= 0;
    g_contribUser = -1; g_copen = 0; crec_clear(&g_pending);
    pthread_mutex_unlock(&g_lock);
    return was;
}
EXPORT int IDSContributeOpen(int feed, const char *symbol) {
    pthread_mutex_lock(&g_lock);
    int ok = 0;
    if (g_contribUser >= 0 && D && symbol && *symbol) {
        Feed *f = find_feed(feed);
        ok = f && f->contrib && list_has(&D->users[g_contribUser].feeds, feed);
    }
    crec_clear(&g_pending);
    g_copen = ok; g_copenFeed = feed; scopy(g_copenSym, sizeof g_copenSym, symbol);
    pthread_mutex_unlock(&g_lock);
    return ok;
}
static int contribute_set(CField *v) {
    pthread_mutex_lock(&g_lock);
    int ok = g_copen && g_contribUser >= 0;
    if (ok) crec_set(&g_pending, v);
    pthread_mutex_unlock(&g_lock);
    return ok;
}
EXPORT int IDSContributeSetInt(int tag, long long data) { CField v = { tag, 0, data, 0, NULL }; return contribute_set(&v); }
EXPORT int IDSContributeSetDouble(int tag, double data) { CField v = { tag, 1, 0, data, NULL }; return contribute_set(&v); }
EXPORT int IDSContributeSetString(int tag, const char *data) { CField v = { tag, 2, 0, 0, (char *)(data ? data : "") }; return contribute_set(&v); }
EXPORT int IDSContributeFlush(void) {
    pthread_mutex_lock(&g_lock);
    int ok = g_copen && g_contribUser >= 0;
    if (ok) {
        CRecord *c = store_find(g_copenFeed, g_copenSym, 1);
        for (int i = 0; i < g_pending.n; i++) crec_set(c, &g_pending.f[i]);
        /* the update reaches the subscribers of the symbol or of its whole feed */
        for (int k = 0; k < g_nsubs && g_logged; k++) {
            Sub *s = &g_subs[k];
            if (s->feed != g_copenFeed || (*s->symbol && strcasecmp(s->symbol, g_copenSym))) continue;
            Buf b = { 0 };
            put_int(&b, T_FEED, g_copenFeed); put_str(&b, T_SYMBOL, g_copenSym); put_cfields(&b, &g_pending); put_sep(&b, T_SEPARATOR);
            push_realtime(s->pid, s->sid, s->host, s->port, &b);
        }
        logf_("contribution %d:%s, %d fields", g_copenFeed, g_copenSym, g_pending.n);
        crec_clear(&g_pending);
    }
    pthread_mutex_unlock(&g_lock);
    return ok;
}
