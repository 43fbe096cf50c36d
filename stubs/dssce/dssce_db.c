/*
 * dssce_db.c - part of the plain stand-in for the native dssce library and the handheld device
 * it talks to (see dssce.c). The device's databases are SQLite files in the device folder.
 *
 * This file: database objects and the pipe's current database (SelectServer), transactions,
 * commands with parameters (their types inferred from the statement and the tables' declared
 * types, since none arrive), command rowsets, the columns rowset, table rowsets (rowid
 * bookmark, index order, seek, writes) and the errors of the 31 reply. Values follow the
 * storage convention described in dssce.h.
 */
#define _GNU_SOURCE
#include <stdio.h>
#include <stdlib.h>
#include <string.h>
#include <strings.h>
#include <ctype.h>
#include <math.h>
#include <unistd.h>
#include <stdarg.h>
#include <sys/stat.h>
#include "dssce.h"

#define BOOL int
#define E_FAIL                  ((int)0x80004005)
#define DB_E_ERRORSINCOMMAND    ((int)0x80040E14)
#define DB_E_INTEGRITYVIOLATION ((int)0x80040E2F)
#define DB_E_NOTABLE            ((int)0x80040E37)

/* ---------------------------------------------------------------------------------- databases */

typedef struct Db {
	sqlite3 *db;
	Pipe *pipe;
	int index;
} Db;

typedef struct {
	int nEncryptMode, nAutoShrink, nBufferMax, nCommitMode, nDatabaseMax, nFlushInterval, nLocale,
		nLockEscalation, nLockTimeout, nTempFileMax, nVersion, nInitMode;
	uint16_t strFileName[260], strPassword[260], strTempPath[260];
} RSQL_DATABASE;

#define DB_VERSION 0x0305    /* SqlCeVersion.SqlCe35 */

static int g_next_index;
static Db **g_dbs;
static int g_ndbs;

static Db *db_of(void *h) { return dssce_reg_has(h, K_DB) ? (Db *)h : NULL; }

sqlite3 *dssce_db_sqlite(void *h)
{
	dssce_lock();
	Db *d = db_of(h);
	sqlite3 *s = d ? d->db : NULL;
	dssce_unlock();
	return s;
}

sqlite3 *dssce_pipe_db(Pipe *p)
{
	dssce_lock();
	Db *d = db_of(dssce_pipe_curdb(p));
	sqlite3 *s = d ? d->db : NULL;
	dssce_unlock();
	return s;
}

void *SqlCeDbNew(void)
{
	Db *d = calloc(1, sizeof *d);
	d->index = -1;
	dssce_lock();
	g_dbs = realloc(g_dbs, (g_ndbs + 1) * sizeof(Db *));
	g_dbs[g_ndbs++] = d;
	dssce_reg_add(d, K_DB);
	dssce_unlock();
	return d;
}

static void db_close(Db *d);

void SqlCeDbDelete(void *h)
{
	dssce_lock();
	Db *d = db_of(h);
	if (d) {
		db_close(d);
		dssce_reg_del(d);
		for (int i = 0; i < g_ndbs; i++)
			if (g_dbs[i] == d) { g_dbs[i] = g_dbs[--g_ndbs]; break; }
		free(d);
	}
	dssce_unlock();
}

/* the error of a failed request, for the next 31 reply */
static int g_last_hr;

static void fail(Pipe *p, int hr, const char *fmt, ...) __attribute__((format(printf, 3, 4)));
static void fail(Pipe *p, int hr, const char *fmt, ...)
{
	g_last_hr = hr;
	char msg[2048];
	va_list ap;
	va_start(ap, fmt);
	vsnprintf(msg, sizeof msg, fmt, ap);
	va_end(ap);
	dssce_set_error(p, hr, msg);
}

static int db_open(void *ph, void *h, RSQL_DATABASE *props, int create)
{
	char path[4096];
	struct stat st;
	int ok = 0;
	dssce_lock();
	Pipe *p = dssce_pipe(ph);
	Db *d = db_of(h);
	if (!p || !dssce_pipe_is_open(p) || !d || !props) goto out;
	db_close(d);
	char *name = dssce_utf8(props->strFileName);
	if (!dssce_host_path(props->strFileName, path, sizeof path)) {
		fail(p, E_FAIL, "The path is not valid. [ File name = %s ]", name);
	} else if (create && stat(path, &st) == 0) {
		fail(p, E_FAIL, "The database file already exists. [ File name = %s ]", name);
	} else if (!create && stat(path, &st) != 0) {
		fail(p, E_FAIL, "The database file cannot be found. Check the path to the database. [ File name = %s ]", name);
	} else {
		int flags = create ? SQLITE_OPEN_READWRITE | SQLITE_OPEN_CREATE
			: props->nInitMode == 1 ? SQLITE_OPEN_READONLY : SQLITE_OPEN_READWRITE;
		sqlite3 *s = NULL;
		int rc = sqlite3_open_v2(path, &s, flags, NULL);
		if (rc == SQLITE_OK && create) {
			char sql[64];
			snprintf(sql, sizeof sql, "PRAGMA user_version=%d", props->nVersion ? props->nVersion : DB_VERSION);
			rc = sqlite3_exec(s, sql, NULL, NULL, NULL);
		}
		if (rc == SQLITE_OK)
			rc = sqlite3_exec(s, "SELECT count(*) FROM sqlite_master", NULL, NULL, NULL);
		if (rc != SQLITE_OK) {
			fail(p, E_FAIL, "%s [ File name = %s ]", s ? sqlite3_errmsg(s) : "out of memory", name);
			sqlite3_close(s);
		} else {
			sqlite3_busy_timeout(s, props->nLockTimeout > 0 ? props->nLockTimeout : 2000);
			sqlite3_exec(s, "PRAGMA foreign_keys=ON", NULL, NULL, NULL);
			/* a double-quoted name is a name: one that is no column is an error, not a string */
			sqlite3_db_config(s, SQLITE_DBCONFIG_DQS_DML, 0, NULL);
			sqlite3_db_config(s, SQLITE_DBCONFIG_DQS_DDL, 0, NULL);
			d->db = s;
			d->pipe = p;
			d->index = g_next_index++;
			if (!dssce_pipe_curdb(p)) dssce_pipe_set_curdb(p, d);
			ok = 1;
		}
	}
	free(name);
out:
	dssce_unlock();
	return ok;
}

int SqlCeDbOpenEx(void *pipe, void *h, RSQL_DATABASE *props) { return db_open(pipe, h, props, 0); }
int SqlCeDbCreateEx(void *pipe, void *h, RSQL_DATABASE *props) { return db_open(pipe, h, props, 1); }

int SqlCeDbGetIndex(void *h)
{
	dssce_lock();
	Db *d = db_of(h);
	int i = d && d->db ? d->index : -1;
	dssce_unlock();
	return i;
}

int SqlCeDbIsOpen(void *h) { return dssce_db_sqlite(h) != NULL; }

int SqlCeDbGetVersion(void *h)
{
	sqlite3_stmt *st;
	int v = DB_VERSION;
	dssce_lock();
	sqlite3 *s = dssce_db_sqlite(h);
	if (s && sqlite3_prepare_v2(s, "PRAGMA user_version", -1, &st, NULL) == SQLITE_OK) {
		if (sqlite3_step(st) == SQLITE_ROW && sqlite3_column_int(st, 0) > 0) v = sqlite3_column_int(st, 0);
		sqlite3_finalize(st);
	}
	dssce_unlock();
	return v;
}

int SqlCeDbClose(void *pipe, void *h)
{
	(void)pipe;
	dssce_lock();
	Db *d = db_of(h);
	int ok = d && d->db;
	if (ok) db_close(d);
	dssce_unlock();
	return ok;
}

/* Change the current database only here (and on the first open of a pipe without one). */
int PipeSelectServer(void *ph, int index)
{
	int r = 0;
	dssce_lock();
	Pipe *p = dssce_pipe(ph);
	for (int i = 0; p && dssce_pipe_is_open(p) && i < g_ndbs && !r; i++)
		if (g_dbs[i]->db && g_dbs[i]->pipe == p && g_dbs[i]->index == index) {
			dssce_pipe_set_curdb(p, g_dbs[i]);
			r = 1;
		}
	dssce_unlock();
	return r;
}

/* --------------------------------------------------------------------- declared types, values */

static int word_is(const char *s, int n, const char *w) { return (int)strlen(w) == n && !strncasecmp(s, w, n); }

unsigned short dssce_dbtype_from_decl(const char *decl, unsigned *size, unsigned char *prec,
	unsigned char *scale, unsigned *flags)
{
	unsigned sz = 0, fl = 0, a = 0, b = 0;
	unsigned short t = 0;
	int na = 0;
	if (!decl) decl = "";
	while (isspace((unsigned char)*decl) || *decl == '[' || *decl == '"') decl++;
	const char *e = decl;
	while (isalnum((unsigned char)*e) || *e == '_') e++;
	int n = e - decl;
	const char *par = strchr(e, '(');
	const char *stop = e;
	while (*stop == ' ' || *stop == ']' || *stop == '"') stop++;
	if (word_is(decl, n, "national")) {          /* national character varying(n) / national char */
		t = DBTYPE_WSTR;
		fl = strcasestr(e, "varying") ? 0 : COLFLAG_FIXED;
	}
	if (par && par == stop) na = sscanf(par, "(%u , %u", &a, &b);
	if (t) sz = na > 0 ? a : fl ? 1 : 255;
	else if (word_is(decl, n, "nvarchar") || word_is(decl, n, "varchar")) { t = DBTYPE_WSTR; sz = na > 0 ? a : 255; }
	else if (word_is(decl, n, "nchar") || word_is(decl, n, "char")) { t = DBTYPE_WSTR; sz = na > 0 ? a : 1; fl = COLFLAG_FIXED; }
	else if (word_is(decl, n, "ntext") || word_is(decl, n, "text")) { t = DBTYPE_WSTR; sz = 536870911; fl = COLFLAG_LONG; }
	else if (word_is(decl, n, "int") || word_is(decl, n, "integer")) { t = DBTYPE_I4; sz = 4; }
	else if (word_is(decl, n, "smallint")) { t = DBTYPE_I2; sz = 2; }
	else if (word_is(decl, n, "tinyint")) { t = DBTYPE_UI1; sz = 1; }
	else if (word_is(decl, n, "bigint")) { t = DBTYPE_I8; sz = 8; }
	else if (word_is(decl, n, "bit")) { t = DBTYPE_BOOL; sz = 2; }
	else if (word_is(decl, n, "real")) { t = DBTYPE_R4; sz = 4; }
	else if (word_is(decl, n, "float") || word_is(decl, n, "double")) { t = DBTYPE_R8; sz = 8; }
	else if (word_is(decl, n, "money")) { t = DBTYPE_CY; sz = 8; }
	else if (word_is(decl, n, "numeric") || word_is(decl, n, "decimal")) {
		t = DBTYPE_NUMERIC; sz = 19;
		if (na < 1) a = 18;
		if (na < 2) b = 0;
	}
	else if (word_is(decl, n, "datetime")) { t = DBTYPE_DBTIMESTAMP; sz = 16; }
	else if (word_is(decl, n, "uniqueidentifier")) { t = DBTYPE_GUID; sz = 16; }
	else if (word_is(decl, n, "image")) { t = DBTYPE_BYTES; sz = 1073741823; fl = COLFLAG_LONG; }
	else if (word_is(decl, n, "varbinary")) { t = DBTYPE_BYTES; sz = na > 0 ? a : 510; }
	else if (word_is(decl, n, "binary")) { t = DBTYPE_BYTES; sz = na > 0 ? a : 1; fl = COLFLAG_FIXED; }
	else if (word_is(decl, n, "rowversion") || word_is(decl, n, "timestamp")) { t = DBTYPE_BYTES; sz = 8; fl = COLFLAG_FIXED | COLFLAG_ROWVER; }
	if (t && t != DBTYPE_WSTR && t != DBTYPE_BYTES) fl |= COLFLAG_FIXED;
	if (size) *size = sz;
	if (flags) *flags = fl;
	if (prec) *prec = t == DBTYPE_NUMERIC ? a : t == DBTYPE_I4 ? 10 : t == DBTYPE_I2 ? 5 : t == DBTYPE_UI1 ? 3
		: t == DBTYPE_I8 ? 19 : t == DBTYPE_R8 ? 15 : t == DBTYPE_R4 ? 7 : t == DBTYPE_CY ? 19 : t == DBTYPE_DBTIMESTAMP ? 23 : 0;
	if (scale) *scale = t == DBTYPE_NUMERIC ? b : t == DBTYPE_CY ? 4 : t == DBTYPE_DBTIMESTAMP ? 3 : 0;
	return t;
}

