/* Stand-in for the DDEML client calls of Windows' user32.dll, for Mono on Linux. A conversation is
 * a loopback TCP connection to a stand-in server (stubs/client) whose port stands in the file
 * $DDE_STUB_DIR/<service name> (default /tmp/dde-stubs). One request line, one answer line; fields
 * split by a tab; a backslash escapes tab, newline and backslash in a field. */
#include <stdio.h>
#include <stdlib.h>
#include <string.h>
#include <unistd.h>
#include <netinet/in.h>
#include <arpa/inet.h>
#include <sys/socket.h>
#include <sys/time.h>

#define MAX_HANDLES 1024
#define XTYP_POKE 16528
#define XTYP_REQUEST 8368
#define DMLERR_DATAACKTIMEOUT 0x4002
#define DMLERR_INVALIDPARAMETER 0x4006
#define DMLERR_NOTPROCESSED 0x4009
#define DMLERR_NO_CONV_ESTABLISHED 0x400a
#define DMLERR_POKEACKTIMEOUT 0x400b

static int inst_used[MAX_HANDLES], inst_error[MAX_HANDLES];
static char *strings[MAX_HANDLES];
static int conv_fd[MAX_HANDLES], conv_inst[MAX_HANDLES];
static char *data_bytes[MAX_HANDLES];
static int data_len[MAX_HANDLES];

static int valid_inst(int id) { return id > 0 && id < MAX_HANDLES && inst_used[id]; }
static int valid_conv(int h) { return h > 0 && h < MAX_HANDLES && conv_fd[h] > 0; }
static const char *string_of(int h) { return h > 0 && h < MAX_HANDLES ? strings[h] : NULL; }

static int fail(int inst, int err) {
    if (valid_inst(inst)) inst_error[inst] = err;
    return 0;
}

/* Appends the field to buf, escaped; returns the new length. */
static size_t put_field(char *buf, size_t n, const char *field, size_t len) {
    for (size_t i = 0; i < len; i++) {
        char c = field[i];
        if (c == '\t' || c == '\n' || c == '\\') {
            buf[n++] = '\\';
            c = c == '\t' ? 't' : c == '\n' ? 'n' : '\\';
        }
        buf[n++] = c;
    }
    return n;
}

/* Sends "<verb>\t<a>[\t<b>]\n" and reads one answer line into *answer (malloc'd). */
static int ask(int fd, const char *verb, const char *a, const char *b, size_t blen, char **answer) {
    size_t alen = strlen(a);
    char *line = malloc(strlen(verb) + 2 * (alen + blen) + 4);
    size_t n = put_field(line, 0, verb, strlen(verb));
    line[n++] = '\t';
    n = put_field(line, n, a, alen);
    if (b) { line[n++] = '\t'; n = put_field(line, n, b, blen); }
    line[n++] = '\n';
    ssize_t sent = send(fd, line, n, MSG_NOSIGNAL);
    free(line);
    if (sent != (ssize_t)n) return 0;
    size_t cap = 256, len = 0;
    char *in = malloc(cap), c;
    while (recv(fd, &c, 1, 0) == 1) {
        if (c == '\n') { in[len] = 0; *answer = in; return 1; }
        if (len + 1 >= cap) in = realloc(in, cap *= 2);
        in[len++] = c;
    }
    free(in);
    return 0;
}

/* "OK[\t<data>]": unescapes the data in place and returns its length, or -1 for any other answer. */
static int ok_data(char *answer, char **data) {
    if (strncmp(answer, "OK", 2) != 0 || (answer[2] != 0 && answer[2] != '\t')) return -1;
    char *src = answer[2] ? answer + 3 : answer + 2, *dst = src;
    *data = src;
    for (; *src; src++) {
        if (*src == '\\' && src[1]) {
            src++;
            *dst++ = *src == 't' ? '\t' : *src == 'n' ? '\n' : *src;
        } else *dst++ = *src;
    }
    return (int)(dst - *data);
}

int DdeInitializeA(int *pidInst, void *pfnCallback, int afCmd, int ulRes) {
    (void)pfnCallback; (void)afCmd; (void)ulRes;
    for (int id = 1; id < MAX_HANDLES; id++)
        if (!inst_used[id]) { inst_used[id] = 1; inst_error[id] = 0; *pidInst = id; return 0; }
    return DMLERR_INVALIDPARAMETER;
}

int DdeUninitialize(int idInst) {
    if (!valid_inst(idInst)) return 0;
    for (int h = 1; h < MAX_HANDLES; h++)
        if (conv_fd[h] > 0 && conv_inst[h] == idInst) { close(conv_fd[h]); conv_fd[h] = 0; }
    inst_used[idInst] = 0;
    return 1;
}

int DdeCreateStringHandleA(int idInst, const char *psz, int iCodePage) {
    (void)iCodePage;
    if (!valid_inst(idInst) || !psz) return fail(idInst, DMLERR_INVALIDPARAMETER);
    for (int h = 1; h < MAX_HANDLES; h++)
        if (!strings[h]) { strings[h] = strdup(psz); return h; }
    return fail(idInst, DMLERR_INVALIDPARAMETER);
}

