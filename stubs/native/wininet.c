/* Stand-in for the FTP functions of Windows' wininet.dll, handing the FTP work to libcurl.
 * A session (InternetConnect) logs in at once and keeps its own current directory; each call
 * then runs one libcurl request on the session's handle, which keeps the connection open.
 * Listings use MLSD. Local file names are Windows paths: "\" is read as "/".
 * The A forms, which Ftp.vb calls here, take UTF-8 strings; a failed call leaves its Win32 error
 * code in errno, where Mono's SetLastError reads it. Each call writes one line to standard error. */
#include <curl/curl.h>
#include <errno.h>
#include <fnmatch.h>
#include <stdint.h>
#include <stdio.h>
#include <stdlib.h>
#include <string.h>
#include <time.h>

#define ERROR_FILE_NOT_FOUND 2
#define ERROR_INVALID_HANDLE 6
#define ERROR_NO_MORE_FILES 18
#define ERROR_FILE_EXISTS 80
#define ERROR_INSUFFICIENT_BUFFER 122
#define ERROR_INTERNET_TIMEOUT 12002
#define ERROR_INTERNET_EXTENDED_ERROR 12003
#define ERROR_INTERNET_NAME_NOT_RESOLVED 12007
#define ERROR_INTERNET_LOGIN_FAILURE 12015
#define ERROR_INTERNET_CANNOT_CONNECT 12029
#define INTERNET_FLAG_PASSIVE 0x08000000
#define FTP_TRANSFER_TYPE_ASCII 1
#define MAGIC 0x46545048

enum { H_INET = 1, H_SESSION, H_FIND };

typedef struct { char *name; int dir; long long size; long long mtime; } Entry;

typedef struct {
    int magic, kind;
    /* session */
    CURL *curl;
    char base[600], user[256], pwd[256], cwd[1024];
    int passive;
    /* find */
    Entry *entries;
    int count, next;
} Handle;

static Handle *handle_of(void *h, int kind)
{
    Handle *p = h;
    return (p && p->magic == MAGIC && p->kind == kind) ? p : NULL;
}

static int win_error(CURLcode rc)
{
    switch (rc) {
    case CURLE_OK: return 0;
    case CURLE_COULDNT_RESOLVE_HOST: return ERROR_INTERNET_NAME_NOT_RESOLVED;
    case CURLE_COULDNT_CONNECT: return ERROR_INTERNET_CANNOT_CONNECT;
    case CURLE_OPERATION_TIMEDOUT: return ERROR_INTERNET_TIMEOUT;
    case CURLE_LOGIN_DENIED: return ERROR_INTERNET_LOGIN_FAILURE;
    default: return ERROR_INTERNET_EXTENDED_ERROR;
    }
}

/* --- strings ------------------------------------------------------------------------------ */

static const char *shown(const char *s) { return s ? s : "(null)"; }

static void local_path(const char *in, char *out, size_t size)
{
    snprintf(out, size, "%s", in ? in : "");
    for (char *p = out; *p; p++)
        if (*p == '\\') *p = '/';
}

/* --- remote paths and requests ------------------------------------------------------------ */

/* Resolves path against the session's current directory into an absolute "/a/b" form. */
static void resolve(Handle *s, const char *path, char *out, size_t size)
{
    char tmp[2048];
    if (!path) path = "";
    if (path[0] == '/') snprintf(tmp, sizeof tmp, "%s", path);
    else snprintf(tmp, sizeof tmp, "%s/%s", s->cwd, path);
    size_t n = 0;
    out[0] = 0;
    for (char *seg = strtok(tmp, "/"); seg; seg = strtok(NULL, "/")) {
        if (!strcmp(seg, ".")) continue;
        if (!strcmp(seg, "..")) {
            char *cut = strrchr(out, '/');
            n = cut ? (size_t)(cut - out) : 0;
            out[n] = 0;
            continue;
        }
        n += snprintf(out + n, size - n, "/%s", seg);
        if (n >= size) n = size - 1;
    }
    if (!out[0]) snprintf(out, size, "/");
}