typedef struct { int null, len; unsigned char *d; } Val;

typedef struct {
	char name[260];
	unsigned short type;
	unsigned size, flags;
	unsigned char prec, scale;
	int ordinal;
	char *btable, *bcol;
} Col;

static void set_val(Val *v, const void *d, int len)
{
	free(v->d);
	v->null = 0;
	v->len = len;
	v->d = malloc(len + 1);
	if (len) memcpy(v->d, d, len);
}

static void set_null(Val *v) { free(v->d); v->d = NULL; v->null = 1; v->len = 0; }

/* DB_NUMERIC from a decimal text, at the given scale (precision raised to fit the digits) */
static int numeric_from_text(const char *s, int prec, int scale, unsigned char *out)
{
	unsigned __int128 m = 0;
	int neg = 0, frac = -1, digits = 0;
	while (isspace((unsigned char)*s)) s++;
	if (*s == '-' || *s == '+') neg = *s++ == '-';
	for (; *s; s++) {
		if (*s == '.') { if (frac >= 0) return 0; frac = 0; continue; }
		if (!isdigit((unsigned char)*s)) break;
		if (frac >= scale) { if (frac == scale && *s >= '5') m++; frac++; continue; }
		m = m * 10 + (*s - '0');
		if (frac >= 0) frac++;
	}
	if (*s) return 0;
	for (int f = frac < 0 ? 0 : frac; f < scale; f++) m *= 10;
	for (unsigned __int128 t = m; t; t /= 10) digits++;
	if (digits > prec) prec = digits;
	if (prec > 38) return 0;
	memset(out, 0, 19);
	out[0] = prec;
	out[1] = scale;
	out[2] = neg && m ? 0 : 1;
	memcpy(out + 3, &m, 16);
	return 1;
}

static void numeric_to_text(const unsigned char *in, char *out)
{
	unsigned __int128 m;
	char dig[64];
	int n = 0, scale = in[1] > 38 ? 38 : in[1];
	memcpy(&m, in + 3, 16);
	do { dig[n++] = '0' + (int)(m % 10); m /= 10; } while (m || n <= scale);
	char *q = out;
	if (in[2] == 0) *q++ = '-';
	for (int i = n - 1; i >= 0; i--) {
		*q++ = dig[i];
		if (i == scale && scale > 0) *q++ = '.';
	}
	*q = 0;
}

static int parse_datetime(const char *s, short *f, unsigned *frac)
{
	int y, mo, d, h = 0, mi = 0, se = 0, n = 0;
	double fs = 0;
	if (!s || sscanf(s, "%d-%d-%d%n", &y, &mo, &d, &n) < 3) return 0;
	s += n;
	if (*s == ' ' || *s == 'T') {
		if (sscanf(s + 1, "%d:%d:%d%n", &h, &mi, &se, &n) >= 2) {
			s += 1 + n;
			if (*s == '.') fs = atof(s);
		}
	}
	if (mo < 1 || mo > 12 || d < 1 || d > 31 || h > 23 || mi > 59 || se > 59) return 0;
	f[0] = y; f[1] = mo; f[2] = d; f[3] = h; f[4] = mi; f[5] = se;
	*frac = (unsigned)(fs * 1e9 + 0.5);
	return 1;
}

/* a SQLite value to the OLE DB bytes of a column type (the storage convention of dssce.h) */
static void to_ole(Val *v, sqlite3_value *x, const Col *c)
{
	unsigned char b[32];
	int t = sqlite3_value_type(x);
	if (t == SQLITE_NULL) { set_null(v); return; }
	switch (c->type) {
	case DBTYPE_I2: case DBTYPE_I4: case DBTYPE_I8: case DBTYPE_UI1: {
		int64_t i = t == SQLITE_FLOAT ? (int64_t)sqlite3_value_double(x) : sqlite3_value_int64(x);
		set_val(v, &i, c->type == DBTYPE_I2 ? 2 : c->type == DBTYPE_I4 ? 4 : c->type == DBTYPE_UI1 ? 1 : 8);
		return;
	}
	case DBTYPE_BOOL: {
		short s = sqlite3_value_int64(x) || (t == SQLITE_TEXT && !strcasecmp((const char *)sqlite3_value_text(x), "true")) ? -1 : 0;
		set_val(v, &s, 2);
		return;
	}
	case DBTYPE_R4: { float f = sqlite3_value_double(x); set_val(v, &f, 4); return; }
	case DBTYPE_R8: { double d = sqlite3_value_double(x); set_val(v, &d, 8); return; }
	case DBTYPE_CY: { int64_t cy = llround(sqlite3_value_double(x) * 10000.0); set_val(v, &cy, 8); return; }
	case DBTYPE_NUMERIC: {
		char txt[64];
		if (t == SQLITE_INTEGER) snprintf(txt, sizeof txt, "%lld", (long long)sqlite3_value_int64(x));
		else snprintf(txt, sizeof txt, "%.*f", c->scale, sqlite3_value_double(x));
		if (numeric_from_text(txt, c->prec, c->scale, b)) set_val(v, b, 19); else set_null(v);
		return;
	}
	case DBTYPE_DBTIMESTAMP: {
		short f[6];
		unsigned frac;
		if (!parse_datetime((const char *)sqlite3_value_text(x), f, &frac)) { set_null(v); return; }
		memcpy(b, f, 12);
		memcpy(b + 12, &frac, 4);
		set_val(v, b, 16);
		return;
	}
	case DBTYPE_GUID:
		if (t == SQLITE_BLOB && sqlite3_value_bytes(x) == 16) set_val(v, sqlite3_value_blob(x), 16);
		else if (dssce_guid_parse((const char *)sqlite3_value_text(x), b)) set_val(v, b, 16);
		else set_null(v);
		return;
	case DBTYPE_BYTES:
		set_val(v, sqlite3_value_blob(x), sqlite3_value_bytes(x));
		return;
	default: {
		int units;
		const char *s = (const char *)sqlite3_value_text(x);
		uint16_t *w = dssce_utf16n(s, sqlite3_value_bytes(x), &units);
		set_val(v, w, units * 2);
		free(w);
	}
	}
}

static int64_t int_by_len(const unsigned char *d, int len)
{
	if (len >= 8) { int64_t i; memcpy(&i, d, 8); return i; }
	if (len >= 4) { int32_t i; memcpy(&i, d, 4); return i; }
	if (len >= 2) { int16_t i; memcpy(&i, d, 2); return i; }
	return len ? d[0] : 0;
}

/* OLE DB bytes of a type bound to a statement parameter (the storage convention of dssce.h) */
static int bind_ole(sqlite3_stmt *st, int i, int type, const unsigned char *d, int len, int isnull)
{
	char txt[80];
	if (isnull) return sqlite3_bind_null(st, i);
	switch (type) {
	case DBTYPE_I2: case DBTYPE_I4: case DBTYPE_I8: case DBTYPE_UI1:
		return sqlite3_bind_int64(st, i, type == DBTYPE_UI1 && len == 1 ? d[0] : int_by_len(d, len));
	case DBTYPE_BOOL:
		return sqlite3_bind_int(st, i, int_by_len(d, len) != 0);
	case DBTYPE_R4:
		if (len == 4) { float f; memcpy(&f, d, 4); return sqlite3_bind_double(st, i, f); }
		break;
	case DBTYPE_R8:
		if (len == 8) { double f; memcpy(&f, d, 8); return sqlite3_bind_double(st, i, f); }
		if (len == 4) { float f; memcpy(&f, d, 4); return sqlite3_bind_double(st, i, f); }
		break;
	case DBTYPE_CY:
		if (len == 8) return sqlite3_bind_double(st, i, int_by_len(d, 8) / 10000.0);
		break;
	case DBTYPE_NUMERIC:
		if (len == 19) {
			numeric_to_text(d, txt);
			if (d[1] == 0 && strlen(txt) < 19) return sqlite3_bind_int64(st, i, atoll(txt));
			return sqlite3_bind_double(st, i, atof(txt));
		}
		break;
	case DBTYPE_DBTIMESTAMP:
		if (len >= 12) {
			short f[6];
			unsigned frac = 0;
			memcpy(f, d, 12);
			if (len >= 16) memcpy(&frac, d + 12, 4);
			int n = snprintf(txt, sizeof txt, "%04d-%02d-%02d %02d:%02d:%02d", f[0], f[1], f[2], f[3], f[4], f[5]);
			if (frac / 1000000) snprintf(txt + n, sizeof txt - n, ".%03u", frac / 1000000);
			return sqlite3_bind_text(st, i, txt, -1, SQLITE_TRANSIENT);
		}
		break;
	case DBTYPE_GUID:
		if (len == 16) { dssce_guid_text(d, txt); return sqlite3_bind_text(st, i, txt, -1, SQLITE_TRANSIENT); }
		break;
	case DBTYPE_BYTES:
		return sqlite3_bind_blob(st, i, d, len, SQLITE_TRANSIENT);
	}
	/* WSTR, and any value whose length does not fit its type: UTF-16 text */
	uint16_t *w = malloc(len + 2);
	memcpy(w, d, len);
	int units = len / 2;
	while (units && !w[units - 1]) units--;
	w[units] = 0;
	char *s = dssce_utf8(w);
	free(w);
	return sqlite3_bind_text(st, i, s, -1, free);
}

/* ------------------------------------------------------------------------------------ rowsets */

enum { RS_TABLE = 0, RS_COMMAND = 1 };

typedef struct Rowset {
	Pipe *pipe;
	Db *db;
	int hr, iIndex, nType, bookmark;
	int ncols, nidx;
	Col *cols, *idx;
	int nrows;
	Val *rows;              /* nrows * ncols */
	int cur, buf_pos, buf_end, next_fetch, fetched;
	int past_end;           /* the cursor moved past the last row */
	int affected;
	/* table rowsets: rows read again after writes, the current row kept by its rowid */
	char *table, *order;
	int dirty;
	sqlite3_int64 *rowids, cur_rowid;
	Val *wbuf;              /* write buffer, ncols */
	int *wset;
	Val *keys;              /* seek key values, nidx */
	int nkeys, next_key;
} Rowset;

