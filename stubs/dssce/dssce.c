/*
 * dssce.c - a plain stand-in for the native dssce library (the desktop side of 001_Dallerex)
 * and for the handheld device it talks to.
 *
 * The device is a folder on this machine: the environment variable DSSCE_DEVICE_DIR, read
 * whenever a pipe opens or a device path is mapped, default $HOME/dssce-device. Device paths
 * such as \My Documents\BQCEDB9.sdf map into it (backslashes become '/', case as given); its
 * databases are SQLite files (dssce_db.c). Every transport (RAPI, local, socket, serial)
 * reaches that same folder. The "device" answers each request at once, so replies are queued
 * before the call returns.
 *
 * This file: licence objects (no key is ever valid), pipes with their command and error
 * queues, device name, versions, OS version, flash list, device files, the device monitor
 * and the sync client GUID.
 */
#define _GNU_SOURCE
#include <stdio.h>
#include <stdlib.h>
#include <string.h>
#include <pthread.h>
#include <unistd.h>
#include <fnmatch.h>
#include <dirent.h>
#include <errno.h>
#include <fcntl.h>
#include <netdb.h>
#include <arpa/inet.h>
#include <sys/stat.h>
#include <sys/statvfs.h>
#include <sys/utsname.h>
#include "dssce.h"

#define BOOL int
#define E_ABORT   ((int)0x80004004)
#define E_FAIL    ((int)0x80004005)

enum PipeStatus { Success = 0, MissingDLL, WrongDLLVersion, OutOfMemory, AlreadyConnected,
	InstallFailed, InvalidLicense, InvalidPointer, RapiInitFailed, RapiInvokeFailed, RapiTimeout,
	StartFailed, TcpIpInitializeFail, TcpIpConnectFail, TcpIpGetHostFail };

enum DeviceMonitorMsg { DmNone = 0, DmIPAddress = 1, DmTerminated, DmActive, DmInactive,
	DmAnswered, DmListen, DmDisconnection, DmError };

#define VERSION_MAJOR 3
#define VERSION_MINOR 5
#define VERSION_BUILD 1

/* ------------------------------------------------------------------ lock and handle registry */

static pthread_mutex_t g_lock;
static pthread_once_t g_once = PTHREAD_ONCE_INIT;

static void init_lock(void)
{
	pthread_mutexattr_t a;
	pthread_mutexattr_init(&a);
	pthread_mutexattr_settype(&a, PTHREAD_MUTEX_RECURSIVE);
	pthread_mutex_init(&g_lock, &a);
}

void dssce_lock(void) { pthread_once(&g_once, init_lock); pthread_mutex_lock(&g_lock); }
void dssce_unlock(void) { pthread_mutex_unlock(&g_lock); }

typedef struct { void *p; int kind; } RegEntry;
static RegEntry *g_reg;
static int g_nreg, g_capreg;

void dssce_reg_add(void *p, int kind)
{
	dssce_lock();
	if (g_nreg == g_capreg) {
		g_capreg = g_capreg ? g_capreg * 2 : 64;
		g_reg = realloc(g_reg, g_capreg * sizeof(RegEntry));
	}
	g_reg[g_nreg].p = p;
	g_reg[g_nreg++].kind = kind;
	dssce_unlock();
}

void dssce_reg_del(void *p)
{
	dssce_lock();
	for (int i = 0; i < g_nreg; i++)
		if (g_reg[i].p == p) { g_reg[i] = g_reg[--g_nreg]; break; }
	dssce_unlock();
}

int dssce_reg_has(void *p, int kind)
{
	int found = 0;
	if (!p) return 0;
	dssce_lock();
	for (int i = 0; i < g_nreg; i++)
		if (g_reg[i].p == p && g_reg[i].kind == kind) { found = 1; break; }
	dssce_unlock();
	return found;
}

/* --------------------------------------------------------------------------- text helpers */

