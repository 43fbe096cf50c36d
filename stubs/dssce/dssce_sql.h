/*
 * dssce_sql.h - part of the plain stand-in for the native dssce library and the handheld device
 * it talks to (see dssce.h). dssce_sql.c stands for the device engine's SQL CE dialect and schema
 * services over SQLite: what the project's own code sends and SQLite reads otherwise is
 * rewritten or emulated, and the schema payloads are built from SQLite's catalog.
 *
 * The core (dssce_db.c) calls these three; dssce_sql.c also holds the exports GetTableSchemaInfo,
 * TableRename, ColumnRename, IndexRename, TableTransfer, RepairDatabase, RepairDatabase3,
 * SqlCeDbTrack, SqlCeDbTrackMarked and TableSetIdentity.
 */
#ifndef DSSCE_SQL_H
#define DSSCE_SQL_H

#include <sqlite3.h>

/* SQLite text for SQL CE text (malloc'd), or NULL to run the text as it is:
   UPDATE t SET t.col = ..., + between strings, DROP INDEX "t"."i" */
char *sqlce_rewrite(sqlite3 *db, const char *sql);

/* Runs the statements SQLite has no form for: CREATE TABLE with IDENTITY(seed,incr) columns,
   ALTER TABLE t ADD CONSTRAINT c PRIMARY KEY|UNIQUE|FOREIGN KEY ..., ALTER TABLE t DROP
   CONSTRAINT c. -1 not such a statement; 0 done; 1 failed (*errmsg malloc'd) */
int sqlce_exec_special(sqlite3 *db, const char *sql, char **errmsg);

/* The 521 payload: int32 count, 4 unused bytes, then 264-byte records whose first 128
   UTF-16 characters are the table name. 0 ok (*out malloc'd), 1 no database */
int sqlce_table_list(sqlite3 *db, unsigned char **out, int *len);

#endif