static void tbl_reload(Rowset *r);

static void rs_setcur(Rowset *r, int i)
{
	r->cur = i >= 0 && i < r->nrows ? i : -1;
	if (r->rowids) r->cur_rowid = r->cur >= 0 ? r->rowids[r->cur] : -1;
}

static Rowset **g_rowsets;
static int g_nrowsets;

static Rowset *rs_of(void *h) { return dssce_reg_has(h, K_ROWSET) ? (Rowset *)h : NULL; }

/* a live rowset, its rows read again if the table was written */
static Rowset *rs_get(void *h)
{
	Rowset *r = rs_of(h);
	if (r && r->table && r->dirty) tbl_reload(r);
	return r;
}

static Rowset *rs_new(Pipe *p, Db *d, int ncols)
{
	Rowset *r = calloc(1, sizeof *r);
	r->pipe = p;
	r->db = d;
	r->nType = RS_COMMAND;
	r->iIndex = -1;
	r->cur = -1;
	r->ncols = ncols;
	r->cols = calloc(ncols + 1, sizeof(Col));
	dssce_lock();
	g_rowsets = realloc(g_rowsets, (g_nrowsets + 1) * sizeof(Rowset *));
	g_rowsets[g_nrowsets++] = r;
	dssce_reg_add(r, K_ROWSET);
	dssce_unlock();
	return r;
}

static void rs_free_rows(Rowset *r)
{
	for (int i = 0; i < r->nrows * r->ncols; i++) free(r->rows[i].d);
	free(r->rows);
	r->rows = NULL;
	r->nrows = 0;
}

static void rs_free(Rowset *r)
{
	dssce_reg_del(r);
	for (int i = 0; i < g_nrowsets; i++)
		if (g_rowsets[i] == r) { g_rowsets[i] = g_rowsets[--g_nrowsets]; break; }
	rs_free_rows(r);
	for (int i = 0; r->wbuf && i < r->ncols; i++) free(r->wbuf[i].d);
	for (int i = 0; r->keys && i < r->nidx; i++) free(r->keys[i].d);
	free(r->wbuf); free(r->wset); free(r->keys); free(r->rowids); free(r->table); free(r->order);
	for (int i = 0; i < r->ncols; i++) { free(r->cols[i].btable); free(r->cols[i].bcol); }
	free(r->cols);
	free(r->idx);
	free(r);
}

static int col_index(Rowset *r, int ord)
{
	int i = r->bookmark ? ord : ord - 1;
	return i >= 0 && i < r->ncols ? i : -1;
}

static Val *rs_val(Rowset *r, int ord)
{
	int i = col_index(r, ord);
	if (i < 0 || r->cur < 0 || r->cur >= r->nrows) return NULL;
	return &r->rows[r->cur * r->ncols + i];
}

static int rs_ord_by_name(Rowset *r, const uint16_t *name)
{
	char *s = dssce_utf8(name);
	int ord = -1;
	for (int i = 0; s && i < r->ncols && ord < 0; i++)
		if (!strcasecmp(r->cols[i].name, s)) ord = r->cols[i].ordinal;
	free(s);
	return ord;
}

/* the type of a result column that has no declared type, from its values */
static void type_from_values(Col *c, sqlite3_value **vals, int nrows, int ncols, int ci)
{
	int ints = 0, reals = 0, texts = 0, blobs = 0, big = 0;
	unsigned maxlen = 1;
	for (int r = 0; r < nrows; r++) {
		sqlite3_value *x = vals[r * ncols + ci];
		switch (sqlite3_value_type(x)) {
		case SQLITE_INTEGER: ints++; if (sqlite3_value_int64(x) != (int32_t)sqlite3_value_int64(x)) big = 1; break;
		case SQLITE_FLOAT: reals++; break;
		case SQLITE_BLOB: blobs++; if ((unsigned)sqlite3_value_bytes(x) > maxlen) maxlen = sqlite3_value_bytes(x); break;
		case SQLITE_TEXT: texts++; if ((unsigned)sqlite3_value_bytes(x) > maxlen) maxlen = sqlite3_value_bytes(x); break;
		}
	}
	c->flags = COLFLAG_NULLABLE | COLFLAG_MAYBENULL;
	if (texts || (!ints && !reals && !blobs)) { c->type = DBTYPE_WSTR; c->size = maxlen > 4000 ? 536870911 : 4000; if (maxlen > 4000) c->flags |= COLFLAG_LONG; }
	else if (blobs) { c->type = DBTYPE_BYTES; c->size = maxlen; }
	else if (reals) { c->type = DBTYPE_R8; c->size = 8; c->prec = 15; c->flags |= COLFLAG_FIXED; }
	else if (big) { c->type = DBTYPE_I8; c->size = 8; c->prec = 19; c->flags |= COLFLAG_FIXED; }
	else { c->type = DBTYPE_I4; c->size = 4; c->prec = 10; c->flags |= COLFLAG_FIXED; }
}

static int hr_of(int rc)
{
	rc &= 0xFF;
	return rc == SQLITE_CONSTRAINT ? DB_E_INTEGRITYVIOLATION : rc == SQLITE_ERROR ? DB_E_ERRORSINCOMMAND : E_FAIL;
}

/* Run a prepared statement to its end, keeping the rows as a command rowset (no bookmark). */
static Rowset *rs_from_stmt(Pipe *p, Db *d, sqlite3_stmt *st, int *rc)
{
	int nc = sqlite3_column_count(st), nrows = 0, cap = 0;
	sqlite3_value **vals = NULL;
	Rowset *r = rs_new(p, d, nc);
	while ((*rc = sqlite3_step(st)) == SQLITE_ROW) {
		if (nrows == cap) { cap = cap ? cap * 2 : 16; vals = realloc(vals, (size_t)cap * nc * sizeof *vals); }
		for (int i = 0; i < nc; i++) vals[nrows * nc + i] = sqlite3_value_dup(sqlite3_column_value(st, i));
		nrows++;
	}
	if (*rc == SQLITE_DONE) *rc = SQLITE_OK;
	for (int i = 0; i < nc; i++) {
		Col *c = &r->cols[i];
		const char *decl = sqlite3_column_decltype(st, i), *tb = sqlite3_column_table_name(st, i),
			*cn = sqlite3_column_origin_name(st, i);
		snprintf(c->name, sizeof c->name, "%s", sqlite3_column_name(st, i));
		c->ordinal = i + 1;
		c->type = dssce_dbtype_from_decl(decl, &c->size, &c->prec, &c->scale, &c->flags);
		if (!c->type) type_from_values(c, vals, nrows, nc, i);
		if (tb && cn) {
			int notnull = 0, pk = 0;
			c->btable = strdup(tb);
			c->bcol = strdup(cn);
			sqlite3_table_column_metadata(d->db, sqlite3_column_database_name(st, i), tb, cn, NULL, NULL, &notnull, &pk, NULL);
			c->flags |= COLFLAG_WRITE | (notnull ? 0 : COLFLAG_NULLABLE | COLFLAG_MAYBENULL) | (pk ? COLFLAG_KEY : 0);
		} else c->flags |= COLFLAG_NULLABLE | COLFLAG_MAYBENULL;
	}
	r->nrows = nrows;
	r->rows = calloc((size_t)nrows * nc + 1, sizeof(Val));
	for (int k = 0; k < nrows * nc; k++) {
		to_ole(&r->rows[k], vals[k], &r->cols[k % nc]);
		sqlite3_value_free(vals[k]);
	}
	free(vals);
	r->affected = sqlite3_stmt_readonly(st) ? -1 : sqlite3_changes(d->db);
	return r;
}

/* ---------------------------------------------------------------- parameter type inference */

typedef struct { char t; const char *s; int n; } Tok;   /* t: i ident, q quoted ident, s string, n number, p parameter, o other */

static int tokenize(const char *s, Tok **out)
{
	int n = 0, cap = 0;
	Tok *v = NULL;
	while (*s) {
		Tok k = { 'o', s, 1 };
		if (isspace((unsigned char)*s)) { s++; continue; }
		if (s[0] == '-' && s[1] == '-') { while (*s && *s != '\n') s++; continue; }
		if (s[0] == '/' && s[1] == '*') { const char *e = strstr(s + 2, "*/"); s = e ? e + 2 : s + strlen(s); continue; }
		if (isalpha((unsigned char)*s) || *s == '_' || (unsigned char)*s >= 0x80) {
			const char *e = s;
			while (isalnum((unsigned char)*e) || *e == '_' || *e == '#' || (unsigned char)*e >= 0x80) e++;
			k.t = 'i'; k.n = e - s;
		} else if (*s == '[' || *s == '"' || *s == '`' || *s == '\'') {
			char close = *s == '[' ? ']' : *s;
			const char *e = s + 1;
			while (*e && !(*e == close && e[1] != close)) e += *e == close ? 2 : 1;
			k.t = *s == '\'' ? 's' : 'q'; k.s = s + 1; k.n = e - s - 1;
			s = *e ? e + 1 : e;
			goto push;
		} else if (isdigit((unsigned char)*s) || (*s == '.' && isdigit((unsigned char)s[1]))) {
			const char *e = s;
			while (isalnum((unsigned char)*e) || *e == '.') e++;
			k.t = 'n'; k.n = e - s;
		} else if (*s == '?' || *s == '@' || *s == ':' || *s == '$') {
			const char *e = s + 1;
			while (isalnum((unsigned char)*e) || *e == '_') e++;
			k.t = 'p'; k.n = e - s;
		} else if (strchr("<>!=", *s) && strchr("<>=", s[1])) k.n = 2;
		s += k.n;
	push:
		if (n == cap) { cap = cap ? cap * 2 : 64; v = realloc(v, cap * sizeof(Tok)); }
		v[n++] = k;
	}
	*out = v;
	return n;
}

static int tk(Tok *t, int n, int i, const char *w) { return i >= 0 && i < n && t[i].t != 'q' && t[i].t != 's' && word_is(t[i].s, t[i].n, w); }
static int is_name(Tok *t, int n, int i) { return i >= 0 && i < n && (t[i].t == 'i' || t[i].t == 'q'); }
static void tok_str(Tok *t, char *out, int size) { snprintf(out, size, "%.*s", t->n, t->s); }

static const char *kw[] = { "WHERE", "SET", "JOIN", "INNER", "LEFT", "RIGHT", "OUTER", "CROSS", "FULL", "ON",
	"GROUP", "ORDER", "HAVING", "VALUES", "SELECT", "UNION", "LIMIT", "AS", "WITH", "DEFAULT", NULL };

static int is_kw(Tok *t, int n, int i)
{
	for (int k = 0; kw[k]; k++) if (tk(t, n, i, kw[k])) return 1;
	return 0;
}

typedef struct { char table[260], alias[260]; } TabRef;

static int table_refs(Tok *t, int n, TabRef *refs, int max)
{
	int nr = 0;
	for (int i = 0; i < n && nr < max; i++) {
		if (!(tk(t, n, i, "FROM") || tk(t, n, i, "JOIN") || tk(t, n, i, "UPDATE") || tk(t, n, i, "INTO"))) continue;
		for (int j = i + 1; j < n && nr < max && is_name(t, n, j) && !is_kw(t, n, j); ) {
			if (tk(t, n, j + 1, ".") && is_name(t, n, j + 2)) j += 2;        /* schema.table */
			TabRef *r = &refs[nr++];
			tok_str(&t[j], r->table, sizeof r->table);
			r->alias[0] = 0;
			j++;
			if (tk(t, n, j, "AS")) j++;
			if (is_name(t, n, j) && !is_kw(t, n, j)) tok_str(&t[j++], r->alias, sizeof r->alias);
			if (!tk(t, n, j, ",") || !tk(t, n, i, "FROM")) break;
			j++;
		}
	}
	return nr;
}