char *dssce_utf8(const uint16_t *s)
{
	if (!s) return NULL;
	size_t n = 0;
	while (s[n]) n++;
	char *o = malloc(n * 3 + 1), *q = o;
	for (size_t i = 0; i < n; i++) {
		uint32_t c = s[i];
		if (c >= 0xD800 && c < 0xDC00 && i + 1 < n && s[i + 1] >= 0xDC00 && s[i + 1] < 0xE000)
			c = 0x10000 + ((c - 0xD800) << 10) + (s[++i] - 0xDC00);
		if (c < 0x80) *q++ = c;
		else if (c < 0x800) { *q++ = 0xC0 | c >> 6; *q++ = 0x80 | (c & 63); }
		else if (c < 0x10000) { *q++ = 0xE0 | c >> 12; *q++ = 0x80 | (c >> 6 & 63); *q++ = 0x80 | (c & 63); }
		else { *q++ = 0xF0 | c >> 18; *q++ = 0x80 | (c >> 12 & 63); *q++ = 0x80 | (c >> 6 & 63); *q++ = 0x80 | (c & 63); }
	}
	*q = 0;
	return o;
}

/* UTF-8 to UTF-16; *units gets the number of 16-bit units (without terminator) */
uint16_t *dssce_utf16n(const char *s, int len, int *units)
{
	const unsigned char *u = (const unsigned char *)s;
	uint16_t *o = malloc((len + 1) * 2), *q = o;
	for (int i = 0; i < len; ) {
		uint32_t c = u[i++];
		if (c >= 0xF0 && i + 2 < len) { c = (c & 7) << 18 | (u[i] & 63) << 12 | (u[i + 1] & 63) << 6 | (u[i + 2] & 63); i += 3; }
		else if (c >= 0xE0 && i + 1 < len) { c = (c & 15) << 12 | (u[i] & 63) << 6 | (u[i + 1] & 63); i += 2; }
		else if (c >= 0xC0 && i < len) { c = (c & 31) << 6 | (u[i] & 63); i += 1; }
		if (c >= 0x10000) { c -= 0x10000; *q++ = 0xD800 | c >> 10; *q++ = 0xDC00 | (c & 0x3FF); }
		else *q++ = c;
	}
	*q = 0;
	if (units) *units = q - o;
	return o;
}

uint16_t *dssce_utf16(const char *s)
{
	return s ? dssce_utf16n(s, strlen(s), NULL) : NULL;
}

/* copy UTF-8 text into a fixed inline UTF-16 field of n characters (NUL-padded) */
void dssce_put_wstr(uint16_t *dst, int n, const char *s)
{
	int units = 0;
	uint16_t *w = dssce_utf16n(s ? s : "", s ? strlen(s) : 0, &units);
	memset(dst, 0, n * 2);
	memcpy(dst, w, (units < n - 1 ? units : n - 1) * 2);
	free(w);
}

/* GUID bytes (Guid.ToByteArray order) to 36 lowercase characters, and back */
void dssce_guid_text(const unsigned char *g, char *out)
{
	sprintf(out, "%02x%02x%02x%02x-%02x%02x-%02x%02x-%02x%02x-%02x%02x%02x%02x%02x%02x",
		g[3], g[2], g[1], g[0], g[5], g[4], g[7], g[6], g[8], g[9], g[10], g[11], g[12], g[13], g[14], g[15]);
}

int dssce_guid_parse(const char *s, unsigned char *g)
{
	static const int order[16] = { 3, 2, 1, 0, 5, 4, 7, 6, 8, 9, 10, 11, 12, 13, 14, 15 };
	int k = 0;
	if (!s) return 0;
	if (*s == '{') s++;
	for (; *s && *s != '}' && k < 32; s++) {
		int v;
		if (*s == '-') continue;
		if (*s >= '0' && *s <= '9') v = *s - '0';
		else if ((*s | 32) >= 'a' && (*s | 32) <= 'f') v = (*s | 32) - 'a' + 10;
		else return 0;
		if (k % 2 == 0) g[order[k / 2]] = v << 4; else g[order[k / 2]] |= v;
		k++;
	}
	return k == 32;
}

/* ------------------------------------------------------------------------ message builder */

void buf_put(Buf *b, const void *d, int n)
{
	if (b->len + n > b->cap) {
		b->cap = (b->len + n) * 2 + 64;
		b->d = realloc(b->d, b->cap);
	}
	if (d) memcpy(b->d + b->len, d, n); else memset(b->d + b->len, 0, n);
	b->len += n;
}

void buf_i32(Buf *b, int v) { buf_put(b, &v, 4); }
void buf_i16(Buf *b, int v) { short s = v; buf_put(b, &s, 2); }

