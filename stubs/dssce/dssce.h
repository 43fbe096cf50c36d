/*
 * dssce.h - shared declarations of the dssce stand-in.
 *
 * A plain stand-in for the native dssce library that 001_Dallerex P/Invokes, and for the
 * handheld device it talks to. The device is a folder on this machine (environment variable
 * DSSCE_DEVICE_DIR, read each time a pipe opens; default $HOME/dssce-device); its databases
 * are SQLite files in that folder. A device path such as \My Documents\BQCEDB9.sdf maps to
 * <device folder>/My Documents/BQCEDB9.sdf (backslashes become '/', case as given).
 *
 * Sources: dssce.c (licence, pipe, queues, device files, monitor, sync GUID),
 * dssce_db.c (databases, commands, parameters, rowsets, transactions, errors),
 * dssce_sql.c (SQL CE dialect, DDL emulation, 521/523 payloads, renames, table transfer,
 * repair, change tracking, TableSetIdentity, GetTableSchemaInfo).
 *
 * Strings from managed code are UTF-16LE (uint16_t, never wchar_t).
 *
 * Value storage convention in SQLite (the same for rowset reads and writes, parameters and
 * SQL literals). A column keeps its SQL CE type name as its declared type ("nvarchar(50)",
 * "datetime", ...), which is how its OLE DB type is found again (dssce_dbtype_from_decl).
 *   nvarchar/nchar/ntext     TEXT (UTF-8)
 *   int/smallint/tinyint/bigint  INTEGER
 *   bit                      INTEGER 0 or 1
 *   real/float               REAL
 *   money                    REAL (the value, e.g. 12.3456; sent to managed code as CY)
 *   numeric(p,s)/decimal     REAL or INTEGER (NUMERIC affinity; sent as DB_NUMERIC with the
 *                            column's precision and scale)
 *   datetime                 TEXT 'YYYY-MM-DD HH:MM:SS' (reads also accept a 'T' separator,
 *                            fractional seconds and a bare 'YYYY-MM-DD')
 *   uniqueidentifier         TEXT, 36 lowercase characters 'xxxxxxxx-xxxx-xxxx-xxxx-xxxxxxxxxxxx'
 *                            (reads accept either case and {braces})
 *   image/varbinary/binary   BLOB
 *
 * Locking: every export runs under one process-wide recursive lock (dssce_lock/dssce_unlock);
 * the helpers below take it themselves, so they may be called with or without it held.
 */
#ifndef DSSCE_H
#define DSSCE_H

#include <stdint.h>
#include <sqlite3.h>

/* OLE DB DBTYPE codes (Dallerex.Data.OleDbType) */
#define DBTYPE_I2          2
#define DBTYPE_I4          3
#define DBTYPE_R4          4
#define DBTYPE_R8          5
#define DBTYPE_CY          6
#define DBTYPE_BOOL        11
#define DBTYPE_UI1         17
#define DBTYPE_UI2         18
#define DBTYPE_UI4         19
#define DBTYPE_I8          20
#define DBTYPE_GUID        72
#define DBTYPE_BYTES       128
#define DBTYPE_WSTR        130
#define DBTYPE_NUMERIC     131
#define DBTYPE_DBTIMESTAMP 135

/* ColumnFlags (OLE DB DBCOLUMNFLAGS_*) */
#define COLFLAG_WRITE       0x4
#define COLFLAG_FIXED       0x10
#define COLFLAG_NULLABLE    0x20
#define COLFLAG_MAYBENULL   0x40
#define COLFLAG_LONG        0x80
#define COLFLAG_ROWVER      0x200
#define COLFLAG_KEY         0x8000

/* Wire codes (CommandCode) */
#define CMD_ERROR        1
#define CMD_OK           10
#define CMD_FAIL         11
#define CMD_PROGRESS     12
#define CMD_ERROROCCURRED 13
#define CMD_OLEDBERROR   31