/* the declared type of column [qual.]col among the statement's tables */
static int column_decl(sqlite3 *db, TabRef *refs, int nr, Tok *qual, Tok *col, char *decl, int size)
{
	char q[260] = "", c[260];
	const char *d = NULL;
	if (qual) tok_str(qual, q, sizeof q);
	tok_str(col, c, sizeof c);
	for (int i = 0; i < nr; i++) {
		if (qual && strcasecmp(q, refs[i].alias) && strcasecmp(q, refs[i].table)) continue;
		if (sqlite3_table_column_metadata(db, NULL, refs[i].table, c, &d, NULL, NULL, NULL, NULL) == SQLITE_OK) {
			snprintf(decl, size, "%s", d ? d : "");
			return 1;
		}
	}
	return 0;
}

/* a column reference that ends at token i ([qual .] col) */
static int col_before(sqlite3 *db, TabRef *refs, int nr, Tok *t, int n, int i, char *decl, int size)
{
	if (!is_name(t, n, i) || is_kw(t, n, i)) return 0;
	Tok *qual = tk(t, n, i - 1, ".") && is_name(t, n, i - 2) ? &t[i - 2] : NULL;
	return column_decl(db, refs, nr, qual, &t[i], decl, size);
}

static int col_after(sqlite3 *db, TabRef *refs, int nr, Tok *t, int n, int i, char *decl, int size)
{
	if (!is_name(t, n, i) || is_kw(t, n, i)) return 0;
	if (tk(t, n, i + 1, ".") && is_name(t, n, i + 2)) return column_decl(db, refs, nr, &t[i], &t[i + 2], decl, size);
	return column_decl(db, refs, nr, NULL, &t[i], decl, size);
}

static int is_cmp(Tok *t, int n, int i)
{
	static const char *ops[] = { "=", "<>", "!=", "<", ">", "<=", ">=", "==", "LIKE", "IS", NULL };
	for (int k = 0; ops[k]; k++) if (tk(t, n, i, ops[k])) return 1;
	return 0;
}

typedef struct { unsigned short type; unsigned size, flags; unsigned char prec, scale; char name[64]; } PType;

/* the OLE DB type each parameter of a statement expects: from INSERT target columns, SET
   targets, comparisons, BETWEEN and IN lists; I4 where there is no column context */
static PType *infer_params(sqlite3 *db, sqlite3_stmt *st, const char *sql, int *count)
{
	int np = sqlite3_bind_parameter_count(st), n, nr, maxidx = 0;
	Tok *t;
	TabRef refs[16];
	PType *pt = calloc(np + 1, sizeof(PType));
	int *known = calloc(np + 1, sizeof(int));
	char decl[260];
	n = tokenize(sql, &t);
	nr = table_refs(t, n, refs, 16);
	/* INSERT INTO t [(cols)] VALUES (items): item k goes to column k */
	char *ins_cols[1024];
	int nins = 0, values_at = -1;
	if (tk(t, n, 0, "INSERT")) {
		int i = 1;
		while (i < n && !tk(t, n, i, "INTO")) i++;
		if (is_name(t, n, i + 1)) {
			char tb[260];
			tok_str(&t[i + 1], tb, sizeof tb);
			i += 2;
			if (tk(t, n, i, "(")) {
				for (i++; i < n && !tk(t, n, i, ")") && nins < 1024; i++)
					if (is_name(t, n, i)) { char c[260]; tok_str(&t[i], c, sizeof c); ins_cols[nins++] = strdup(c); }
				i++;
			} else {
				sqlite3_stmt *ti;
				char *q = sqlite3_mprintf("PRAGMA table_info(\"%w\")", tb);
				if (sqlite3_prepare_v2(db, q, -1, &ti, NULL) == SQLITE_OK) {
					while (sqlite3_step(ti) == SQLITE_ROW && nins < 1024) ins_cols[nins++] = strdup((const char *)sqlite3_column_text(ti, 1));
					sqlite3_finalize(ti);
				}
				sqlite3_free(q);
			}
			if (tk(t, n, i, "VALUES") && tk(t, n, i + 1, "(")) values_at = i + 1;
		}
	}
	int item = 0, depth = 0;
	for (int i = 0; i < n; i++) {
		if (values_at >= 0 && i > values_at) {
			if (tk(t, n, i, "(")) depth++;
			else if (tk(t, n, i, ")")) { if (depth == 0) values_at = -1; else depth--; }
			else if (tk(t, n, i, ",") && depth == 0) item++;
		}
		if (t[i].t != 'p') continue;
		int idx;
		if (t[i].n == 1 && t[i].s[0] == '?') idx = maxidx + 1;
		else if (t[i].s[0] == '?') idx = atoi(t[i].s + 1);
		else { char nm[260]; tok_str(&t[i], nm, sizeof nm); idx = sqlite3_bind_parameter_index(st, nm); }
		if (idx > maxidx) maxidx = idx;
		if (idx < 1 || idx > np || known[idx]) continue;
		int ok = 0;
		if (values_at >= 0 && depth == 0 && (tk(t, n, i - 1, "(") || tk(t, n, i - 1, ",")) && (tk(t, n, i + 1, ",") || tk(t, n, i + 1, ")"))) {
			if (item < nins) {
				char *q = sqlite3_mprintf("%s", ins_cols[item]);
				Tok c = { 'q', q, (int)strlen(q) };
				TabRef one = refs[0];
				ok = nr > 0 && column_decl(db, &one, 1, NULL, &c, decl, sizeof decl);
				sqlite3_free(q);
			}
		}
		int j = i - 1;
		if (!ok && is_cmp(t, n, j)) {
			if (tk(t, n, j - 1, "NOT")) j--;
			ok = col_before(db, refs, nr, t, n, j - 1, decl, sizeof decl);
		}
		if (!ok && is_cmp(t, n, i + 1)) ok = col_after(db, refs, nr, t, n, tk(t, n, i + 2, "NOT") ? i + 3 : i + 2, decl, sizeof decl);
		if (!ok && tk(t, n, i - 1, "BETWEEN")) ok = col_before(db, refs, nr, t, n, tk(t, n, i - 2, "NOT") ? i - 3 : i - 2, decl, sizeof decl);
		if (!ok && tk(t, n, i - 1, "AND") && tk(t, n, i - 3, "BETWEEN")) ok = col_before(db, refs, nr, t, n, tk(t, n, i - 4, "NOT") ? i - 5 : i - 4, decl, sizeof decl);
		if (!ok) {                                       /* col [NOT] IN (?, ?, ...) */
			j = i - 1;
			while (tk(t, n, j, ",") && j > 0 && (t[j - 1].t == 'p' || t[j - 1].t == 'n' || t[j - 1].t == 's')) j -= 2;
			if (tk(t, n, j, "(") && tk(t, n, j - 1, "IN"))
				ok = col_before(db, refs, nr, t, n, tk(t, n, j - 2, "NOT") ? j - 3 : j - 2, decl, sizeof decl);
		}
		if (ok && (pt[idx - 1].type = dssce_dbtype_from_decl(decl, &pt[idx - 1].size, &pt[idx - 1].prec, &pt[idx - 1].scale, &pt[idx - 1].flags)))
			known[idx] = 1;
	}
	for (int k = 0; k < np; k++) {
		const char *nm = sqlite3_bind_parameter_name(st, k + 1);
		if (nm) snprintf(pt[k].name, sizeof pt[k].name, "%s", nm);
		else snprintf(pt[k].name, sizeof pt[k].name, "@p%d", k + 1);
		if (!known[k + 1]) { pt[k].type = DBTYPE_I4; pt[k].size = 4; pt[k].prec = 10; pt[k].flags = COLFLAG_FIXED; }
	}
	for (int k = 0; k < nins; k++) free(ins_cols[k]);
	free(known);
	free(t);
	*count = np;
	return pt;
}

/* ----------------------------------------------------------------------------------- commands */

typedef struct { int null, len; unsigned char *d; } RawParam;

typedef struct Cmd {
	Pipe *pipe;
	Db *db;
	char *sql;
	sqlite3_stmt *st;
	sqlite3 *st_db;
	PType *pt;
	int npt;
	RawParam *params;
	int nparams;
} Cmd;

static Cmd **g_cmds;
static int g_ncmds;

static Cmd *cmd_of(Pipe *p, int i)
{
	return p && i >= 0 && i < g_ncmds && g_cmds[i] && g_cmds[i]->pipe == p ? g_cmds[i] : NULL;
}

static void cmd_unprepare(Cmd *c)
{
	sqlite3_finalize(c->st);
	c->st = NULL;
	c->st_db = NULL;
	free(c->pt);
	c->pt = NULL;
	c->npt = 0;
}

static void cmd_free_params(Cmd *c)
{
	for (int i = 0; i < c->nparams; i++) free(c->params[i].d);
	free(c->params);
	c->params = NULL;
	c->nparams = 0;
}

static void cmd_release(int i)
{
	Cmd *c = g_cmds[i];
	cmd_unprepare(c);
	cmd_free_params(c);
	free(c->sql);
	free(c);
	g_cmds[i] = NULL;
}

static void db_close(Db *d)
{
	if (!d->db) return;
	for (int i = 0; i < g_ncmds; i++)
		if (g_cmds[i] && g_cmds[i]->st_db == d->db) cmd_unprepare(g_cmds[i]);
	sqlite3_close_v2(d->db);
	d->db = NULL;
	if (dssce_pipe(d->pipe) && dssce_pipe_curdb(d->pipe) == d) dssce_pipe_set_curdb(d->pipe, NULL);
	d->pipe = NULL;
	d->index = -1;
}

/* the pipe closes: its databases and rowsets go with it; its commands keep their text and
   parameters for the next connection (a data adapter reuses its command), until deleted */
void dssce_db_pipe_closed(Pipe *p, int deleting)
{
	for (int i = 0; i < g_ndbs; i++) if (g_dbs[i]->pipe == p) db_close(g_dbs[i]);
	for (int i = 0; i < g_ncmds; i++) if (g_cmds[i] && g_cmds[i]->pipe == p) { if (deleting) cmd_release(i); else cmd_unprepare(g_cmds[i]); }
	for (int i = g_nrowsets - 1; i >= 0; i--) if (g_rowsets[i]->pipe == p) rs_free(g_rowsets[i]);
}

static int new_cmd(Pipe *p)
{
	Cmd *c = calloc(1, sizeof *c);
	c->pipe = p;
	c->db = dssce_pipe_curdb(p);
	g_cmds = realloc(g_cmds, (g_ncmds + 1) * sizeof(Cmd *));
	g_cmds[g_ncmds] = c;
	return g_ncmds++;
}

int SqlCeCmdCreate(void *ph)
{
	int r = -100;
	dssce_lock();
	Pipe *p = dssce_pipe(ph);
	if (p && dssce_pipe_is_open(p)) r = new_cmd(p);
	dssce_unlock();
	return r;
}

int SqlCeCmdRelease(void *ph, int i)
{
	dssce_lock();
	int ok = cmd_of(dssce_pipe(ph), i) != NULL;
	if (ok) cmd_release(i);
	dssce_unlock();
	return ok ? 0 : -1;
}