/* int32 byte length, UTF-16 text, padded to a multiple of 4 from the message start */
void buf_str(Buf *b, const char *s)
{
	int units = 0;
	uint16_t *w = dssce_utf16n(s ? s : "", s ? strlen(s) : 0, &units);
	buf_i32(b, units * 2);
	buf_put(b, w, units * 2);
	while (b->len % 4) buf_put(b, NULL, 1);
	free(w);
}

/* ---------------------------------------------------------------------------- device folder */

static void device_dir(char *out, int n)
{
	const char *d = getenv("DSSCE_DEVICE_DIR");
	if (d && *d) snprintf(out, n, "%s", d);
	else snprintf(out, n, "%s/dssce-device", getenv("HOME") ? getenv("HOME") : "/tmp");
	size_t l = strlen(out);
	while (l > 1 && out[l - 1] == '/') out[--l] = 0;
}

static int mkdirs(const char *path)
{
	char tmp[4096];
	snprintf(tmp, sizeof tmp, "%s", path);
	for (char *p = tmp + 1; *p; p++)
		if (*p == '/') { *p = 0; mkdir(tmp, 0777); *p = '/'; }
	return mkdir(tmp, 0777) == 0 || errno == EEXIST;
}

int dssce_host_path8(const char *dev, char *out, int n)
{
	char root[4096];
	if (!dev || !*dev) return 0;
	device_dir(root, sizeof root);
	int l = snprintf(out, n, "%s", root);
	const char *s = dev;
	while (*s) {
		while (*s == '\\' || *s == '/') s++;
		if (!*s) break;
		const char *e = s;
		while (*e && *e != '\\' && *e != '/') e++;
		int k = e - s;
		if ((k == 2 && s[0] == '.' && s[1] == '.') || (k == 1 && s[0] == '.')) { s = e; if (k == 2) return 0; continue; }
		if (l + 1 + k >= n) return 0;
		out[l++] = '/';
		memcpy(out + l, s, k);
		l += k;
		out[l] = 0;
		s = e;
	}
	return 1;
}

int dssce_host_path(const uint16_t *devpath, char *out, int n)
{
	char *s = dssce_utf8(devpath);
	int r = dssce_host_path8(s, out, n);
	free(s);
	return r;
}

/* --------------------------------------------------------------------------------- licences */

typedef struct { int kind; } Licence;

void *LicenseNew(const uint16_t *user, const uint16_t *key)
{
	(void)user; (void)key;
	Licence *l = calloc(1, sizeof *l);
	dssce_reg_add(l, K_LICENSE);
	return l;
}

void *ProdLicenseNew(const uint16_t *prodId, const uint16_t *prodName)
{
	return LicenseNew(prodId, prodName);
}

/* The stand-in can validate no key. */
int ProdLicenseCheck(void *lic, const uint16_t *user, const uint16_t *key)
{
	(void)lic; (void)user; (void)key;
	return 0;
}

BOOL LicenseIsValid(void *lic) { (void)lic; return 0; }
int LicenseUseDays(void *lic) { (void)lic; return 0; }
int LicenseTrialDays(void *lic) { (void)lic; return 0; }

void LicenseDelete(void *lic)
{
	if (!dssce_reg_has(lic, K_LICENSE)) return;
	dssce_reg_del(lic);
	free(lic);
}

/* ------------------------------------------------------------------------------------ pipes */

typedef struct Msg { int code, len; unsigned char *data; struct Msg *next; } Msg;
typedef struct { Msg *head, *tail; int n; } Queue;

struct Pipe {
	int open, aborted, timeout;
	int (*timeout_cb)(int *);
	void (*abort_cb)(int);
	Queue cmds, errs;
	int err_hr;
	char *err_msg;
	void *curdb;
};

Pipe *dssce_pipe(void *h) { return dssce_reg_has(h, K_PIPE) ? (Pipe *)h : NULL; }

static void q_push(Queue *q, int code, const void *data, int len)
{
	Msg *m = calloc(1, sizeof *m);
	m->code = code;
	m->len = len > 0 ? len : 0;
	m->data = malloc(m->len + 1);
	if (m->len && data) memcpy(m->data, data, m->len); else memset(m->data, 0, m->len);
	if (q->tail) q->tail->next = m; else q->head = m;
	q->tail = m;
	q->n++;
}

static void q_pop(Queue *q)
{
	Msg *m = q->head;
	if (!m) return;
	q->head = m->next;
	if (!q->head) q->tail = NULL;
	q->n--;
	free(m->data);
	free(m);
}