int DdeFreeStringHandle(int idInst, int hsz) {
    (void)idInst;
    if (!string_of(hsz)) return 0;
    free(strings[hsz]);
    strings[hsz] = NULL;
    return 1;
}

int DdeConnect(int idInst, int hszService, int hszTopic, void *pCC) {
    (void)pCC;
    const char *service = string_of(hszService), *topic = string_of(hszTopic);
    if (!valid_inst(idInst) || !service || !topic) return fail(idInst, DMLERR_INVALIDPARAMETER);
    const char *dir = getenv("DDE_STUB_DIR");
    char path[4096];
    snprintf(path, sizeof path, "%s/%s", dir && *dir ? dir : "/tmp/dde-stubs", service);
    FILE *f = fopen(path, "r");
    int port = 0;
    if (f) { if (fscanf(f, "%d", &port) != 1) port = 0; fclose(f); }
    if (port <= 0) return fail(idInst, DMLERR_NO_CONV_ESTABLISHED);
    int fd = socket(AF_INET, SOCK_STREAM, 0);
    struct sockaddr_in addr = { .sin_family = AF_INET, .sin_port = htons(port) };
    addr.sin_addr.s_addr = htonl(INADDR_LOOPBACK);
    char *answer = NULL, *data;
    if (fd < 0 || connect(fd, (struct sockaddr *)&addr, sizeof addr) != 0
        || !ask(fd, "CONNECT", topic, NULL, 0, &answer) || ok_data(answer, &data) < 0) {
        free(answer);
        if (fd >= 0) close(fd);
        return fail(idInst, DMLERR_NO_CONV_ESTABLISHED);
    }
    free(answer);
    for (int h = 1; h < MAX_HANDLES; h++)
        if (conv_fd[h] <= 0) { conv_fd[h] = fd; conv_inst[h] = idInst; return h; }
    close(fd);
    return fail(idInst, DMLERR_NO_CONV_ESTABLISHED);
}

/* XTYP_POKE sends pData as the item's data and returns 1; XTYP_REQUEST returns a data handle whose
 * CF_TEXT data ends with its terminating null, as a server's text reply does. */
int DdeClientTransaction(const char *pData, int cbData, int hConv, int hszItem, int wFmt, int wType,
                         int dwTimeout, int *pdwResult) {
    (void)wFmt; (void)pdwResult;
    const char *item = string_of(hszItem);
    if (!valid_conv(hConv) || !item) return 0;
    int inst = conv_inst[hConv], fd = conv_fd[hConv];
    int timeout_error = wType == XTYP_POKE ? DMLERR_POKEACKTIMEOUT : DMLERR_DATAACKTIMEOUT;
    if (wType != XTYP_POKE && wType != XTYP_REQUEST) return fail(inst, DMLERR_INVALIDPARAMETER);
    struct timeval tv = { .tv_sec = dwTimeout / 1000, .tv_usec = (dwTimeout % 1000) * 1000 };
    setsockopt(fd, SOL_SOCKET, SO_RCVTIMEO, &tv, sizeof tv);
    char *answer = NULL, *data;
    int ok = wType == XTYP_POKE ? ask(fd, "POKE", item, pData ? pData : "", pData ? (size_t)cbData : 0, &answer)
                                : ask(fd, "REQUEST", item, NULL, 0, &answer);
    if (!ok) return fail(inst, timeout_error);
    int len = ok_data(answer, &data);
    if (len < 0) { free(answer); return fail(inst, DMLERR_NOTPROCESSED); }
    if (wType == XTYP_POKE) { free(answer); return 1; }
    for (int h = 1; h < MAX_HANDLES; h++)
        if (!data_bytes[h]) {
            data_bytes[h] = malloc(len + 1);
            memcpy(data_bytes[h], data, len);
            data_bytes[h][len] = 0;
            data_len[h] = len + 1;
            free(answer);
            return h;
        }
    free(answer);
    return fail(inst, DMLERR_NOTPROCESSED);
}

/* With no buffer, the size of the data; else copies up to cbMax bytes from cbOff. */
int DdeGetData(int hData, char *pDst, int cbMax, int cbOff) {
    if (hData <= 0 || hData >= MAX_HANDLES || !data_bytes[hData] || cbOff < 0 || cbOff > data_len[hData]) return 0;
    int n = data_len[hData] - cbOff;
    if (!pDst) return n;
    if (n > cbMax) n = cbMax;
    memcpy(pDst, data_bytes[hData] + cbOff, n);
    return n;
}

int DdeFreeDataHandle(int hData) {
    if (hData <= 0 || hData >= MAX_HANDLES || !data_bytes[hData]) return 0;
    free(data_bytes[hData]);
    data_bytes[hData] = NULL;
    return 1;
}

/* The instance's last error, which is then cleared; an unknown instance answers
 * DMLERR_INVALIDPARAMETER, as Windows does. */
int DdeGetLastError(int idInst) {
    if (!valid_inst(idInst)) return DMLERR_INVALIDPARAMETER;
    int err = inst_error[idInst];
    inst_error[idInst] = 0;
    return err;
}