static void cmd_set_text(Cmd *c, const char *sql)
{
	cmd_unprepare(c);
	free(c->sql);
	c->sql = strdup(sql ? sql : "");
}

int SqlCeCmdSetText(void *ph, int i, const uint16_t *text)
{
	int r = -100;
	dssce_lock();
	Pipe *p = dssce_pipe(ph);
	Cmd *c = cmd_of(p, i);
	if (p && dssce_pipe_is_open(p)) {
		if (!c) { fail(p, E_FAIL, "Invalid command handle."); r = -1; }
		else {
			char *s = dssce_utf8(text);
			cmd_set_text(c, s);
			free(s);
			r = 0;
		}
	}
	dssce_unlock();
	return r;
}

static sqlite3 *cmd_db(Cmd *c)
{
	Db *d = c->db && db_of(c->db) && c->db->db ? c->db : db_of(dssce_pipe_curdb(c->pipe));
	if (d && d->db) c->db = d;
	return d ? d->db : NULL;
}

/* 1 prepared, 0 failed (error set), 2 a statement SQLite can't run that dssce_sql.c ran */
static int cmd_prepare(Cmd *c, int run_special)
{
	sqlite3 *db = cmd_db(c);
	char *err = NULL;
	if (!db) { fail(c->pipe, E_FAIL, "The database is not open."); return 0; }
	if (!c->sql || !*c->sql) { fail(c->pipe, DB_E_ERRORSINCOMMAND, "The command text was not set."); return 0; }
	if (c->st && c->st_db == db) return 1;
	cmd_unprepare(c);
	if (run_special) {
		int s = sqlce_exec_special(db, c->sql, &err);
		if (s == 0) return 2;
		if (s == 1) {
			fail(c->pipe, DB_E_ERRORSINCOMMAND, "%s", err ? err : "The statement failed.");
			free(err);
			return 0;
		}
	}
	char *rw = sqlce_rewrite(db, c->sql);
	const char *sql = rw ? rw : c->sql;
	int rc = sqlite3_prepare_v2(db, sql, -1, &c->st, NULL);
	if (rc != SQLITE_OK) {
		fail(c->pipe, hr_of(rc), "%s", sqlite3_errmsg(db));
		c->st = NULL;
		free(rw);
		return 0;
	}
	if (!c->st) {
		fail(c->pipe, DB_E_ERRORSINCOMMAND, "The command text holds no statement.");
		free(rw);
		return 0;
	}
	c->st_db = db;
	c->pt = infer_params(db, c->st, sql, &c->npt);
	free(rw);
	return 1;
}

int SqlCeCmdPrepare(void *ph, int i)
{
	int r = -100;
	dssce_lock();
	Pipe *p = dssce_pipe(ph);
	Cmd *c = cmd_of(p, i);
	if (p && dssce_pipe_is_open(p)) {
		if (!c) { fail(p, E_FAIL, "Invalid command handle."); r = -1; }
		else r = cmd_prepare(c, 0) == 1 ? 0 : -1;
	}
	dssce_unlock();
	return r;
}

typedef struct { int iCmd, n; RawParam *v; } ParamList;

void *SqlCeParamListNew(int iCmd)
{
	ParamList *l = calloc(1, sizeof *l);
	l->iCmd = iCmd;
	dssce_reg_add(l, K_PARAMLIST);
	return l;
}

static void add_param(RawParam **v, int *n, const unsigned char *d, int len, unsigned status)
{
	*v = realloc(*v, (*n + 1) * sizeof(RawParam));
	RawParam *r = &(*v)[(*n)++];
	r->null = status == 3 || !d;
	r->len = r->null || len < 0 ? 0 : len;
	r->d = malloc(r->len + 1);
	if (r->len) memcpy(r->d, d, r->len);
}

int SqlCeParamListAdd(void *h, const unsigned char *d, int len, unsigned status, int maxLen)
{
	(void)maxLen;
	dssce_lock();
	ParamList *l = dssce_reg_has(h, K_PARAMLIST) ? h : NULL;
	if (l) add_param(&l->v, &l->n, d, len, status);
	dssce_unlock();
	return l ? l->n : 0;
}

int SqlCeParamListSet(void *ph, void *h)
{
	int r = -100;
	dssce_lock();
	Pipe *p = dssce_pipe(ph);
	ParamList *l = dssce_reg_has(h, K_PARAMLIST) ? h : NULL;
	if (p && dssce_pipe_is_open(p)) {
		Cmd *c = l ? cmd_of(p, l->iCmd) : NULL;
		if (!c) { fail(p, E_FAIL, "Invalid command handle."); r = -1; }
		else {
			cmd_free_params(c);
			c->params = l->v;
			c->nparams = l->n;
			l->v = NULL;
			l->n = 0;
			r = 0;
		}
	}
	dssce_unlock();
	return r;
}

void *SqlCeParamListDelete(void *h)
{
	dssce_lock();
	if (dssce_reg_has(h, K_PARAMLIST)) {
		ParamList *l = h;
		dssce_reg_del(l);
		for (int i = 0; i < l->n; i++) free(l->v[i].d);
		free(l->v);
		free(l);
	}
	dssce_unlock();
	return NULL;
}

/* prepare, bind the parameters by their inferred types, run; the rows become a rowset */
static Rowset *cmd_run(Cmd *c, int *hr)
{
	int rc;
	*hr = 0;
	int pr = cmd_prepare(c, 1);
	if (pr == 0) { *hr = g_last_hr; return NULL; }
	if (pr == 2) { Rowset *r = rs_new(c->pipe, c->db, 0); r->affected = 0; return r; }
	sqlite3_reset(c->st);
	sqlite3_clear_bindings(c->st);
	for (int i = 0; i < c->nparams && i < c->npt; i++)
		bind_ole(c->st, i + 1, c->pt[i].type, c->params[i].d, c->params[i].len, c->params[i].null);
	Rowset *r = rs_from_stmt(c->pipe, c->db, c->st, &rc);
	if (rc != SQLITE_OK) {
		fail(c->pipe, hr_of(rc), "%s", sqlite3_errmsg(c->st_db));
		*hr = hr_of(rc);
		rs_free(r);
		r = NULL;
	}
	sqlite3_reset(c->st);
	return r;
}

int SqlCeCmdExec(void *ph, int i, int *affected)
{
	int hr = -100;
	dssce_lock();
	Pipe *p = dssce_pipe(ph);
	Cmd *c = cmd_of(p, i);
	if (affected) *affected = 0;
	if (p && dssce_pipe_is_open(p)) {
		if (!c) { fail(p, E_FAIL, "Invalid command handle."); hr = E_FAIL; }
		else {
			Rowset *r = cmd_run(c, &hr);
			if (r) {
				if (affected) *affected = r->affected;
				rs_free(r);
			}
		}
	}
	dssce_unlock();
	return hr;
}

void *SqlCeCmdExecRowset(void *ph, int i, int nCursor)
{
	(void)nCursor;
	Rowset *r = NULL;
	dssce_lock();
	Pipe *p = dssce_pipe(ph);
	Cmd *c = cmd_of(p, i);
	if (p && dssce_pipe_is_open(p)) {
		int hr = E_FAIL;
		if (!c) fail(p, E_FAIL, "Invalid command handle.");
		else r = cmd_run(c, &hr);
		if (!r) { r = rs_new(p, c ? c->db : NULL, 0); r->hr = hr; }
		r->iIndex = i;
	}
	dssce_unlock();
	return r;
}

int SqlCeCmdGetParamInfo(void *ph, int i)
{
	int r = -100;
	dssce_lock();
	Pipe *p = dssce_pipe(ph);
	Cmd *c = cmd_of(p, i);
	if (p && dssce_pipe_is_open(p)) {
		if (!c) { fail(p, E_FAIL, "Invalid command handle."); r = -1; }
		else if (cmd_prepare(c, 0) != 1) { dssce_queue(p, CMD_FAIL, NULL, 0); r = 0; }   /* answered Fail, error kept */
		else {
			Buf b = { 0 };
			buf_i32(&b, c->npt);
			for (int k = 0; k < c->npt; k++) {
				PType *t = &c->pt[k];
				buf_i32(&b, (t->flags & (COLFLAG_FIXED | COLFLAG_LONG)) | COLFLAG_MAYBENULL);
				buf_i32(&b, k + 1);
				buf_i32(&b, 0);
				buf_i32(&b, 0);
				buf_i32(&b, t->size);
				buf_i16(&b, t->type);
				buf_put(&b, &t->prec, 1);
				buf_put(&b, &t->scale, 1);
				buf_str(&b, t->name);
			}
			dssce_queue(p, 414, b.d, b.len);
			free(b.d);
			r = 0;
		}
	}
	dssce_unlock();
	return r;
}

/* The older command API: a local command object, run on the device at SqlCmdExecute. */
typedef struct {
	int iIndex, bImmediate, bRowset, bPrepare, bHasText;
} SQLCOMMAND;

typedef struct {
	SQLCOMMAND props;
	char *sql;
	RawParam *v;
	int n;
} SqlCmd;

static void *sqlcmd_new(SQLCOMMAND *props, const uint16_t *text)
{
	SqlCmd *c = calloc(1, sizeof *c);
	if (props) { c->props = *props; if (text) props->bHasText = 1; }
	else c->props.iIndex = -1;
	c->sql = dssce_utf8(text);
	dssce_reg_add(c, K_SQLCMD);
	return c;
}

void *SqlCmdNew(SQLCOMMAND *props) { return sqlcmd_new(props, NULL); }
void *SqlCmdNewText(SQLCOMMAND *props, const uint16_t *text) { return sqlcmd_new(props, text); }

int SqlCmdAddParam(void *h, const unsigned char *d, int len, unsigned status, int maxLen)
{
	(void)maxLen;
	dssce_lock();
	SqlCmd *c = dssce_reg_has(h, K_SQLCMD) ? h : NULL;
	if (c) add_param(&c->v, &c->n, d, len, status);
	dssce_unlock();
	return c ? c->n : 0;
}

void SqlCmdDelete(void *h)
{
	dssce_lock();
	if (dssce_reg_has(h, K_SQLCMD)) {
		SqlCmd *c = h;
		dssce_reg_del(c);
		for (int i = 0; i < c->n; i++) free(c->v[i].d);
		free(c->v);
		free(c->sql);
		free(c);
	}
	dssce_unlock();
}

void *SqlCmdExecute(void *ph, void *h, int *err)
{
	Rowset *r = NULL;
	dssce_lock();
	Pipe *p = dssce_pipe(ph);
	SqlCmd *sc = dssce_reg_has(h, K_SQLCMD) ? h : NULL;
	if (err) *err = 0;
	if (!p || !dssce_pipe_is_open(p)) { if (err) *err = 110; }
	else if (!sc) { if (err) *err = 900; }
	else {
		int i = sc->props.iIndex, hr = E_FAIL;
		Cmd *c = cmd_of(p, i);
		if (!c) { i = new_cmd(p); c = g_cmds[i]; }
		if (sc->sql) cmd_set_text(c, sc->sql);
		cmd_free_params(c);
		for (int k = 0; k < sc->n; k++) add_param(&c->params, &c->nparams, sc->v[k].d, sc->v[k].len, sc->v[k].null ? 3 : 0);
		r = cmd_run(c, &hr);
		if (!r) { r = rs_new(p, c->db, 0); r->hr = hr; }
		if (!sc->props.bRowset && r->ncols) {          /* a non-query keeps only its count */
			int affected = r->affected;
			rs_free_rows(r);
			r->affected = affected;
		}
		r->iIndex = i;
		if (sc->props.bImmediate) { cmd_release(i); r->iIndex = -1; }
	}
	dssce_unlock();
	return r;
}