static void q_clear(Queue *q) { while (q->head) q_pop(q); }

void dssce_queue(Pipe *p, int code, const void *data, int len)
{
	dssce_lock();
	if (dssce_pipe(p)) q_push(&p->cmds, code, data, len);
	dssce_unlock();
}

void dssce_queue_error(Pipe *p, int code, const void *data, int len)
{
	dssce_lock();
	if (dssce_pipe(p)) q_push(&p->errs, code, data, len);
	dssce_unlock();
}

void dssce_set_error(Pipe *p, int hr, const char *msg)
{
	dssce_lock();
	if (dssce_pipe(p)) {
		free(p->err_msg);
		p->err_hr = hr;
		p->err_msg = strdup(msg ? msg : "");
	}
	dssce_unlock();
}

/* the pending device error, handed over (malloc'd) and cleared */
char *dssce_take_error(Pipe *p, int *hr)
{
	char *m = NULL;
	dssce_lock();
	if (dssce_pipe(p)) {
		m = p->err_msg;
		if (hr) *hr = p->err_hr;
		p->err_msg = NULL;
	}
	dssce_unlock();
	return m;
}

static void put_error_list(Buf *b, int hr, const char *msg)
{
	if (!msg) { buf_i32(b, 0); return; }
	buf_i32(b, 1);
	buf_i32(b, hr);
	buf_i32(b, 0);
	buf_str(b, msg);
	buf_str(b, "dssce device");
	buf_i32(b, 0); buf_i32(b, 0); buf_i32(b, 0);
	buf_str(b, ""); buf_str(b, ""); buf_str(b, "");
}

unsigned char *dssce_error_payload(int hr, const char *msg, int with_header, int *len)
{
	Buf b = { 0 };
	if (with_header) { buf_i32(&b, hr); buf_str(&b, msg); }
	put_error_list(&b, hr, msg);
	*len = b.len;
	return b.d;
}

void dssce_pipe_set_curdb(Pipe *p, void *db) { if (dssce_pipe(p)) p->curdb = db; }
void *dssce_pipe_curdb(Pipe *p) { return dssce_pipe(p) ? p->curdb : NULL; }
int dssce_pipe_is_open(Pipe *p) { return dssce_pipe(p) && p->open; }

void *PipeNew(void)
{
	Pipe *p = calloc(1, sizeof *p);
	p->timeout = 5;
	dssce_reg_add(p, K_PIPE);
	return p;
}

static void pipe_close(Pipe *p, int deleting)
{
	dssce_db_pipe_closed(p, deleting);
	p->open = 0;
	p->curdb = NULL;
	q_clear(&p->cmds);
	q_clear(&p->errs);
	free(p->err_msg);
	p->err_msg = NULL;
}

void PipeDelete(void *h)
{
	dssce_lock();
	Pipe *p = dssce_pipe(h);
	if (p) {
		pipe_close(p, 1);
		dssce_reg_del(p);
		free(p);
	}
	dssce_unlock();
}

void PipeSetDllPath(void *h, const uint16_t *path) { (void)h; (void)path; }
void PipeEnableInstall(void *h, int enable) { (void)h; (void)enable; }

void PipeSetTimeout(void *h, int seconds)
{
	dssce_lock();
	Pipe *p = dssce_pipe(h);
	if (p) p->timeout = seconds;
	dssce_unlock();
}

void PipeSetTimeoutCB(void *h, int (*cb)(int *))
{
	dssce_lock();
	Pipe *p = dssce_pipe(h);
	if (p) p->timeout_cb = cb;
	dssce_unlock();
}

void PipeSetAbortCB(void *h, void (*cb)(int))
{
	dssce_lock();
	Pipe *p = dssce_pipe(h);
	if (p) p->abort_cb = cb;
	dssce_unlock();
}

int PipeSetMaxInputSize(void *h, int size) { return dssce_pipe(h) && size > 0; }

/* Every transport reaches the same device folder; a licence must be valid, and none is. */
static int pipe_open(void *h, void *lic)
{
	int r = Success;
	char dir[4096], sub[4200];
	dssce_lock();
	Pipe *p = dssce_pipe(h);
	if (!p) r = InvalidPointer;
	else if (lic && !LicenseIsValid(lic)) r = InvalidLicense;
	else if (p->open) r = AlreadyConnected;
	else {
		device_dir(dir, sizeof dir);
		snprintf(sub, sizeof sub, "%s/My Documents", dir);
		if (!mkdirs(sub)) r = StartFailed;
		else {
			q_clear(&p->cmds);
			q_clear(&p->errs);
			p->open = 1;
			p->aborted = 0;
		}
	}
	dssce_unlock();
	return r;
}