typedef struct Pipe Pipe;   /* a pipe to the device */

void dssce_lock(void);
void dssce_unlock(void);

Pipe *dssce_pipe(void *h);                 /* live pipe for a handle, NULL if not */
sqlite3 *dssce_pipe_db(Pipe *p);           /* the pipe's current database, NULL if none */
sqlite3 *dssce_db_sqlite(void *dbh);       /* the SQLite connection of a live SqlCeDbNew handle, NULL if none/closed */

/* queue a message (reply) to the managed side; data may be NULL when len is 0 */
void dssce_queue(Pipe *p, int code, const void *data, int len);
/* queue a message on the pipe's error queue */
void dssce_queue_error(Pipe *p, int code, const void *data, int len);
/* the device error that the next PipeWrite(30) returns in its 31 reply (hr < 0; msg UTF-8) */
void dssce_set_error(Pipe *p, int hr, const char *msg);
/* the pending device error (malloc'd, NULL if none), cleared */
char *dssce_take_error(Pipe *p, int *hr);
/* the error-queue payload for (hr, msg): int32 hr, string msg, int32 count=1 + the error; malloc'd */
unsigned char *dssce_error_payload(int hr, const char *msg, int with_header, int *len);

/* map a device path into the device folder; 0 on failure */
int dssce_host_path(const uint16_t *devpath, char *out, int n);
int dssce_host_path8(const char *devpath, char *out, int n);   /* the same for a UTF-8 path */

char *dssce_utf8(const uint16_t *s);       /* malloc'd; NULL gives NULL */
uint16_t *dssce_utf16(const char *s);      /* malloc'd; NULL gives NULL */

/* OLE DB DBTYPE for a declared SQLite type that keeps the SQL CE type name
   ("nvarchar(50)", "ntext", "bit", "datetime", "money", "numeric(18,2)", "uniqueidentifier",
   "image", "int", "float", ...). size: characters for strings, bytes for binary, the fixed
   byte size otherwise; flags: COLFLAG_FIXED / COLFLAG_LONG. Any pointer may be NULL. */
unsigned short dssce_dbtype_from_decl(const char *decl, unsigned *size, unsigned char *prec,
                                      unsigned char *scale, unsigned *flags);

/* Internal to the stand-in (dssce.c, dssce_db.c) */
enum { K_PIPE = 1, K_LICENSE, K_DCCMAN, K_DB, K_ROWSET, K_PARAMLIST, K_SQLCMD };
void dssce_reg_add(void *p, int kind);
void dssce_reg_del(void *p);
int dssce_reg_has(void *p, int kind);
typedef struct { unsigned char *d; int len, cap; } Buf;
void buf_put(Buf *b, const void *d, int n);
void buf_i32(Buf *b, int v);
void buf_i16(Buf *b, int v);
void buf_str(Buf *b, const char *s);
uint16_t *dssce_utf16n(const char *s, int len, int *units);
void dssce_put_wstr(uint16_t *dst, int n, const char *s);
void dssce_guid_text(const unsigned char *g, char *out);
int dssce_guid_parse(const char *s, unsigned char *g);
void dssce_pipe_set_curdb(Pipe *p, void *db);
void *dssce_pipe_curdb(Pipe *p);
int dssce_pipe_is_open(Pipe *p);
void dssce_db_pipe_closed(Pipe *p, int deleting);  /* dssce_db.c: the pipe closes (or is deleted) */
int dssce_db_write(Pipe *p, int code);  /* dssce_db.c: PipeWrite codes 520, 600-602; 0 if unknown */

/* Provided by dssce_sql.c (dssce_sql.h) */
char *sqlce_rewrite(sqlite3 *db, const char *sql);
int sqlce_exec_special(sqlite3 *db, const char *sql, char **errmsg);
int sqlce_table_list(sqlite3 *db, unsigned char **out, int *len);

#endif