void SqlCmdDestroy(void *ph, int i)
{
	dssce_lock();
	if (cmd_of(dssce_pipe(ph), i)) cmd_release(i);
	dssce_unlock();
}

/* ------------------------------------------------------------------------- rowset exports */

typedef struct { int hr, iIndex, nType, nColumns, nIndexColumns; } RowsetInfo;

typedef struct {
	uint16_t strName[129];
	uint32_t nOffset, iOrdinal, dwFlags, ulColumnSize;
	uint16_t wType, wBlobType;
	uint8_t bPrecision, bScale;
} COLUMNINFO;

typedef struct { uint32_t dbStatus; int32_t nLength; uint32_t nOffset; } COLUMNDATA;

BOOL RowsetGetInfo(void *h, RowsetInfo *info)
{
	dssce_lock();
	Rowset *r = rs_of(h);
	if (info) {
		memset(info, 0, sizeof *info);
		info->hr = E_FAIL;
		info->iIndex = -1;
		if (r) {
			info->hr = r->hr;
			info->iIndex = r->iIndex;
			info->nType = r->nType;
			info->nColumns = r->ncols;
			info->nIndexColumns = r->nidx;
		}
	}
	dssce_unlock();
	return r && info;
}

int RowsetGetResult(void *h)
{
	dssce_lock();
	Rowset *r = rs_of(h);
	int hr = r ? r->hr : E_FAIL;
	dssce_unlock();
	return hr;
}

static void fill_colinfo(COLUMNINFO *ci, const Col *c)
{
	memset(ci, 0, sizeof *ci);
	dssce_put_wstr(ci->strName, 129, c->name);
	ci->iOrdinal = c->ordinal;
	ci->dwFlags = c->flags;
	ci->ulColumnSize = c->size;
	ci->wType = ci->wBlobType = c->type;
	ci->bPrecision = c->prec;
	ci->bScale = c->scale;
}

uint32_t GetColumnInfo(void *h, COLUMNINFO *ci, int n)
{
	int k = 0;
	dssce_lock();
	Rowset *r = rs_of(h);
	for (; ci && k < n; k++) {
		if (r && k < r->ncols) fill_colinfo(&ci[k], &r->cols[k]);
		else if (r && k < r->ncols + r->nidx) fill_colinfo(&ci[k], &r->idx[k - r->ncols]);
		else memset(&ci[k], 0, sizeof *ci);
	}
	dssce_unlock();
	return r ? k : 0;
}

static BOOL col_data(Rowset *r, int ord, COLUMNDATA *cd)
{
	Val *v = r ? rs_val(r, ord) : NULL;
	if (cd) memset(cd, 0, sizeof *cd);
	if (!v || !cd) return 0;
	cd->dbStatus = v->null ? 3 : 0;
	cd->nLength = v->len;
	return 1;
}

static BOOL col_value(Rowset *r, int ord, unsigned char *buf, int n)
{
	Val *v = r ? rs_val(r, ord) : NULL;
	if (!v || !buf) return 0;
	if (n > 0 && v->len) memcpy(buf, v->d, n < v->len ? n : v->len);
	return 1;
}

BOOL GetColumnDataI(void *h, int ord, COLUMNDATA *cd)
{
	dssce_lock();
	BOOL ok = col_data(rs_get(h), ord, cd);
	dssce_unlock();
	return ok;
}

BOOL GetColumnDataN(void *h, const uint16_t *name, COLUMNDATA *cd)
{
	dssce_lock();
	Rowset *r = rs_get(h);
	BOOL ok = col_data(r, r ? rs_ord_by_name(r, name) : -1, cd);
	dssce_unlock();
	return ok;
}

BOOL GetColumnValueI(void *h, int ord, unsigned char *buf, int n)
{
	dssce_lock();
	BOOL ok = col_value(rs_get(h), ord, buf, n);
	dssce_unlock();
	return ok;
}

BOOL GetColumnValueN(void *h, const uint16_t *name, unsigned char *buf, int n)
{
	dssce_lock();
	Rowset *r = rs_get(h);
	BOOL ok = col_value(r, r ? rs_ord_by_name(r, name) : -1, buf, n);
	dssce_unlock();
	return ok;
}

int GetColumnLenI(void *h, int ord)
{
	dssce_lock();
	Rowset *r = rs_get(h);
	Val *v = r ? rs_val(r, ord) : NULL;
	int len = v ? v->len : -1;
	dssce_unlock();
	return len;
}

BOOL GetColumnNo(void *h, const uint16_t *name, int *ord)
{
	dssce_lock();
	Rowset *r = rs_of(h);
	int o = r ? rs_ord_by_name(r, name) : -1;
	if (ord) *ord = o;
	dssce_unlock();
	return o >= 0;
}

int GetRowCount(void *h)
{
	dssce_lock();
	Rowset *r = rs_get(h);
	int n = !r ? 0 : r->ncols ? r->nrows : r->affected;
	dssce_unlock();
	return n;
}

/* move the cursor to row i (or none); later GetRows start at the current row */
static BOOL rs_move(void *ph, void *h, int i, int rel)
{
	dssce_lock();
	Rowset *r = rs_get(h);
	BOOL ok = 0;
	(void)ph;
	if (r) {
		if (rel) i += r->cur >= 0 ? r->cur : r->past_end ? r->nrows : -1;
		ok = i >= 0 && i < r->nrows;
		r->past_end = i >= r->nrows;
		rs_setcur(r, i);
		r->next_fetch = ok ? i : r->nrows;
	}
	dssce_unlock();
	return ok;
}

BOOL MoveFirst(void *ph, void *h) { return rs_move(ph, h, 0, 0); }
BOOL MoveLast(void *ph, void *h)
{
	dssce_lock();
	Rowset *r = rs_get(h);
	BOOL ok = rs_move(ph, h, r ? r->nrows - 1 : -1, 0);
	dssce_unlock();
	return ok;
}
BOOL MoveNext(void *ph, void *h) { return rs_move(ph, h, 1, 1); }
BOOL MovePrev(void *ph, void *h) { return rs_move(ph, h, -1, 1); }
BOOL MoveRel(void *ph, void *h, int off) { return rs_move(ph, h, off, 1); }

BOOL GetRows(void *ph, void *h, int n)
{
	(void)ph;
	dssce_lock();
	Rowset *r = rs_get(h);
	if (r) {
		int start = r->next_fetch < 0 ? 0 : r->next_fetch;
		r->buf_pos = start;
		r->buf_end = n < 0 ? start : start + n > r->nrows ? r->nrows : start + n;
		if (r->buf_end < start) r->buf_end = start;
		r->next_fetch = r->buf_end;
		r->fetched = 1;
	}
	dssce_unlock();
	return r != NULL;
}

BOOL GetAllRows(void *ph, void *h)
{
	dssce_lock();
	Rowset *r = rs_get(h);
	if (r) r->next_fetch = 0;
	BOOL ok = r && GetRows(ph, h, r->nrows);
	dssce_unlock();
	return ok;
}

int GetNextRow(void *ph, void *h)
{
	dssce_lock();
	Rowset *r = rs_get(h);
	int rc = -1;
	if (r) {
		if (!r->fetched) GetAllRows(ph, h);
		if (r->buf_pos < r->buf_end) { rs_setcur(r, r->buf_pos++); rc = 0; }
		else rc = 1;
	}
	dssce_unlock();
	return rc;
}

BOOL RowsetClose(void *ph, void *h)
{
	(void)ph;
	dssce_lock();
	Rowset *r = rs_of(h);
	if (r) rs_free(r);
	dssce_unlock();
	return r != NULL;
}

/* the OLE DB columns rowset of a rowset: one row per column, the bookmark with a NULL name */
void *GetSchemaRowset(void *ph, void *h, int *err)
{
	static const struct { const char *name; unsigned short type; unsigned size; } sc[13] = {
		{ "DBCOLUMN_IDNAME", DBTYPE_WSTR, 128 }, { "DBCOLUMN_GUID", DBTYPE_GUID, 16 },
		{ "DBCOLUMN_PROPID", DBTYPE_UI4, 4 }, { "DBCOLUMN_NAME", DBTYPE_WSTR, 128 },
		{ "DBCOLUMN_NUMBER", DBTYPE_UI4, 4 }, { "DBCOLUMN_TYPE", DBTYPE_UI2, 2 },
		{ "DBCOLUMN_TYPEINFO", DBTYPE_BYTES, 8 }, { "DBCOLUMN_COLUMNSIZE", DBTYPE_UI4, 4 },
		{ "DBCOLUMN_PRECISION", DBTYPE_UI2, 2 }, { "DBCOLUMN_SCALE", DBTYPE_I2, 2 },
		{ "DBCOLUMN_FLAGS", DBTYPE_UI4, 4 }, { "DBCOLUMN_BASECOLUMNNAME", DBTYPE_WSTR, 128 },
		{ "DBCOLUMN_BASETABLENAME", DBTYPE_WSTR, 128 } };
	Rowset *s = NULL;
	if (err) *err = 0;
	dssce_lock();
	Pipe *p = dssce_pipe(ph);
	Rowset *r = rs_of(h);
	if (!p || !dssce_pipe_is_open(p) || !r) { if (err) *err = E_FAIL; goto out; }
	s = rs_new(p, r->db, 13);
	for (int i = 0; i < 13; i++) {
		Col *c = &s->cols[i];
		snprintf(c->name, sizeof c->name, "%s", sc[i].name);
		c->type = sc[i].type;
		c->size = sc[i].size;
		c->ordinal = i + 1;
		c->flags = COLFLAG_NULLABLE | COLFLAG_MAYBENULL | (c->type == DBTYPE_WSTR || c->type == DBTYPE_BYTES ? 0 : COLFLAG_FIXED);
	}
	s->nrows = r->ncols;
	s->rows = calloc((size_t)r->ncols * 13 + 1, sizeof(Val));
	for (int k = 0; k < r->ncols; k++) {
		Col *c = &r->cols[k];
		Val *v = &s->rows[k * 13];
		int units, isbm = r->bookmark && k == 0;
		uint32_t u;
		uint16_t w;
		int16_t i2;
		for (int i = 0; i < 13; i++) v[i].null = 1;
		if (!isbm) {
			uint16_t *name = dssce_utf16n(c->name, strlen(c->name), &units);
			set_val(&v[3], name, units * 2);
			free(name);
		}
		u = c->ordinal; set_val(&v[4], &u, 4);
		w = c->type; set_val(&v[5], &w, 2);
		u = c->size; set_val(&v[7], &u, 4);
		w = c->prec; set_val(&v[8], &w, 2);
		i2 = c->scale; set_val(&v[9], &i2, 2);
		u = c->flags; set_val(&v[10], &u, 4);
		for (int i = 11; i < 13; i++) {
			const char *t = isbm ? "" : i == 11 ? c->bcol : c->btable;
			uint16_t *x = dssce_utf16n(t ? t : "", t ? strlen(t) : 0, &units);
			set_val(&v[i], x, units * 2);
			free(x);
		}
	}
out:
	dssce_unlock();
	return s;
}

/* ------------------------------------------------------------- transactions and table list */