int PipeOpenRAPI(void *h, void *lic) { return pipe_open(h, lic); }
int PipeOpenLocal(void *h, void *lic) { return pipe_open(h, lic); }

int PipeOpenSocketByName(void *h, void *lic, const uint16_t *host, int port)
{
	struct addrinfo *ai = NULL;
	char *s = dssce_utf8(host);
	int ok = s && port > 0 && port < 65536 && getaddrinfo(s, NULL, NULL, &ai) == 0;
	if (ai) freeaddrinfo(ai);
	free(s);
	if (!dssce_pipe(h)) return InvalidPointer;
	if (lic) return pipe_open(h, lic);
	return ok ? pipe_open(h, lic) : TcpIpGetHostFail;
}

int PipeOpenSocketByAddr(void *h, void *lic, const uint16_t *addr, int port)
{
	struct in_addr a;
	char *s = dssce_utf8(addr);
	int ok = s && port > 0 && port < 65536 && inet_pton(AF_INET, s, &a) == 1;
	free(s);
	if (!dssce_pipe(h)) return InvalidPointer;
	if (lic) return pipe_open(h, lic);
	return ok ? pipe_open(h, lic) : TcpIpConnectFail;
}

int PipeOpenSerial(void *h, void *lic, const uint16_t *port, int baud)
{
	(void)port; (void)baud;
	return pipe_open(h, lic);
}

BOOL PipeClose(void *h)
{
	dssce_lock();
	Pipe *p = dssce_pipe(h);
	if (p) pipe_close(p, 0);
	dssce_unlock();
	return p != NULL;
}

int PipeIsOpen(void *h) { dssce_lock(); Pipe *p = dssce_pipe(h); int r = p && p->open; dssce_unlock(); return r; }
int PipeIsRunning(void *h) { return PipeIsOpen(h); }
int PipeIsAborted(void *h) { dssce_lock(); Pipe *p = dssce_pipe(h); int r = p && p->aborted; dssce_unlock(); return r; }
int PipeEcho(void *h) { return PipeIsOpen(h); }

static void fill_version(int *v) { v[0] = VERSION_MAJOR; v[1] = VERSION_MINOR; v[2] = VERSION_BUILD; }

int PipeGetClientVersion(int *v) { if (!v) return 0; fill_version(v); return 1; }

int PipeGetServerVersion(void *h, int *v)
{
	if (!v || !PipeIsOpen(h)) return 0;
	fill_version(v);
	return 1;
}

typedef struct { int size, major, minor, build, platform; uint16_t csd[128]; } CEOSVERSIONINFO;

int PipeGetCeOsVersion(void *h, CEOSVERSIONINFO *v)
{
	struct utsname u;
	char csd[300];
	if (!v) return 0;
	memset(v, 0, sizeof *v);
	if (!PipeIsOpen(h) || uname(&u) != 0) return 0;
	v->size = sizeof *v;
	sscanf(u.release, "%d.%d.%d", &v->major, &v->minor, &v->build);
	v->platform = 3;        /* VER_PLATFORM_WIN32_CE */
	snprintf(csd, sizeof csd, "%s %s", u.sysname, u.release);
	dssce_put_wstr(v->csd, 128, csd);
	return 1;
}

/* the device's name: the first line of <device>/devicename if present, else the folder's name */
static void device_name(char *out, int n)
{
	char dir[4096], f[4200];
	device_dir(dir, sizeof dir);
	snprintf(f, sizeof f, "%s/devicename", dir);
	FILE *fp = fopen(f, "r");
	out[0] = 0;
	if (fp) {
		if (fgets(out, n, fp)) out[strcspn(out, "\r\n")] = 0;
		fclose(fp);
	}
	if (!out[0]) {
		const char *b = strrchr(dir, '/');
		snprintf(out, n, "%s", b ? b + 1 : dir);
	}
}