/* The URL of an absolute path; "%2F" makes libcurl start from the server's root. */
static void url_of(Handle *s, const char *abs, int dir, char *out, size_t size)
{
    size_t n = snprintf(out, size, "%s/%%2F", s->base);
    char tmp[2048];
    snprintf(tmp, sizeof tmp, "%s", abs);
    int first = 1;
    for (char *seg = strtok(tmp, "/"); seg && n < size; seg = strtok(NULL, "/")) {
        char *e = curl_easy_escape(s->curl, seg, 0);
        n += snprintf(out + n, size - n, "%s%s", first ? "" : "/", e);
        curl_free(e);
        first = 0;
    }
    if (dir && n < size) snprintf(out + n, size - n, "/");
}

static void prepare(Handle *s, const char *url)
{
    curl_easy_reset(s->curl);
    curl_easy_setopt(s->curl, CURLOPT_URL, url);
    curl_easy_setopt(s->curl, CURLOPT_USERNAME, s->user);
    curl_easy_setopt(s->curl, CURLOPT_PASSWORD, s->pwd);
    curl_easy_setopt(s->curl, CURLOPT_NOSIGNAL, 1L);
    curl_easy_setopt(s->curl, CURLOPT_CONNECTTIMEOUT, 15L);
    if (!s->passive) curl_easy_setopt(s->curl, CURLOPT_FTPPORT, "-");
}

/* An ASCII transfer runs in TYPE A, set just before it, so that the server converts its line
 * ends to CRLF and back while libcurl keeps the bytes as they are, as a Windows client does. */
static struct curl_slist *ascii_type(Handle *s, int flags)
{
    if ((flags & 3) != FTP_TRANSFER_TYPE_ASCII) return NULL;
    struct curl_slist *q = curl_slist_append(NULL, "TYPE A");
    curl_easy_setopt(s->curl, CURLOPT_PREQUOTE, q);
    return q;
}

/* Sends one FTP command (MKD, RMD, DELE) on the session. */
static CURLcode command(Handle *s, const char *verb, const char *path)
{
    char abs[1024], url[1200], cmd[1100];
    resolve(s, path, abs, sizeof abs);
    url_of(s, "/", 1, url, sizeof url);
    snprintf(cmd, sizeof cmd, "%s %s", verb, abs);
    struct curl_slist *q = curl_slist_append(NULL, cmd);
    prepare(s, url);
    curl_easy_setopt(s->curl, CURLOPT_NOBODY, 1L);
    curl_easy_setopt(s->curl, CURLOPT_QUOTE, q);
    CURLcode rc = curl_easy_perform(s->curl);
    curl_slist_free_all(q);
    return rc;
}

/* --- InternetOpen, InternetConnect, InternetCloseHandle ----------------------------------- */

void *InternetOpenA(const char *agent, int access, const char *proxy, const char *bypass, int flags)
{
    static int init;
    if (!init) init = curl_global_init(CURL_GLOBAL_DEFAULT) == CURLE_OK;
    Handle *h = calloc(1, sizeof *h);
    h->magic = MAGIC;
    h->kind = H_INET;
    fprintf(stderr, "wininet: InternetOpen(\"%s\") = %p\n", shown(agent), (void *)h);
    return h;
}

void *InternetConnectA(void *inet, const char *server, int port, const char *user, const char *pwd,
                       int service, int flags, int *context)
{
    Handle *s = NULL;
    int err = ERROR_INVALID_HANDLE;
    CURLcode rc = CURLE_OK;
    if (handle_of(inet, H_INET) && server) {
        s = calloc(1, sizeof *s);
        s->magic = MAGIC;
        s->kind = H_SESSION;
        s->curl = curl_easy_init();
        snprintf(s->base, sizeof s->base, "ftp://%s:%d", server, port ? port : 21);
        snprintf(s->user, sizeof s->user, "%s", user && *user ? user : "anonymous");
        snprintf(s->pwd, sizeof s->pwd, "%s", pwd ? pwd : "");
        s->passive = (flags & INTERNET_FLAG_PASSIVE) != 0;
        char url[700];
        snprintf(url, sizeof url, "%s/", s->base);
        prepare(s, url);
        curl_easy_setopt(s->curl, CURLOPT_NOBODY, 1L);
        rc = curl_easy_perform(s->curl);
        char *entry = NULL;
        if (rc == CURLE_OK) curl_easy_getinfo(s->curl, CURLINFO_FTP_ENTRY_PATH, &entry);
        snprintf(s->cwd, sizeof s->cwd, "%s", entry && *entry ? entry : "/");
        err = win_error(rc);
        if (rc != CURLE_OK) {
            curl_easy_cleanup(s->curl);
            s->magic = 0;
            free(s);
            s = NULL;
        }
    }
    fprintf(stderr, "wininet: InternetConnect(\"%s\", %d, \"%s\", %s) = %p%s%s\n", shown(server), port,
            shown(user), (flags & INTERNET_FLAG_PASSIVE) ? "passive" : "active", (void *)s,
            rc ? " " : "", rc ? curl_easy_strerror(rc) : "");
    if (!s) errno = err;
    return s;
}