int dssce_db_write(Pipe *p, int code)
{
	static const char *sql[3] = { "BEGIN", "COMMIT", "ROLLBACK" };
	sqlite3 *db = dssce_pipe_db(p);
	if (code == 520) {
		unsigned char *out = NULL;
		int len = 0;
		if (!db) { fail(p, E_FAIL, "The database is not open."); dssce_queue(p, CMD_FAIL, NULL, 0); return 1; }
		sqlce_table_list(db, &out, &len);
		dssce_queue(p, 521, out, len);
		free(out);
		return 1;
	}
	if (code < 600 || code > 602) return 0;
	if (!db) fail(p, E_FAIL, "The database is not open.");
	else if (sqlite3_exec(db, sql[code - 600], NULL, NULL, NULL) != SQLITE_OK) fail(p, E_FAIL, "%s", sqlite3_errmsg(db));
	else { dssce_queue(p, CMD_OK, NULL, 0); return 1; }
	dssce_queue(p, CMD_ERROROCCURRED, NULL, 0);
	return 1;
}

/* ------------------------------------------------------------------------------ table rowsets */

#define DB_E_NOINDEX        ((int)0x80040E35)
#define DB_E_BADBOOKMARK    ((int)0x80040E0E)
enum { DBSEEK_FIRSTEQ = 1, DBSEEK_LASTEQ = 2, DBSEEK_AFTEREQ = 4, DBSEEK_AFTER = 8, DBSEEK_BEFOREEQ = 0x10, DBSEEK_BEFORE = 0x20 };

/* the SQLite connection of a rowset's database, NULL once that is closed or deleted */
static sqlite3 *rs_sqlite(Rowset *r) { return db_of(r->db) ? r->db->db : NULL; }

static void tbl_reload(Rowset *r)
{
	sqlite3 *db = rs_sqlite(r);
	sqlite3_stmt *st;
	Buf q = { 0 };
	char *part;
	int cap = 0, n = 0;
	rs_free_rows(r);
	free(r->rowids);
	r->rowids = NULL;
	r->dirty = 0;
	buf_put(&q, "SELECT rowid", 12);
	for (int i = 1; i < r->ncols; i++) {
		part = sqlite3_mprintf(", \"%w\"", r->cols[i].name);
		buf_put(&q, part, strlen(part));
		sqlite3_free(part);
	}
	part = sqlite3_mprintf(" FROM \"%w\" ORDER BY %s rowid", r->table, r->order);
	buf_put(&q, part, strlen(part) + 1);
	sqlite3_free(part);
	if (db && sqlite3_prepare_v2(db, (char *)q.d, -1, &st, NULL) == SQLITE_OK) {
		while (sqlite3_step(st) == SQLITE_ROW) {
			if (n == cap) {
				cap = cap ? cap * 2 : 64;
				r->rows = realloc(r->rows, (size_t)cap * r->ncols * sizeof(Val));
				r->rowids = realloc(r->rowids, cap * sizeof(sqlite3_int64));
			}
			Val *row = &r->rows[(size_t)n * r->ncols];
			memset(row, 0, r->ncols * sizeof(Val));
			r->rowids[n] = sqlite3_column_int64(st, 0);
			int32_t bm = (int32_t)r->rowids[n];
			set_val(&row[0], &bm, 4);
			for (int i = 1; i < r->ncols; i++) to_ole(&row[i], sqlite3_column_value(st, i), &r->cols[i]);
			n++;
		}
		sqlite3_finalize(st);
	}
	free(q.d);
	r->nrows = n;
	int cur = -1;
	for (int i = 0; i < n && r->cur_rowid >= 0; i++) if (r->rowids[i] == r->cur_rowid) { cur = i; break; }
	rs_setcur(r, cur);
}

static void col_from_decl(Col *c, const char *name, const char *decl, int notnull, int pk)
{
	snprintf(c->name, sizeof c->name, "%s", name);
	c->type = dssce_dbtype_from_decl(decl, &c->size, &c->prec, &c->scale, &c->flags);
	if (!c->type) { c->type = DBTYPE_WSTR; c->size = 4000; }
	c->flags |= COLFLAG_WRITE | (notnull ? 0 : COLFLAG_NULLABLE | COLFLAG_MAYBENULL) | (pk ? COLFLAG_KEY : 0);
}

/* a table rowset: I4 bookmark (rowid) at ordinal 0, columns 1..n, the index's key columns after */
void *TableOpen(void *ph, const uint16_t *table, const uint16_t *index, int *err)
{
	Rowset *r = NULL;
	sqlite3_stmt *st;
	char *t = dssce_utf8(table), *ix = dssce_utf8(index), *q;
	if (err) *err = 0;
	dssce_lock();
	Pipe *p = dssce_pipe(ph);
	Db *d = p ? db_of(dssce_pipe_curdb(p)) : NULL;
	if (!p || !dssce_pipe_is_open(p)) { if (err) *err = E_FAIL; goto out; }
	if (!d || !d->db) { fail(p, E_FAIL, "The database is not open."); if (err) *err = E_FAIL; goto out; }
	Col *cols = calloc(1025, sizeof(Col));
	int nc = 1, npk = 0, pkcol[1024];
	q = sqlite3_mprintf("PRAGMA table_info(\"%w\")", t ? t : "");
	if (sqlite3_prepare_v2(d->db, q, -1, &st, NULL) == SQLITE_OK) {
		while (sqlite3_step(st) == SQLITE_ROW && nc < 1025) {
			int pk = sqlite3_column_int(st, 5);
			col_from_decl(&cols[nc], (const char *)sqlite3_column_text(st, 1), (const char *)sqlite3_column_text(st, 2), sqlite3_column_int(st, 3) || pk, pk);
			cols[nc].ordinal = nc;
			cols[nc].btable = strdup(t);
			cols[nc].bcol = strdup(cols[nc].name);
			if (pk > 0 && pk <= 1024) { pkcol[pk - 1] = nc; if (pk > npk) npk = pk; }
			nc++;
		}
		sqlite3_finalize(st);
	}
	sqlite3_free(q);
	if (nc == 1) {
		fail(p, DB_E_NOTABLE, "The specified table does not exist. [ %s ]", t ? t : "");
		if (err) *err = DB_E_NOTABLE;
		free(cols);
		goto out;
	}
	/* the index's key columns (an index of the table, or the primary key by its PK name) */
	int kcol[1024], kdesc[1024], nk = 0;
	if (ix && *ix) {
		q = sqlite3_mprintf("SELECT x.cid, x.desc FROM pragma_index_list(%Q) l, pragma_index_xinfo(l.name) x "
			"WHERE l.name = %Q COLLATE NOCASE AND x.key ORDER BY x.seqno", t, ix);
		if (sqlite3_prepare_v2(d->db, q, -1, &st, NULL) == SQLITE_OK) {
			while (sqlite3_step(st) == SQLITE_ROW && nk < 1024) {
				kcol[nk] = sqlite3_column_int(st, 0) + 1;
				kdesc[nk++] = sqlite3_column_int(st, 1);
			}
			sqlite3_finalize(st);
		}
		sqlite3_free(q);
		if (!nk && npk && !strncasecmp(ix, "PK", 2))
			for (nk = 0; nk < npk; nk++) { kcol[nk] = pkcol[nk]; kdesc[nk] = 0; }
		if (!nk) {
			fail(p, DB_E_NOINDEX, "The specified index does not exist. [ %s ]", ix);
			if (err) *err = DB_E_NOINDEX;
			for (int i = 1; i < nc; i++) { free(cols[i].btable); free(cols[i].bcol); }
			free(cols);
			goto out;
		}
	}
	r = rs_new(p, d, nc);
	memcpy(r->cols, cols, nc * sizeof(Col));
	free(cols);
	r->cols[0].type = DBTYPE_I4;
	r->cols[0].size = 4;
	r->cols[0].prec = 10;
	/* DBCOLUMNFLAGS_ISBOOKMARK; nullable, since a row added to a filled DataTable has none yet */
	r->cols[0].flags = 0x1 | COLFLAG_FIXED | COLFLAG_NULLABLE | COLFLAG_MAYBENULL;
	r->bookmark = 1;
	r->nType = RS_TABLE;
	r->iIndex = 0;
	r->table = strdup(t);
	r->nidx = nk;
	r->idx = calloc(nk + 1, sizeof(Col));
	r->keys = calloc(nk + 1, sizeof(Val));
	Buf ob = { 0 };
	for (int k = 0; k < nk; k++) {
		r->idx[k] = r->cols[kcol[k]];
		r->idx[k].btable = r->idx[k].bcol = NULL;
		char *part = sqlite3_mprintf("\"%w\"%s, ", r->cols[kcol[k]].name, kdesc[k] ? " DESC" : "");
		buf_put(&ob, part, strlen(part));
		sqlite3_free(part);
	}
	buf_put(&ob, "", 1);
	r->order = (char *)ob.d;
	r->wbuf = calloc(nc, sizeof(Val));
	r->wset = calloc(nc, sizeof(int));
	r->cur_rowid = -1;
	tbl_reload(r);
out:
	dssce_unlock();
	free(t);
	free(ix);
	return r;
}

static Rowset *tbl_of(void *h) { Rowset *r = rs_of(h); return r && r->table ? r : NULL; }

BOOL TableIgnore(void *h)
{
	dssce_lock();
	Rowset *r = tbl_of(h);
	for (int i = 0; r && i < r->ncols; i++) { set_null(&r->wbuf[i]); r->wset[i] = 0; }
	dssce_unlock();
	return r != NULL;
}

BOOL SetColumnValueI(void *h, int ord, const unsigned char *d, int n)
{
	dssce_lock();
	Rowset *r = tbl_of(h);
	int ok = r && ord >= 1 && ord < r->ncols && (d || n <= 0);
	if (ok) { set_val(&r->wbuf[ord], d, n > 0 ? n : 0); r->wset[ord] = 1; }
	dssce_unlock();
	return ok;
}

/* the byte length of a column's pending value: a shorter one cuts it, a longer one pads it with zeros */
BOOL SetColumnLenN(void *h, const uint16_t *name, int n)
{
	dssce_lock();
	Rowset *r = tbl_of(h);
	int ord = r ? rs_ord_by_name(r, name) : -1;
	int ok = r && ord >= 1 && ord < r->ncols && n >= 0;
	if (ok) {
		Val *v = &r->wbuf[ord];
		v->d = realloc(v->d, n + 1);
		if (n > v->len) memset(v->d + v->len, 0, n - v->len);
		v->len = n;
		v->null = 0;
		r->wset[ord] = 1;
	}
	dssce_unlock();
	return ok;
}

int SetColumnStatusI(void *h, int ord, int status)
{
	dssce_lock();
	Rowset *r = tbl_of(h);
	int ok = r && ord >= 1 && ord < r->ncols;
	if (ok && status == 3) { set_null(&r->wbuf[ord]); r->wset[ord] = 1; }
	else if (ok && status == 0xD) r->wset[ord] = 0;       /* DBSTATUS_S_DEFAULT */
	dssce_unlock();
	return ok;
}

int RowsetCopyColumnI(void *src, int sord, void *tgt, int tord)
{
	dssce_lock();
	Rowset *s = rs_get(src), *t = tbl_of(tgt);
	Val *v = s ? rs_val(s, sord) : NULL;
	int ok = v && t && tord >= 1 && tord < t->ncols;
	if (ok) {
		if (v->null) set_null(&t->wbuf[tord]); else set_val(&t->wbuf[tord], v->d, v->len);
		t->wset[tord] = 1;
	}
	dssce_unlock();
	return ok;
}