/* storage cards: the top-level folders of the device other than My Documents and Windows */
static void flash_list(Buf *b)
{
	char dir[4096], sub[4400];
	uint16_t path[260];
	device_dir(dir, sizeof dir);
	buf_i32(b, 0);
	DIR *d = opendir(dir);
	if (!d) return;
	struct dirent *e;
	int n = 0;
	while ((e = readdir(d))) {
		struct stat st;
		struct statvfs vs;
		if (e->d_name[0] == '.' || !strcmp(e->d_name, "My Documents") || !strcmp(e->d_name, "Windows")) continue;
		snprintf(sub, sizeof sub, "%s/%s", dir, e->d_name);
		if (stat(sub, &st) != 0 || !S_ISDIR(st.st_mode) || statvfs(sub, &vs) != 0) continue;
		snprintf(sub, sizeof sub, "\\%s", e->d_name);
		dssce_put_wstr(path, 260, sub);
		buf_put(b, path, 520);
		int64_t v[3] = { (int64_t)vs.f_bavail * vs.f_frsize, (int64_t)vs.f_blocks * vs.f_frsize,
			(int64_t)vs.f_bfree * vs.f_frsize };
		buf_put(b, v, 24);
		n++;
	}
	closedir(d);
	memcpy(b->d, &n, 4);
}

BOOL PipeWrite(void *h, int code)
{
	Buf b = { 0 };
	dssce_lock();
	Pipe *p = dssce_pipe(h);
	int ok = p && p->open;
	if (ok) {
		if (code == 30) {
			put_error_list(&b, p->err_hr, p->err_msg);
			q_push(&p->cmds, CMD_OLEDBERROR, b.d, b.len);
			free(p->err_msg);
			p->err_msg = NULL;
		} else if (code == 9100) {
			char name[4096];
			int units;
			device_name(name, sizeof name);
			uint16_t *w = dssce_utf16n(name, strlen(name), &units);
			buf_i32(&b, units * 2 + 2);
			buf_put(&b, w, units * 2 + 2);
			free(w);
			q_push(&p->cmds, 9100, b.d, b.len);
		} else if (code == 9005) {
			flash_list(&b);
			q_push(&p->cmds, 9006, b.d, b.len);
		} else if (!dssce_db_write(p, code)) {
			dssce_set_error(p, E_FAIL, "The device does not know this command.");
			q_push(&p->cmds, CMD_FAIL, NULL, 0);
		}
	}
	dssce_unlock();
	free(b.d);
	return ok;
}

/* The device has answered every request already; an empty queue is waited on for the pipe's
   timeout, then the timeout callback decides: keep waiting (1) or abort (0). */
int PipeWaitFor(void *h, int code)
{
	int timeout, waited = 0;
	dssce_lock();
	Pipe *p = dssce_pipe(h);
	if (!p || !p->open) { dssce_unlock(); return 0; }
	timeout = p->timeout;
	for (;;) {
		if (p->cmds.head) {
			int r = code == 0 || p->cmds.head->code == code;
			dssce_unlock();
			return r;
		}
		if (waited >= timeout * 1000) {
			int (*cb)(int *) = p->timeout_cb;
			int again = 0;
			dssce_unlock();
			if (cb) again = cb(&timeout);
			dssce_lock();
			if (!dssce_pipe(h) || !p->open) break;
			if (again) { waited = 0; continue; }
			p->aborted = 1;
			void (*acb)(int) = p->abort_cb;
			dssce_unlock();
			if (acb) acb(E_ABORT);
			return 0;
		}
		dssce_unlock();
		usleep(10000);
		waited += 10;
		dssce_lock();
		if (!dssce_pipe(h) || !p->open) break;
	}
	dssce_unlock();
	return 0;
}

static BOOL peek(void *h, int errq, int *code, int *size)
{
	dssce_lock();
	Pipe *p = dssce_pipe(h);
	Queue *q = p ? (errq ? &p->errs : &p->cmds) : NULL;
	int ok = q && q->head;
	if (ok) {
		if (code) *code = q->head->code;
		if (size) *size = q->head->len;
	}
	dssce_unlock();
	return ok;
}

static BOOL get(void *h, int errq, unsigned char *buf, int size)
{
	dssce_lock();
	Pipe *p = dssce_pipe(h);
	Queue *q = p ? (errq ? &p->errs : &p->cmds) : NULL;
	int ok = q && q->head;
	if (ok) {
		if (buf && size > 0) memcpy(buf, q->head->data, size < q->head->len ? size : q->head->len);
		q_pop(q);
	}
	dssce_unlock();
	return ok;
}