int InternetCloseHandle(void *h)
{
    Handle *p = h;
    int ok = p && p->magic == MAGIC;
    fprintf(stderr, "wininet: InternetCloseHandle(%p) = %d\n", h, ok);
    if (!ok) { errno = ERROR_INVALID_HANDLE; return 0; }
    if (p->curl) curl_easy_cleanup(p->curl);
    for (int i = 0; i < p->count; i++) free(p->entries[i].name);
    free(p->entries);
    p->magic = 0;
    free(p);
    return 1;
}

/* --- current directory ------------------------------------------------------------------- */

int FtpSetCurrentDirectoryA(void *h, const char *dir)
{
    Handle *s = handle_of(h, H_SESSION);
    CURLcode rc = CURLE_OK;
    char abs[1024] = "";
    if (s && dir) {
        char url[1200];
        resolve(s, dir, abs, sizeof abs);
        url_of(s, abs, 1, url, sizeof url);
        prepare(s, url);
        curl_easy_setopt(s->curl, CURLOPT_NOBODY, 1L);
        rc = curl_easy_perform(s->curl);
        if (rc == CURLE_OK) snprintf(s->cwd, sizeof s->cwd, "%s", abs);
    }
    int ok = s && dir && rc == CURLE_OK;
    fprintf(stderr, "wininet: FtpSetCurrentDirectory(\"%s\") = %d%s%s\n", shown(dir), ok, rc ? " " : "",
            rc ? curl_easy_strerror(rc) : "");
    if (!ok) errno = s ? win_error(rc) : ERROR_INVALID_HANDLE;
    return ok;
}

int FtpGetCurrentDirectoryA(void *h, char *buf, int *len)
{
    Handle *s = handle_of(h, H_SESSION);
    int ok = 0, err = ERROR_INVALID_HANDLE;
    if (s && buf && len) {
        size_t need = strlen(s->cwd) + 1;
        if ((size_t)*len < need) err = ERROR_INSUFFICIENT_BUFFER;
        else {
            memcpy(buf, s->cwd, need);
            ok = 1;
        }
        *len = ok ? (int)need - 1 : (int)need;
    }
    fprintf(stderr, "wininet: FtpGetCurrentDirectoryA() = %d \"%s\"\n", ok, s ? s->cwd : "");
    if (!ok) errno = err;
    return ok;
}

/* --- find first / next --------------------------------------------------------------------- */

typedef struct { char *data; size_t len; } Buffer;

static size_t collect(char *p, size_t size, size_t n, void *userp)
{
    Buffer *b = userp;
    b->data = realloc(b->data, b->len + size * n + 1);
    memcpy(b->data + b->len, p, size * n);
    b->len += size * n;
    b->data[b->len] = 0;
    return size * n;
}

/* Reads one MLSD line "fact=value;fact=value; name" into e; returns 0 for "." and "..". */
static int parse_mlsd(char *line, const char *pattern, Entry *e)
{
    char *name = strchr(line, ' ');
    if (!name) return 0;
    *name++ = 0;
    if (fnmatch(pattern, name, 0) != 0) return 0;
    memset(e, 0, sizeof *e);
    for (char *f = strtok(line, ";"); f; f = strtok(NULL, ";")) {
        if (!strncasecmp(f, "type=", 5)) {
            if (!strcasecmp(f + 5, "cdir") || !strcasecmp(f + 5, "pdir")) return 0;
            e->dir = !strcasecmp(f + 5, "dir");
        } else if (!strncasecmp(f, "size=", 5)) e->size = atoll(f + 5);
        else if (!strncasecmp(f, "modify=", 7)) {
            struct tm t = {0};
            if (sscanf(f + 7, "%4d%2d%2d%2d%2d%2d", &t.tm_year, &t.tm_mon, &t.tm_mday, &t.tm_hour, &t.tm_min, &t.tm_sec) == 6) {
                t.tm_year -= 1900;
                t.tm_mon -= 1;
                e->mtime = (long long)timegm(&t);
            }
        }
    }
    e->name = strdup(name);
    return 1;
}