/* run an INSERT (rowid < 0) or an UPDATE of the row with that rowid from the write buffer */
static int tbl_write(Rowset *r, sqlite3_int64 rowid)
{
	sqlite3 *db = rs_sqlite(r);
	sqlite3_stmt *st;
	Buf q = { 0 }, v = { 0 };
	char *part;
	int n = 0, rc;
	if (!db) { fail(r->pipe, E_FAIL, "The database is not open."); return 0; }
	part = rowid < 0 ? sqlite3_mprintf("INSERT INTO \"%w\" (", r->table) : sqlite3_mprintf("UPDATE \"%w\" SET ", r->table);
	buf_put(&q, part, strlen(part));
	sqlite3_free(part);
	for (int i = 1; i < r->ncols; i++) {
		if (!r->wset[i]) continue;
		part = sqlite3_mprintf(rowid < 0 ? "%s\"%w\"" : "%s\"%w\" = ?", n ? ", " : "", r->cols[i].name);
		buf_put(&q, part, strlen(part));
		sqlite3_free(part);
		buf_put(&v, n ? ", ?" : "?", n ? 3 : 1);
		n++;
	}
	if (rowid < 0) {
		if (n) { buf_put(&q, ") VALUES (", 10); buf_put(&q, v.d, v.len); buf_put(&q, ")", 1); }
		else { q.len = 0; part = sqlite3_mprintf("INSERT INTO \"%w\" DEFAULT VALUES", r->table); buf_put(&q, part, strlen(part)); sqlite3_free(part); }
	} else {
		if (!n) { free(q.d); free(v.d); return 1; }
		part = sqlite3_mprintf(" WHERE rowid = %lld", (long long)rowid);
		buf_put(&q, part, strlen(part));
		sqlite3_free(part);
	}
	buf_put(&q, "", 1);
	free(v.d);
	char *rw = sqlce_rewrite(db, (char *)q.d);
	rc = sqlite3_prepare_v2(db, rw ? rw : (char *)q.d, -1, &st, NULL);
	free(rw);
	free(q.d);
	if (rc == SQLITE_OK) {
		for (int i = 1, k = 1; i < r->ncols; i++)
			if (r->wset[i]) { bind_ole(st, k++, r->cols[i].type, r->wbuf[i].d, r->wbuf[i].len, r->wbuf[i].null); }
		rc = sqlite3_step(st);
		sqlite3_finalize(st);
		if (rc == SQLITE_DONE) rc = SQLITE_OK;
	}
	if (rc != SQLITE_OK) { fail(r->pipe, hr_of(rc), "%s", sqlite3_errmsg(db)); return 0; }
	if (rowid >= 0 && !sqlite3_changes(db)) { fail(r->pipe, DB_E_BADBOOKMARK, "There is no current row."); return 0; }
	r->cur_rowid = rowid < 0 ? sqlite3_last_insert_rowid(db) : rowid;
	r->dirty = 1;
	for (int i = 0; i < g_nrowsets; i++)
		if (g_rowsets[i]->table && g_rowsets[i]->db == r->db && !strcasecmp(g_rowsets[i]->table, r->table)) g_rowsets[i]->dirty = 1;
	return 1;
}

/* Defer: one reply per row, queued before the call returns (10, or 31 with the error) */
static void report(Rowset *r, int ok, int mode)
{
	if (mode != 1) return;
	if (ok) { dssce_queue(r->pipe, CMD_OK, NULL, 0); return; }
	int len, hr = g_last_hr;
	char *msg = dssce_take_error(r->pipe, &hr);
	unsigned char *e = dssce_error_payload(hr, msg ? msg : "The row was not written.", 0, &len);
	dssce_queue(r->pipe, CMD_OLEDBERROR, e, len);
	free(e);
	free(msg);
}

BOOL TableInsert(void *ph, void *h, int mode)
{
	dssce_lock();
	Rowset *r = dssce_pipe(ph) ? tbl_of(h) : NULL;
	int ok = r && tbl_write(r, -1);
	if (r) report(r, ok, mode);
	dssce_unlock();
	return ok;
}

static int tbl_current(Rowset *r)
{
	if (r->dirty) tbl_reload(r);
	if (r->cur < 0) fail(r->pipe, DB_E_BADBOOKMARK, "There is no current row.");
	return r->cur >= 0;
}

BOOL TableUpdate(void *ph, void *h, int mode)
{
	dssce_lock();
	Rowset *r = dssce_pipe(ph) ? tbl_of(h) : NULL;
	int ok = r && tbl_current(r) && tbl_write(r, r->cur_rowid);
	if (r) report(r, ok, mode);
	dssce_unlock();
	return ok;
}

BOOL SetRowData(void *ph, void *h, int code, BOOL okFail)
{
	(void)code; (void)okFail;
	return TableUpdate(ph, h, 0);
}

BOOL TableDelete(void *ph, void *h)
{
	dssce_lock();
	Rowset *r = dssce_pipe(ph) ? tbl_of(h) : NULL;
	int ok = r && tbl_current(r) && rs_sqlite(r);
	if (ok) {
		sqlite3 *db = rs_sqlite(r);
		char *q = sqlite3_mprintf("DELETE FROM \"%w\" WHERE rowid = %lld", r->table, (long long)r->cur_rowid);
		ok = sqlite3_exec(db, q, NULL, NULL, NULL) == SQLITE_OK;
		sqlite3_free(q);
		if (!ok) fail(r->pipe, hr_of(sqlite3_errcode(db)), "%s", sqlite3_errmsg(db));
		else if (!sqlite3_changes(db)) { ok = 0; fail(r->pipe, DB_E_BADBOOKMARK, "There is no current row."); }
		else {
			r->cur_rowid = -1;
			for (int i = 0; i < g_nrowsets; i++)
				if (g_rowsets[i]->table && g_rowsets[i]->db == r->db && !strcasecmp(g_rowsets[i]->table, r->table)) g_rowsets[i]->dirty = 1;
		}
	}
	dssce_unlock();
	return ok;
}

/* read the current row again from the table */
BOOL GetRowData(void *ph, void *h, int code)
{
	(void)code;
	dssce_lock();
	Rowset *r = dssce_pipe(ph) ? tbl_of(h) : NULL;
	if (r) r->dirty = 1;
	int ok = r && tbl_current(r);
	dssce_unlock();
	return ok;
}

/* a failed MoveBook leaves no current row; a table's rows are read again first, so the bookmark
   of a row deleted behind the rowset is not found */
BOOL MoveBook(void *ph, void *h, uint32_t bm)
{
	(void)ph;
	dssce_lock();
	Rowset *r = rs_of(h);
	int i = -1;
	if (r && r->table) tbl_reload(r);
	for (int k = 0; r && r->rowids && k < r->nrows; k++) if ((uint32_t)r->rowids[k] == bm) { i = k; break; }
	if (r) { rs_setcur(r, i); r->next_fetch = i >= 0 ? i : r->nrows; }
	dssce_unlock();
	return i >= 0;
}

int SetSeekValueI(void *h, int k, const unsigned char *d, int n)
{
	dssce_lock();
	Rowset *r = tbl_of(h);
	int ok = r && k >= 0 && k < r->nidx;
	if (ok) {
		set_val(&r->keys[k], d, n > 0 ? n : 0);
		if (k + 1 > r->nkeys) r->nkeys = k + 1;
		r->next_key = k + 1;
	}
	dssce_unlock();
	return ok;
}

int SetSeekStatusI(void *h, uint32_t status)
{
	dssce_lock();
	Rowset *r = tbl_of(h);
	int ok = r && r->next_key < r->nidx;
	if (ok) {
		if (status == 3) set_null(&r->keys[r->next_key]);
		r->next_key++;
		if (r->next_key > r->nkeys) r->nkeys = r->next_key;
	}
	dssce_unlock();
	return ok;
}

/* find the row by the key values set, in index order; 1 found and current */
int Seek(void *ph, void *h, uint32_t opts)
{
	int found = 0;
	dssce_lock();
	Rowset *r = dssce_pipe(ph) ? rs_get(h) : NULL;
	sqlite3 *db = r ? rs_sqlite(r) : NULL;
	if (r && r->table && r->nkeys > 0 && db) {
		Buf q = { 0 };
		char *part = sqlite3_mprintf("SELECT rowid FROM \"%w\" WHERE ", r->table);
		int last = opts & (DBSEEK_LASTEQ | DBSEEK_BEFOREEQ | DBSEEK_BEFORE);
		const char *op = opts & DBSEEK_AFTEREQ ? ">=" : opts & DBSEEK_AFTER ? ">" : opts & DBSEEK_BEFOREEQ ? "<="
			: opts & DBSEEK_BEFORE ? "<" : NULL;
		buf_put(&q, part, strlen(part));
		sqlite3_free(part);
		if (!op) {
			for (int k = 0; k < r->nkeys; k++) {
				part = sqlite3_mprintf("%s\"%w\" IS ?", k ? " AND " : "", r->idx[k].name);
				buf_put(&q, part, strlen(part));
				sqlite3_free(part);
			}
		} else {
			buf_put(&q, "(", 1);
			for (int k = 0; k < r->nkeys; k++) {
				part = sqlite3_mprintf("%s\"%w\"", k ? ", " : "", r->idx[k].name);
				buf_put(&q, part, strlen(part));
				sqlite3_free(part);
			}
			part = sqlite3_mprintf(") %s (", op);
			buf_put(&q, part, strlen(part));
			sqlite3_free(part);
			for (int k = 0; k < r->nkeys; k++) buf_put(&q, k ? ", ?" : "?", k ? 3 : 1);
			buf_put(&q, ")", 1);
		}
		/* index order (or its reverse for the Last and Before options) */
		Buf ob = { 0 };
		for (int k = 0; k < r->nidx; k++) {
			part = sqlite3_mprintf("\"%w\" %s, ", r->idx[k].name, last ? "DESC" : "ASC");
			buf_put(&ob, part, strlen(part));
			sqlite3_free(part);
		}
		buf_put(&ob, "", 1);
		part = sqlite3_mprintf(" ORDER BY %s rowid %s LIMIT 1", (char *)ob.d, last ? "DESC" : "ASC");
		buf_put(&q, part, strlen(part) + 1);
		sqlite3_free(part);
		free(ob.d);
		sqlite3_stmt *st;
		if (sqlite3_prepare_v2(db, (char *)q.d, -1, &st, NULL) == SQLITE_OK) {
			for (int k = 0; k < r->nkeys; k++) bind_ole(st, k + 1, r->idx[k].type, r->keys[k].d, r->keys[k].len, r->keys[k].null);
			if (sqlite3_step(st) == SQLITE_ROW) {
				r->cur_rowid = sqlite3_column_int64(st, 0);
				found = 1;
			}
			sqlite3_finalize(st);
		} else fail(r->pipe, E_FAIL, "%s", sqlite3_errmsg(db));
		free(q.d);
		if (!found) r->cur_rowid = -1;
		tbl_reload(r);
		found = found && r->cur >= 0;
		r->next_fetch = r->cur >= 0 ? r->cur : r->nrows;
	}
	if (r) {
		for (int k = 0; k < r->nidx; k++) set_null(&r->keys[k]);
		r->nkeys = r->next_key = 0;
	}
	dssce_unlock();
	return found;
}