BOOL PipePeekCommand(void *h, int *code, int *size) { return peek(h, 0, code, size); }
BOOL PipePeekError(void *h, int *code, int *size) { return peek(h, 1, code, size); }
BOOL PipeGetCommand(void *h, unsigned char *buf, int size) { return get(h, 0, buf, size); }
BOOL PipeGetError(void *h, unsigned char *buf, int size) { return get(h, 1, buf, size); }

int PipeCountCommands(void *h) { dssce_lock(); Pipe *p = dssce_pipe(h); int n = p ? p->cmds.n : 0; dssce_unlock(); return n; }
int PipeCountErrors(void *h) { dssce_lock(); Pipe *p = dssce_pipe(h); int n = p ? p->errs.n : 0; dssce_unlock(); return n; }

/* ------------------------------------------------------------------------------ device files */

static int copy_file(const char *src, const char *dst, int fail_if_exists)
{
	char buf[65536];
	int in = open(src, O_RDONLY), out, ok = 1;
	struct stat st;
	if (in < 0) return 0;
	if (fstat(in, &st) != 0 || S_ISDIR(st.st_mode)) { close(in); return 0; }
	out = open(dst, O_WRONLY | O_CREAT | O_TRUNC | (fail_if_exists ? O_EXCL : 0), 0666);
	if (out < 0) { close(in); return 0; }
	for (;;) {
		ssize_t n = read(in, buf, sizeof buf);
		if (n < 0) ok = 0;
		if (n <= 0) break;
		if (write(out, buf, n) != n) { ok = 0; break; }
	}
	close(in);
	if (close(out) != 0) ok = 0;
	return ok;
}

int PipeCeFileExists(void *h, const uint16_t *name)
{
	char path[4096];
	struct stat st;
	return PipeIsOpen(h) && dssce_host_path(name, path, sizeof path) && stat(path, &st) == 0;
}

int PipeCopyFileToCe(void *h, const uint16_t *pcPath, const uint16_t *cePath)
{
	char dst[4096];
	if (!PipeIsOpen(h) || !pcPath || !dssce_host_path(cePath, dst, sizeof dst)) return 0;
	char *src = dssce_utf8(pcPath);
	int ok = copy_file(src, dst, 0);
	free(src);
	return ok;
}

int PipeCopyFile(void *h, const uint16_t *src, const uint16_t *dst, int failIfExists)
{
	char s[4096], d[4096];
	if (!PipeIsOpen(h) || !dssce_host_path(src, s, sizeof s) || !dssce_host_path(dst, d, sizeof d)) return 0;
	return copy_file(s, d, failIfExists);
}

int PipeDeleteFile(void *h, const uint16_t *name)
{
	char path[4096];
	return PipeIsOpen(h) && dssce_host_path(name, path, sizeof path) && unlink(path) == 0;
}

typedef struct {
	int64_t ftLastWrite;
	uint32_t sizeHi, sizeLo, attr;
	uint16_t name[260];
} __attribute__((aligned(8))) FILE_REC;

static FILE_REC *g_browse;
static int g_nbrowse;

/* spec: a device path with a wildcard name, e.g. \My Documents\*.sdf; attr: a FileAttribute
   mask of the entries wanted (0 = all) */
int BrowseFiles(void *h, const uint16_t *spec, uint32_t attrMask)
{
	char path[4096];
	if (!PipeIsOpen(h) || !dssce_host_path(spec, path, sizeof path)) return 0;
	char *slash = strrchr(path, '/');
	char pattern[1024];
	snprintf(pattern, sizeof pattern, "%s", slash + 1);
	*slash = 0;
	if (!strcmp(pattern, "*.*")) strcpy(pattern, "*");
	DIR *d = opendir(path);
	if (!d) return 0;
	dssce_lock();
	free(g_browse);
	g_browse = NULL;
	g_nbrowse = 0;
	struct dirent *e;
	while ((e = readdir(d))) {
		char full[4400];
		struct stat st;
		if (!strcmp(e->d_name, ".") || !strcmp(e->d_name, "..")) continue;
		if (fnmatch(pattern, e->d_name, FNM_CASEFOLD) != 0) continue;
		snprintf(full, sizeof full, "%s/%s", path, e->d_name);
		if (stat(full, &st) != 0) continue;
		uint32_t attr = S_ISDIR(st.st_mode) ? 0x10 : 0x80;
		if (access(full, W_OK) != 0) attr |= 0x01;
		if (e->d_name[0] == '.') attr |= 0x02;
		if (attrMask && !(attr & attrMask)) continue;
		g_browse = realloc(g_browse, (g_nbrowse + 1) * sizeof(FILE_REC));
		FILE_REC *r = &g_browse[g_nbrowse++];
		memset(r, 0, sizeof *r);
		r->ftLastWrite = ((int64_t)st.st_mtim.tv_sec + 11644473600LL) * 10000000LL + st.st_mtim.tv_nsec / 100;
		r->sizeLo = S_ISDIR(st.st_mode) ? 0 : (uint32_t)st.st_size;
		r->attr = attr;
		dssce_put_wstr(r->name, 260, e->d_name);
	}
	closedir(d);
	int n = g_nbrowse;
	dssce_unlock();
	return n;
}