/* Fills a WIN32_FIND_DATA in the A layout (name at 44, 260 bytes). */
static void fill(unsigned char *d, Entry *e)
{
    uint32_t attr = e->dir ? 0x10 : 0x80;
    uint64_t ft = e->mtime ? ((uint64_t)e->mtime + 11644473600ULL) * 10000000ULL : 0;
    uint32_t hi = (uint32_t)(e->size >> 32), lo = (uint32_t)e->size;
    memset(d, 0, 318);
    memcpy(d, &attr, 4);
    for (int i = 0; i < 3; i++) memcpy(d + 4 + 8 * i, &ft, 8);
    memcpy(d + 28, &hi, 4);
    memcpy(d + 32, &lo, 4);
    snprintf((char *)d + 44, 260, "%s", e->name);
}

void *FtpFindFirstFileA(void *h, const char *search, void *data, int flags, int *context)
{
    Handle *s = handle_of(h, H_SESSION), *f = NULL;
    int err = ERROR_INVALID_HANDLE;
    CURLcode rc = CURLE_OK;
    if (s && search && data) {
        char abs[1024], url[1200], dir[1024];
        resolve(s, search, abs, sizeof abs);
        char *cut = strrchr(abs, '/');
        const char *pattern = cut[1] ? cut + 1 : "*";
        snprintf(dir, sizeof dir, "%.*s", (int)(cut - abs), abs);
        url_of(s, dir[0] ? dir : "/", 1, url, sizeof url);
        Buffer b = {calloc(1, 1), 0};
        prepare(s, url);
        curl_easy_setopt(s->curl, CURLOPT_CUSTOMREQUEST, "MLSD");
        curl_easy_setopt(s->curl, CURLOPT_WRITEFUNCTION, collect);
        curl_easy_setopt(s->curl, CURLOPT_WRITEDATA, &b);
        rc = curl_easy_perform(s->curl);
        err = win_error(rc);
        if (rc == CURLE_OK) {
            f = calloc(1, sizeof *f);
            f->magic = MAGIC;
            f->kind = H_FIND;
            char *save = NULL;
            for (char *line = strtok_r(b.data, "\r\n", &save); line; line = strtok_r(NULL, "\r\n", &save)) {
                f->entries = realloc(f->entries, (f->count + 1) * sizeof(Entry));
                f->count += parse_mlsd(line, pattern, &f->entries[f->count]);
            }
            if (f->count) fill(data, &f->entries[f->next++]);
            else { free(f->entries); f->magic = 0; free(f); f = NULL; err = ERROR_NO_MORE_FILES; }
        }
        free(b.data);
    }
    fprintf(stderr, "wininet: FtpFindFirstFileA(\"%s\") = %p %d found%s%s\n", shown(search),
            (void *)f, f ? f->count : 0, rc ? " " : "", rc ? curl_easy_strerror(rc) : "");
    if (!f) errno = err;
    return f;
}

int InternetFindNextFileA(void *h, void *data)
{
    Handle *f = handle_of(h, H_FIND);
    int ok = f && data && f->next < f->count;
    if (ok) fill(data, &f->entries[f->next++]);
    fprintf(stderr, "wininet: InternetFindNextFileA(%p) = %d%s%s\n", h, ok,
            ok ? " " : "", ok ? f->entries[f->next - 1].name : "");
    if (!ok) errno = f ? ERROR_NO_MORE_FILES : ERROR_INVALID_HANDLE;
    return ok;
}

/* --- get and put ------------------------------------------------------------------------- */

int FtpGetFileA(void *h, const char *remote, const char *local, int fail_if_exists, int attrs, int flags, int *context)
{
    Handle *s = handle_of(h, H_SESSION);
    int err = ERROR_INVALID_HANDLE, ok = 0;
    CURLcode rc = CURLE_OK;
    char path[1024];
    local_path(local, path, sizeof path);
    FILE *out;
    if (!s || !remote || !local) ;
    else if (fail_if_exists && (out = fopen(path, "rb"))) { fclose(out); err = ERROR_FILE_EXISTS; }
    else {
        char abs[1024], url[1200];
        resolve(s, remote, abs, sizeof abs);
        url_of(s, abs, 0, url, sizeof url);
        FILE *tmp = tmpfile();
        prepare(s, url);
        struct curl_slist *type = ascii_type(s, flags);
        curl_easy_setopt(s->curl, CURLOPT_IGNORE_CONTENT_LENGTH, 1L); /* no SIZE, which TYPE A may refuse */
        curl_easy_setopt(s->curl, CURLOPT_WRITEDATA, tmp);
        rc = curl_easy_perform(s->curl);
        curl_slist_free_all(type);
        err = win_error(rc);
        /* The local file is written only once the whole file has arrived. */
        if (rc == CURLE_OK) {
            if ((out = fopen(path, "wb"))) {
                char chunk[8192];
                size_t n;
                rewind(tmp);
                while ((n = fread(chunk, 1, sizeof chunk, tmp)) > 0) fwrite(chunk, 1, n, out);
                ok = fclose(out) == 0;
            }
            if (!ok) err = ERROR_FILE_NOT_FOUND;
        }
        fclose(tmp);
    }
    fprintf(stderr, "wininet: FtpGetFile(\"%s\", \"%s\") = %d%s%s\n", shown(remote), shown(local), ok,
            rc ? " " : "", rc ? curl_easy_strerror(rc) : "");
    if (!ok) errno = err;
    return ok;
}

int FtpPutFileA(void *h, const char *local, const char *remote, int flags, int *context)
{
    Handle *s = handle_of(h, H_SESSION);
    int err = ERROR_INVALID_HANDLE, ok = 0;
    CURLcode rc = CURLE_OK;
    char path[1024];
    local_path(local, path, sizeof path);
    FILE *in = NULL;
    if (!s || !remote || !local) ;
    else if (!(in = fopen(path, "rb"))) err = ERROR_FILE_NOT_FOUND;
    else {
        char abs[1024], url[1200];
        resolve(s, remote, abs, sizeof abs);
        url_of(s, abs, 0, url, sizeof url);
        fseek(in, 0, SEEK_END);
        long size = ftell(in);
        rewind(in);
        prepare(s, url);
        curl_easy_setopt(s->curl, CURLOPT_UPLOAD, 1L);
        curl_easy_setopt(s->curl, CURLOPT_READDATA, in);
        curl_easy_setopt(s->curl, CURLOPT_INFILESIZE_LARGE, (curl_off_t)size);
        struct curl_slist *type = ascii_type(s, flags);
        rc = curl_easy_perform(s->curl);
        curl_slist_free_all(type);
        err = win_error(rc);
        ok = rc == CURLE_OK;
        fclose(in);
    }
    fprintf(stderr, "wininet: FtpPutFile(\"%s\", \"%s\") = %d%s%s\n", shown(local), shown(remote), ok,
            rc ? " " : "", rc ? curl_easy_strerror(rc) : "");
    if (!ok) errno = err;
    return ok;
}

/* --- delete, create and remove directory ------------------------------------------------- */

static int run_command(const char *name, const char *verb, void *h, const char *path)
{
    Handle *s = handle_of(h, H_SESSION);
    CURLcode rc = (s && path) ? command(s, verb, path) : CURLE_OK;
    int ok = s && path && rc == CURLE_OK;
    fprintf(stderr, "wininet: %s(\"%s\") = %d%s%s\n", name, shown(path), ok, rc ? " " : "",
            rc ? curl_easy_strerror(rc) : "");
    if (!ok) errno = s ? win_error(rc) : ERROR_INVALID_HANDLE;
    return ok;
}

int FtpDeleteFileA(void *h, const char *name) { return run_command("FtpDeleteFileA", "DELE", h, name); }
int FtpCreateDirectoryA(void *h, const char *dir) { return run_command("FtpCreateDirectoryA", "MKD", h, dir); }
int FtpRemoveDirectoryA(void *h, const char *dir) { return run_command("FtpRemoveDirectoryA", "RMD", h, dir); }