BOOL GetBrowseList(int i, FILE_REC *rec)
{
	dssce_lock();
	int ok = rec && i >= 0 && i < g_nbrowse;
	if (ok) *rec = g_browse[i];
	dssce_unlock();
	return ok;
}

/* --------------------------------------------------------------------------- device monitor */

/* A thread watches the device folder: when it appears the callback hears IPAddress and Active
   with the device's address on this machine (127.0.0.1), when it goes, Disconnection. */
typedef struct {
	void (*cb)(int, uint32_t);
	volatile int stop;
} DccMan;

static void *monitor(void *arg)
{
	DccMan *m = arg;
	int was = 0;
	uint32_t addr = 0x0100007F;
	usleep(100000);
	while (!m->stop) {
		char dir[4096];
		struct stat st;
		device_dir(dir, sizeof dir);
		int is = stat(dir, &st) == 0 && S_ISDIR(st.st_mode);
		if (is && !was) { m->cb(DmIPAddress, addr); if (!m->stop) m->cb(DmActive, addr); }
		else if (!is && was) m->cb(DmDisconnection, addr);
		was = is;
		for (int i = 0; i < 10 && !m->stop; i++) usleep(50000);
	}
	free(m);
	return NULL;
}

void *DccManNewCB(void (*cb)(int, uint32_t))
{
	DccMan *m = calloc(1, sizeof *m);
	pthread_t t;
	m->cb = cb;
	dssce_reg_add(m, K_DCCMAN);
	if (cb) {
		if (pthread_create(&t, NULL, monitor, m) == 0) pthread_detach(t);
		else m->cb = NULL;
	}
	return m;
}

/* Window-message notification has no counterpart here: a handle that reports nothing. */
void *DccManNew(void *hWnd)
{
	(void)hWnd;
	return DccManNewCB(NULL);
}

void DccManDelete(void *h)
{
	dssce_lock();
	if (dssce_reg_has(h, K_DCCMAN)) {
		DccMan *m = h;
		dssce_reg_del(m);
		if (m->cb) m->stop = 1; else free(m);
	}
	dssce_unlock();
}

/* ------------------------------------------------------------------------- sync client GUID */

/* kept on the device as text in <device>/Windows/syncclient.guid */
static void guid_file(char *out, int n)
{
	dssce_host_path8("\\Windows\\syncclient.guid", out, n);
}

int SyncGetClientGuid(void *h, unsigned char *guid)
{
	char f[4096], text[64] = "";
	if (guid) memset(guid, 0, 16);
	if (!PipeIsOpen(h) || !guid) return 0;
	guid_file(f, sizeof f);
	FILE *fp = fopen(f, "r");
	if (!fp) return 0;
	int ok = fgets(text, sizeof text, fp) != NULL;
	fclose(fp);
	return ok && dssce_guid_parse(text, guid);
}

int SyncSetClientGuid(void *h, const unsigned char *guid)
{
	char f[4096], text[40], dir[4096];
	if (!PipeIsOpen(h) || !guid) return 0;
	guid_file(f, sizeof f);
	snprintf(dir, sizeof dir, "%s", f);
	*strrchr(dir, '/') = 0;
	mkdirs(dir);
	dssce_guid_text(guid, text);
	FILE *fp = fopen(f, "w");
	if (!fp) return 0;
	fprintf(fp, "%s\n", text);
	return fclose(fp) == 0;
}
