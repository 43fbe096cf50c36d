/*
 * dssce_sql.c - part of the plain stand-in for the native dssce library and the handheld device
 * it talks to (see dssce.h). This file stands for the device engine's SQL CE dialect and schema
 * services, over the SQLite databases of the device folder:
 *  - SQL CE syntax that the project's own code sends and SQLite reads otherwise is rewritten:
 *    UPDATE t SET t.col = ..., + between strings (string literals or text columns), and
 *    DROP INDEX "t"."i"; the character columns of CREATE TABLE get the RTRIM collation, since SQL CE
 *    compares strings as if padded with blanks;
 *  - what SQLite has no statement for is emulated: IDENTITY(seed,incr) columns number new rows
 *    through a trigger and the table __dssce_identity; ALTER TABLE ... ADD/DROP CONSTRAINT
 *    rebuilds the table inside a savepoint;
 *  - the table list (521) and table schema (523) payloads; the exports GetTableSchemaInfo,
 *    TableRename, ColumnRename, IndexRename, TableTransfer, RepairDatabase(3), SqlCeDbTrack(Marked)
 *    and TableSetIdentity.
 * Constraints keep their names in the CREATE TABLE text; an unnamed one is reported as PK_<table>,
 * UQ_<table>_<n>, FK_<table>_<n> or CK_<table>_<n>, and gets that name when its table is rebuilt.
 */
#define _GNU_SOURCE
#include <stdio.h>
#include <stdlib.h>
#include <string.h>
#include <strings.h>
#include <ctype.h>
#include <sys/stat.h>
#include "dssce.h"
#include "dssce_sql.h"

#define BOOL int
#define E_FAIL ((int)0x80004005)

/* ------------------------------------------------------------------------------ text builder */

typedef struct { char *s; int n, cap; } Txt;

static void tx_add(Txt *t, const char *s, int n)
{
	if (n < 0) n = strlen(s);
	if (t->n + n + 1 > t->cap) {
		t->cap = (t->n + n + 1) * 2;
		t->s = realloc(t->s, t->cap);
	}
	memcpy(t->s + t->n, s, n);
	t->n += n;
	t->s[t->n] = 0;
}

/* ------------------------------------------------------------------------------------ lexer */

enum { T_WORD = 1, T_QUOTED, T_STRING, T_NUMBER, T_PARAM, T_PUNCT };
typedef struct { int type, pos, len; } Tok;
typedef struct { const char *sql; Tok *t; int n; } Lex;

static void lex(Lex *L, const char *sql)
{
	const char *s = sql;
	int i = 0, cap = 0;
	L->sql = sql;
	L->t = NULL;
	L->n = 0;
	while (s[i]) {
		unsigned char c = s[i];
		int start = i, type;
		if (isspace(c)) { i++; continue; }
		if (c == '-' && s[i + 1] == '-') { while (s[i] && s[i] != '\n') i++; continue; }
		if (c == '/' && s[i + 1] == '*') {
			for (i += 2; s[i] && !(s[i] == '*' && s[i + 1] == '/'); i++);
			if (s[i]) i += 2;
			continue;
		}
		if ((c == 'N' || c == 'n') && s[i + 1] == '\'') c = s[++i];
		if (c == '\'' || c == '"' || c == '[' || c == '`') {
			char close = c == '[' ? ']' : c;
			type = c == '\'' ? T_STRING : T_QUOTED;
			i++;
			while (s[i]) {
				if (s[i++] != close) continue;
				if (s[i] == close && close != ']') { i++; continue; }
				break;
			}
		} else if (isalpha(c) || c == '_' || c >= 0x80) {
			while (isalnum((unsigned char)s[i]) || s[i] == '_' || s[i] == '$' || s[i] == '#' || (unsigned char)s[i] >= 0x80) i++;
			type = T_WORD;
		} else if (isdigit(c) || (c == '.' && isdigit((unsigned char)s[i + 1]))) {
			while (isalnum((unsigned char)s[i]) || s[i] == '.') i++;
			type = T_NUMBER;
		} else if (c == '?' || c == '@' || c == ':' || c == '$') {
			for (i++; isalnum((unsigned char)s[i]) || s[i] == '_'; i++);
			type = T_PARAM;
		} else {
			i++;
			if ((c == '|' && s[i] == '|') || (c == '<' && (s[i] == '>' || s[i] == '=')) || ((c == '>' || c == '!') && s[i] == '='))
				i++;
			type = T_PUNCT;
		}
		if (L->n == cap) L->t = realloc(L->t, (cap = cap * 2 + 32) * sizeof(Tok));
		L->t[L->n++] = (Tok){ type, start, i - start };
	}
}

static int is_kw(Lex *L, int i, const char *kw)
{
	return i >= 0 && i < L->n && L->t[i].type == T_WORD && L->t[i].len == (int)strlen(kw)
		&& !strncasecmp(L->sql + L->t[i].pos, kw, L->t[i].len);
}

static int is_p(Lex *L, int i, char c)
{
	return i >= 0 && i < L->n && L->t[i].type == T_PUNCT && L->t[i].len == 1 && L->sql[L->t[i].pos] == c;
}

static int is_name(Lex *L, int i)
{
	return i >= 0 && i < L->n && (L->t[i].type == T_WORD || L->t[i].type == T_QUOTED);
}

static int tok_end(Lex *L, int i) { return L->t[i].pos + L->t[i].len; }

/* the identifier without its quotes (malloc'd) */
static char *tok_name(Lex *L, int i)
{
	const char *s = L->sql + L->t[i].pos;
	int n = L->t[i].len;
	if (L->t[i].type != T_QUOTED) return strndup(s, n);
	char *o = malloc(n), *q = o;
	for (int k = 1; k < n - 1; k++) {
		*q++ = s[k];
		if (s[0] != '[' && s[k] == s[0] && s[k + 1] == s[0]) k++;
	}
	*q = 0;
	return o;
}

static int name_is(Lex *L, int i, const char *name)
{
	if (!is_name(L, i)) return 0;
	char *n = tok_name(L, i);
	int r = !strcasecmp(n, name);
	free(n);
	return r;
}

static int match_paren(Lex *L, int i)
{
	int depth = 0;
	for (; i < L->n; i++) {
		if (is_p(L, i, '(')) depth++;
		else if (is_p(L, i, ')') && --depth == 0) return i;
	}
	return L->n;
}

/* the original text with tokens replaced (repl[i] non-NULL; "" drops the token) */
static char *emit(Lex *L, const char **repl)
{
	Txt o = { 0 };
	int at = 0;
	for (int i = 0; i < L->n; i++) {
		tx_add(&o, L->sql + at, L->t[i].pos - at);
		if (repl[i]) tx_add(&o, repl[i], -1);
		else tx_add(&o, L->sql + L->t[i].pos, L->t[i].len);
		at = tok_end(L, i);
	}
	tx_add(&o, L->sql + at, -1);
	return o.s;
}

/* ---------------------------------------------------------------------------- SQLite helpers */

static int exec(sqlite3 *db, const char *sql, char **err)
{
	char *e = NULL;
	if (sqlite3_exec(db, sql, NULL, NULL, &e) == SQLITE_OK) return 1;
	if (err && !*err) *err = strdup(e ? e : sqlite3_errmsg(db));
	sqlite3_free(e);
	return 0;
}

/* a one-row query with text parameters; returns the prepared statement on a row, else NULL */
static sqlite3_stmt *row(sqlite3 *db, const char *sql, const char *a, const char *b)
{
	sqlite3_stmt *st;
	if (sqlite3_prepare_v2(db, sql, -1, &st, NULL) != SQLITE_OK) return NULL;
	if (a) sqlite3_bind_text(st, 1, a, -1, SQLITE_TRANSIENT);
	if (b) sqlite3_bind_text(st, 2, b, -1, SQLITE_TRANSIENT);
	if (sqlite3_step(st) == SQLITE_ROW) return st;
	sqlite3_finalize(st);
	return NULL;
}

static char *dup_col(sqlite3_stmt *st, int i)
{
	const char *s = (const char *)sqlite3_column_text(st, i);
	return s ? strdup(s) : NULL;
}

/* CREATE TABLE text of a table (any case); *name gets its stored name */
static char *table_sql(sqlite3 *db, const char *tbl, char **name)
{
	sqlite3_stmt *st = row(db, "SELECT sql, name FROM sqlite_master WHERE type='table' AND name=?1 COLLATE NOCASE", tbl, NULL);
	if (!st) return NULL;
	char *sql = dup_col(st, 0);
	if (name) *name = dup_col(st, 1);
	sqlite3_finalize(st);
	return sql;
}

static char *errf(const char *fmt, const char *a)
{
	char *s = NULL;
	if (asprintf(&s, fmt, a ? a : "") < 0) s = strdup("error");
	return s;
}

/* --------------------------------------------------------------------- dialect: rewriting */

static int text_type(const char *decl)
{
	return decl && (strcasestr(decl, "char") || strcasestr(decl, "text"));
}

/* is token i a string: a literal, or a column with a text type in one of the statement's tables */
static int stringish(sqlite3 *db, Lex *L, int i, int *tabs, int ntabs)
{
	if (i < 0 || i >= L->n) return 0;
	if (L->t[i].type == T_STRING) return 1;
	if (!is_name(L, i) || is_p(L, i + 1, '(')) return 0;
	char *col = tok_name(L, i);
	int r = 0;
	for (int k = 0; k < ntabs && !r; k++) {
		char *tb = tok_name(L, tabs[k]);
		sqlite3_stmt *st = row(db, "SELECT type FROM pragma_table_info(?1) WHERE name=?2 COLLATE NOCASE", tb, col);
		if (st) {
			r = text_type((const char *)sqlite3_column_text(st, 0));
			sqlite3_finalize(st);
		}
		free(tb);
	}
	free(col);
	return r;
}

char *sqlce_rewrite(sqlite3 *db, const char *sql)
{
	Lex L;
	int changed = 0, ntabs = 0;
	if (!db || !sql) return NULL;
	lex(&L, sql);
	const char **repl = calloc(L.n + 1, sizeof(char *));
	int *tabs = calloc(L.n + 1, sizeof(int));

	/* UPDATE t SET t.col = ...: SQLite takes no qualifier on a SET target */
	if (is_kw(&L, 0, "UPDATE")) {
		int set = 1, depth = 0;
		while (set < L.n && !is_kw(&L, set, "SET")) set++;
		for (int i = set + 1; i < L.n; i++) {
			if (is_p(&L, i, '(')) depth++;
			else if (is_p(&L, i, ')')) depth--;
			if (depth == 0 && (is_kw(&L, i, "WHERE") || is_kw(&L, i, "FROM"))) break;
			if (depth == 0 && (i == set + 1 || is_p(&L, i - 1, ',')) && is_name(&L, i) && is_p(&L, i + 1, '.')
				&& is_name(&L, i + 2) && is_p(&L, i + 3, '=')) {
				repl[i] = repl[i + 1] = "";
				changed = 1;
			}
		}
	}

	/* DROP INDEX "t"."i": SQLite reads the qualifier as a database name */
	if (is_kw(&L, 0, "DROP") && is_kw(&L, 1, "INDEX")) {
		int j = is_kw(&L, 2, "IF") && is_kw(&L, 3, "EXISTS") ? 4 : 2;
		if (is_name(&L, j) && is_p(&L, j + 1, '.') && is_name(&L, j + 2) && !name_is(&L, j, "main") && !name_is(&L, j, "temp")) {
			repl[j] = repl[j + 1] = "";
			changed = 1;
		}
	}

	/* a + b between strings is concatenation */
	for (int i = 0; i < L.n; i++)
		if ((is_kw(&L, i, "FROM") || is_kw(&L, i, "JOIN") || is_kw(&L, i, "UPDATE") || is_kw(&L, i, "INTO")) && is_name(&L, i + 1))
			tabs[ntabs++] = is_p(&L, i + 2, '.') && is_name(&L, i + 3) ? i + 3 : i + 1;
	for (int i = 1; i + 1 < L.n; i++) {
		if (!is_p(&L, i, '+') || (L.t[i - 1].type == T_PUNCT && !is_p(&L, i - 1, ')'))) continue;   /* unary + */
		int right = is_p(&L, i + 2, '.') ? i + 3 : i + 1;
		if (stringish(db, &L, i - 1, tabs, ntabs) || stringish(db, &L, right, tabs, ntabs)) {
			repl[i] = "||";
			changed = 1;
		}
	}

	/* SQL CE compares strings as if padded with blanks: character columns get SQLite's RTRIM collation */
	if (is_kw(&L, 0, "CREATE") && is_kw(&L, 1, "TABLE")) {
		int open = 2;
		while (open < L.n && !is_p(&L, open, '(')) open++;
		int close = match_paren(&L, open);
		for (int i = open + 1, e; i < close; i = e + 1) {
			int depth = 0, coll = 0;
			for (e = i; e < close && !(depth == 0 && is_p(&L, e, ',')); e++) {
				if (is_p(&L, e, '(')) depth++;
				else if (is_p(&L, e, ')')) depth--;
				else if (is_kw(&L, e, "COLLATE")) coll = 1;
			}
			char *ty = i + 1 < e && L.t[i + 1].type == T_WORD ? tok_name(&L, i + 1) : NULL;
			if (!coll && e < L.n && is_name(&L, i) && !is_kw(&L, i, "CONSTRAINT") && !is_kw(&L, i, "PRIMARY") && !is_kw(&L, i, "UNIQUE")
				&& !is_kw(&L, i, "FOREIGN") && !is_kw(&L, i, "CHECK") && ty && strcasestr(ty, "char")) {
				repl[e] = e == close ? " COLLATE RTRIM)" : " COLLATE RTRIM,";
				changed = 1;
			}
			free(ty);
		}
	}

	char *out = changed ? emit(&L, repl) : NULL;
	free(repl);
	free(tabs);
	free(L.t);
	return out;
}

/* ------------------------------------------------------------------------- IDENTITY columns */

#define IDENT_TABLE "CREATE TABLE IF NOT EXISTS __dssce_identity(tbl TEXT COLLATE NOCASE, col TEXT COLLATE NOCASE, seed INTEGER, incr INTEGER, next INTEGER)"

/* seed and increment of an identity column; 0 if the column is none (its trigger is gone) */
static int ident_info(sqlite3 *db, const char *tbl, const char *col, int *seed, int *incr)
{
	sqlite3_stmt *st = row(db, "SELECT m.seed, m.incr FROM __dssce_identity m WHERE m.tbl=?1 AND m.col=?2 AND EXISTS "
		"(SELECT 1 FROM sqlite_master WHERE type='trigger' AND name='__dssce_id_' || m.rowid)", tbl, col);
	if (!st) return 0;
	*seed = sqlite3_column_int(st, 0);
	*incr = sqlite3_column_int(st, 1);
	sqlite3_finalize(st);
	return 1;
}

/* make tbl.col an identity column: the next row inserted without a value gets seed, then
   seed + incr, ...; a row inserted with a value past the next one moves the next one on. The
   trigger finds its metadata row by rowid, so renames keep it working. */
static int ident_register(sqlite3 *db, const char *tbl, const char *col, long long seed, long long incr, char **err)
{
	sqlite3_stmt *st;
	long long id = 0;
	if (!exec(db, IDENT_TABLE, err)) return 0;
	for (int pass = 0; pass < 2 && !id; pass++) {
		const char *sql = pass ? "INSERT INTO __dssce_identity VALUES(?1, ?2, ?3, ?4, ?3)"
			: "UPDATE __dssce_identity SET seed=?3, incr=?4, next=?3 WHERE tbl=?1 AND col=?2";
		if (sqlite3_prepare_v2(db, sql, -1, &st, NULL) != SQLITE_OK) return exec(db, sql, err);
		sqlite3_bind_text(st, 1, tbl, -1, SQLITE_TRANSIENT);
		sqlite3_bind_text(st, 2, col, -1, SQLITE_TRANSIENT);
		sqlite3_bind_int64(st, 3, seed);
		sqlite3_bind_int64(st, 4, incr);
		sqlite3_step(st);
		sqlite3_finalize(st);
		if (sqlite3_changes(db) > 0 && (st = row(db, "SELECT rowid FROM __dssce_identity WHERE tbl=?1 AND col=?2", tbl, col))) {
			id = sqlite3_column_int64(st, 0);
			sqlite3_finalize(st);
		}
	}
	char *trg = sqlite3_mprintf("CREATE TRIGGER IF NOT EXISTS \"__dssce_id_%lld\" AFTER INSERT ON \"%w\" FOR EACH ROW BEGIN "
		"UPDATE \"%w\" SET \"%w\" = (SELECT next FROM __dssce_identity WHERE rowid=%lld) WHERE rowid=NEW.rowid AND NEW.\"%w\" IS NULL; "
		"UPDATE __dssce_identity SET next = CASE WHEN NEW.\"%w\" IS NULL THEN next + incr "
		"WHEN (incr > 0 AND NEW.\"%w\" >= next) OR (incr < 0 AND NEW.\"%w\" <= next) THEN NEW.\"%w\" + incr ELSE next END WHERE rowid=%lld; END",
		id, tbl, tbl, col, id, col, col, col, col, col, id);
	int ok = id && exec(db, trg, err);
	sqlite3_free(trg);
	return ok;
}

/* ------------------------------------------------------------- table constraints from the text */

typedef struct {
	int kind;            /* 'P' primary key, 'U' unique, 'F' foreign key, 'C' check */
	char *name;          /* the given name, or the generated one */
	int named;
	int at;              /* where the constraint starts (where a name would go) */
	int name_pos, name_end;
	int cut, cut_end;    /* the text to take out to drop it */
	char *cols[32];      /* key columns (the column itself for an inline constraint) */
	int ncols;
} Cons;

typedef struct {
	Lex L;
	int name_tok, open, close;    /* table name token, body parentheses */
	Cons c[64];
	int n;
} Table;

static int cons_kind(Lex *L, int i)
{
	return is_kw(L, i, "PRIMARY") ? 'P' : is_kw(L, i, "UNIQUE") ? 'U' : is_kw(L, i, "FOREIGN") || is_kw(L, i, "REFERENCES") ? 'F'
		: is_kw(L, i, "CHECK") ? 'C' : 0;
}

static void cons_add(Table *T, const char *tbl, int kind, int named_tok, int at, int cut, int cut_end, int *count)
{
	if (T->n == 64) return;
	Cons *c = &T->c[T->n++];
	memset(c, 0, sizeof *c);
	c->kind = kind;
	c->at = at;
	c->cut = cut;
	c->cut_end = cut_end;
	if (named_tok >= 0) {
		c->named = 1;
		c->name = tok_name(&T->L, named_tok);
		c->name_pos = T->L.t[named_tok].pos;
		c->name_end = tok_end(&T->L, named_tok);
	} else {
		int k = ++count[kind == 'P' ? 0 : kind == 'U' ? 1 : kind == 'F' ? 2 : 3];
		if (kind == 'P') c->name = errf("PK_%s", tbl);
		else if (asprintf(&c->name, "%s_%s_%d", kind == 'U' ? "UQ" : kind == 'F' ? "FK" : "CK", tbl, k) < 0) c->name = NULL;
	}
}

/* the names of a parenthesized column list starting at token i */
static void cons_cols(Table *T, Cons *c, int i)
{
	Lex *L = &T->L;
	int end = match_paren(L, i);
	for (int j = i + 1; j < end && c->ncols < 32; j++)
		if (is_name(L, j) && (is_p(L, j - 1, '(') || is_p(L, j - 1, ',')))
			c->cols[c->ncols++] = tok_name(L, j);
}

static int seg_start(Lex *L, int j)
{
	static const char *kw[] = { "CONSTRAINT", "PRIMARY", "UNIQUE", "REFERENCES", "NOT", "NULL", "CHECK", "DEFAULT", "COLLATE", "GENERATED", "AS", NULL };
	if (is_kw(L, j - 1, "SET") || (is_kw(L, j, "NOT") && is_kw(L, j + 1, "DEFERRABLE"))) return 0;
	for (int k = 0; kw[k]; k++) if (is_kw(L, j, kw[k])) return 1;
	return 0;
}

/* parse a CREATE TABLE text: its body and the constraints of its items */
static int parse_table(Table *T, const char *sql, const char *tbl)
{
	Lex *L = &T->L;
	int count[4] = { 0 };
	memset(T, 0, sizeof *T);
	lex(L, sql);
	T->open = 0;
	while (T->open < L->n && !is_p(L, T->open, '(')) T->open++;
	T->name_tok = T->open - 1;
	T->close = match_paren(L, T->open);
	if (T->close >= L->n || T->name_tok < 2) return 0;
	for (int i = T->open + 1; i < T->close; ) {
		int e = i, depth = 0;
		while (e < T->close && !(depth == 0 && is_p(L, e, ','))) {
			if (is_p(L, e, '(')) depth++;
			else if (is_p(L, e, ')')) depth--;
			e++;
		}
		int named = is_kw(L, i, "CONSTRAINT");
		int kw = named ? i + 2 : i;
		int kind = cons_kind(L, kw);
		if (named || (kind && !is_kw(L, kw, "REFERENCES"))) {
			/* a table constraint: cut it with the comma before it (after it, if first) */
			int first = i == T->open + 1;
			int cut = first ? L->t[i].pos : L->t[i - 1].pos;
			int cut_end = first && e < T->close ? L->t[e + 1].pos : tok_end(L, e - 1);
			cons_add(T, tbl, kind, named ? i + 1 : -1, L->t[i].pos, cut, cut_end, count);
			int j = kw;
			while (j < e && !is_p(L, j, '(')) j++;
			if (j < e && kind != 'C') cons_cols(T, &T->c[T->n - 1], j);
		} else {
			/* a column: its inline constraints run from one constraint keyword to the next */
			int s = -1, depth2 = 0;
			for (int j = i + 1; j <= e; j++) {
				int start = j == e || (depth2 == 0 && seg_start(L, j) && !(s >= 0 && is_kw(L, s, "CONSTRAINT") && j <= s + 2));
				if (j < e && is_p(L, j, '(')) depth2++;
				else if (j < e && is_p(L, j, ')')) depth2--;
				if (!start) continue;
				if (s >= 0) {
					int nm = is_kw(L, s, "CONSTRAINT");
					int k = cons_kind(L, nm ? s + 2 : s);
					if (k) {
						cons_add(T, tbl, k, nm ? s + 1 : -1, L->t[s].pos, L->t[s].pos, j < e ? L->t[j].pos : tok_end(L, e - 1), count);
						T->c[T->n - 1].cols[T->c[T->n - 1].ncols++] = tok_name(L, i);
					}
				}
				s = j;
			}
		}
		i = e + 1;
	}
	return 1;
}

static void free_table(Table *T)
{
	for (int i = 0; i < T->n; i++) {
		free(T->c[i].name);
		for (int k = 0; k < T->c[i].ncols; k++) free(T->c[i].cols[k]);
	}
	free(T->L.t);
}

static Cons *find_cons(Table *T, const char *name)
{
	for (int i = 0; i < T->n; i++)
		if (T->c[i].name && !strcasecmp(T->c[i].name, name)) return &T->c[i];
	return NULL;
}

/* the constraint of a kind whose key columns are cols (in order), not yet taken */
static Cons *match_cons(Table *T, int kind, char **cols, int n, int *taken)
{
	for (int i = 0; i < T->n; i++) {
		Cons *c = &T->c[i];
		int k = 0;
		if (c->kind != kind || c->ncols != n || taken[i]) continue;
		while (k < n && !strcasecmp(c->cols[k], cols[k])) k++;
		if (k == n) { taken[i] = 1; return c; }
	}
	return NULL;
}

/* The table's text with edits: unnamed constraints get their reported names (so that they stay
   stable), `drop` is cut out, `rename` gets the name `newname`, `add` goes at the end. */
static char *edit_table(Table *T, const char *sql, Cons *drop, Cons *rename, const char *newname, const char *add)
{
	Txt o = { 0 };
	int at = 0;
	for (int i = 0; i < T->n; i++) {
		Cons *c = &T->c[i];
		if (c == drop) {
			tx_add(&o, sql + at, c->cut - at);
			at = c->cut_end;
			continue;
		}
		const char *nm = c == rename ? newname : c->named ? NULL : c->name;
		if (!nm) continue;
		char *q = sqlite3_mprintf(c->named ? "\"%w\"" : "CONSTRAINT \"%w\" ", nm);
		tx_add(&o, sql + at, (c->named ? c->name_pos : c->at) - at);
		tx_add(&o, q, -1);
		at = c->named ? c->name_end : c->at;
		sqlite3_free(q);
	}
	int close = T->L.t[T->close].pos;
	tx_add(&o, sql + at, close - at);
	if (add) { tx_add(&o, ",\r\n", -1); tx_add(&o, add, -1); }
	tx_add(&o, sql + close, -1);
	return o.s;
}

/* Replace a table by one made from `newsql` (same columns): create, copy, drop, rename, then its
   indexes and triggers again, inside a savepoint and with foreign keys off. */
static int rebuild(sqlite3 *db, const char *tbl, const char *newsql, int check_fk, char **err)
{
	sqlite3_stmt *st;
	char **saved = NULL;
	int nsaved = 0, fk = 0, ok;
	Lex L;
	if (sqlite3_prepare_v2(db, "PRAGMA foreign_keys", -1, &st, NULL) == SQLITE_OK) {
		if (sqlite3_step(st) == SQLITE_ROW) fk = sqlite3_column_int(st, 0);
		sqlite3_finalize(st);
	}
	if (fk && !sqlite3_get_autocommit(db)) {
		*err = strdup("The constraints of a table can't be changed inside a transaction.");
		return 0;
	}
	if (fk) exec(db, "PRAGMA foreign_keys=OFF", NULL);
	exec(db, "PRAGMA legacy_alter_table=ON", NULL);
	ok = exec(db, "SAVEPOINT dssce_ddl", err);
	if (ok && sqlite3_prepare_v2(db, "SELECT sql FROM sqlite_master WHERE tbl_name=?1 COLLATE NOCASE AND type IN ('index','trigger') AND sql IS NOT NULL",
			-1, &st, NULL) == SQLITE_OK) {
		sqlite3_bind_text(st, 1, tbl, -1, SQLITE_TRANSIENT);
		while (sqlite3_step(st) == SQLITE_ROW) {
			saved = realloc(saved, (nsaved + 1) * sizeof(char *));
			saved[nsaved++] = dup_col(st, 0);
		}
		sqlite3_finalize(st);
	}
	if (ok) {
		/* the new table first under a temporary name */
		int open = 0;
		lex(&L, newsql);
		while (open < L.n && !is_p(&L, open, '(')) open++;
		Txt t = { 0 };
		tx_add(&t, newsql, L.t[open - 1].pos);
		tx_add(&t, "\"__dssce_rebuild\"", -1);
		tx_add(&t, newsql + tok_end(&L, open - 1), -1);
		free(L.t);
		char *copy = sqlite3_mprintf("INSERT INTO \"__dssce_rebuild\" SELECT * FROM \"%w\"; DROP TABLE \"%w\"; "
			"ALTER TABLE \"__dssce_rebuild\" RENAME TO \"%w\"", tbl, tbl, tbl);
		ok = exec(db, t.s, err) && exec(db, copy, err);
		sqlite3_free(copy);
		free(t.s);
	}
	for (int i = 0; i < nsaved; i++) {
		if (ok) ok = exec(db, saved[i], err);
		free(saved[i]);
	}
	free(saved);
	if (ok && check_fk) {
		char *q = sqlite3_mprintf("PRAGMA foreign_key_check(\"%w\")", tbl);
		if (sqlite3_prepare_v2(db, q, -1, &st, NULL) == SQLITE_OK) {
			if (sqlite3_step(st) == SQLITE_ROW) {
				ok = 0;
				*err = errf("The FOREIGN KEY constraint does not hold for rows of the table. [ %s ]", tbl);
			}
			sqlite3_finalize(st);
		}
		sqlite3_free(q);
	}
	if (!ok) exec(db, "ROLLBACK TO dssce_ddl", NULL);
	exec(db, "RELEASE dssce_ddl", NULL);
	exec(db, "PRAGMA legacy_alter_table=OFF", NULL);
	if (fk) exec(db, "PRAGMA foreign_keys=ON", NULL);
	return ok;
}

/* -------------------------------------------------------------------------- special statements */

/* CREATE TABLE with IDENTITY columns: SQLite gets the columns without IDENTITY(...) (and without
   NOT NULL, so that the trigger can fill them in), and each becomes an identity column */
static int create_identity(sqlite3 *db, Lex *L, char **err)
{
	const char **repl = calloc(L->n + 1, sizeof(char *));
	char *cols[64];
	long long seed[64], incr[64];
	int n = 0, open = 0, ok = 0;
	while (open < L->n && !is_p(L, open, '(')) open++;
	int close = match_paren(L, open);
	for (int i = open + 1; i < close && n < 64; ) {
		int e = i, depth = 0, id = -1;
		while (e < close && !(depth == 0 && is_p(L, e, ','))) {
			if (is_p(L, e, '(')) depth++;
			else if (is_p(L, e, ')')) depth--;
			else if (depth == 0 && is_kw(L, e, "IDENTITY")) id = e;
			e++;
		}
		if (id > i) {
			cols[n] = tok_name(L, i);
			seed[n] = incr[n] = 1;
			repl[id] = "";
			if (is_p(L, id + 1, '(')) {
				int rp = match_paren(L, id + 1);
				sscanf(L->sql + tok_end(L, id + 1), "%lld , %lld", &seed[n], &incr[n]);
				for (int k = id + 1; k <= rp && k < e; k++) repl[k] = "";
			}
			for (int k = i; k + 1 < e; k++)
				if (is_kw(L, k, "NOT") && is_kw(L, k + 1, "NULL")) repl[k] = repl[k + 1] = "";
			n++;
		}
		i = e + 1;
	}
	if (!n) { free(repl); return -1; }
	char *sql = emit(L, repl), *tbl = tok_name(L, open - 1);
	if (exec(db, "SAVEPOINT dssce_ddl", err)) {
		ok = exec(db, sql, err);
		for (int k = 0; k < n && ok; k++) ok = ident_register(db, tbl, cols[k], seed[k], incr[k], err);
		if (!ok) exec(db, "ROLLBACK TO dssce_ddl", NULL);
		exec(db, "RELEASE dssce_ddl", NULL);
	}
	for (int k = 0; k < n; k++) free(cols[k]);
	free(tbl);
	free(sql);
	free(repl);
	return ok ? 0 : 1;
}

int sqlce_exec_special(sqlite3 *db, const char *sql, char **errmsg)
{
	Lex L;
	int r = -1;
	char *err = NULL;
	if (!db || !sql) return -1;
	lex(&L, sql);
	if (is_kw(&L, 0, "CREATE") && is_kw(&L, 1, "TABLE")) {
		r = create_identity(db, &L, &err);
	} else if (is_kw(&L, 0, "ALTER") && is_kw(&L, 1, "TABLE") && is_name(&L, 2)
		&& (is_kw(&L, 3, "ADD") || is_kw(&L, 3, "DROP")) && is_kw(&L, 4, "CONSTRAINT") && is_name(&L, 5)) {
		Table T;
		char *name = tok_name(&L, 2), *real = NULL, *cname = tok_name(&L, 5);
		char *tsql = table_sql(db, name, &real);
		r = 1;
		if (!tsql || !parse_table(&T, tsql, real)) {
			err = errf("The specified table does not exist. [ %s ]", name);
			if (tsql) free_table(&T);
		} else {
			Cons *c = find_cons(&T, cname);
			if (is_kw(&L, 3, "DROP") && !c) {
				err = errf("The constraint specified does not exist. [ %s ]", cname);
			} else if (is_kw(&L, 3, "ADD") && c) {
				err = errf("A constraint with this name already exists. [ %s ]", cname);
			} else {
				int end = L.n;
				while (end > 4 && is_p(&L, end - 1, ';')) end--;
				char *add = c ? NULL : strndup(sql + L.t[4].pos, tok_end(&L, end - 1) - L.t[4].pos);
				char *nsql = edit_table(&T, tsql, c, NULL, NULL, add);
				if (rebuild(db, real, nsql, add && cons_kind(&L, 6) == 'F', &err)) r = 0;
				free(nsql);
				free(add);
			}
			free_table(&T);
		}
		free(tsql);
		free(real);
		free(name);
		free(cname);
	}
	free(L.t);
	if (r == 1 && errmsg) *errmsg = err ? err : strdup("The statement failed.");
	else free(err);
	return r;
}

/* ---------------------------------------------------------------------------- schema payloads */

int sqlce_table_list(sqlite3 *db, unsigned char **out, int *len)
{
	sqlite3_stmt *st;
	Buf b = { 0 };
	int n = 0;
	if (!db) return 1;
	buf_i32(&b, 0);
	buf_i32(&b, 0);
	if (sqlite3_prepare_v2(db, "SELECT name FROM sqlite_master WHERE type='table' AND substr(name,1,7) NOT IN ('sqlite_','__dssce') ORDER BY name",
			-1, &st, NULL) == SQLITE_OK) {
		while (sqlite3_step(st) == SQLITE_ROW) {
			uint16_t rec[132];
			dssce_put_wstr(rec, 129, (const char *)sqlite3_column_text(st, 0));
			buf_put(&b, rec, 264);
			n++;
		}
		sqlite3_finalize(st);
	}
	memcpy(b.d, &n, 4);
	*out = b.d;
	*len = b.len;
	return 0;
}

static void put16(unsigned char *r, int off, int v) { short s = v; memcpy(r + off, &s, 2); }
static void put32(unsigned char *r, int off, int v) { memcpy(r + off, &v, 4); }
static void put_wstr(unsigned char *r, int off, int n, const char *s) { dssce_put_wstr((uint16_t *)(r + off), n, s); }

static char *pk_name(sqlite3 *db, const char *tbl)
{
	Table T;
	char *real = NULL, *sql = table_sql(db, tbl, &real), *name = NULL;
	if (sql && parse_table(&T, sql, real)) {
		for (int i = 0; i < T.n && !name; i++)
			if (T.c[i].kind == 'P') name = strdup(T.c[i].name);
		free_table(&T);
	}
	free(sql);
	free(real);
	return name;
}

/* index records (536 bytes) of one key: flags unique, primary, constraint */
static void index_records(Buf *b, int *n, sqlite3_stmt *cols, const char *name, int unique, int primary, int constraint)
{
	int k = 0;
	while (sqlite3_step(cols) == SQLITE_ROW) {
		unsigned char r[536] = { 0 };
		put_wstr(r, 0, 129, name);
		put_wstr(r, 258, 127, (const char *)sqlite3_column_text(cols, 0));
		put32(r, 516, unique);
		put32(r, 520, primary);
		put32(r, 524, constraint);
		put32(r, 528, ++k);
		put16(r, 532, sqlite3_column_int(cols, 1) ? 2 : 1);
		buf_put(b, r, 536);
		(*n)++;
	}
	sqlite3_finalize(cols);
}

/* The 523 payload: a header of six int32 (count and offset of columns, indexes, foreign keys),
   then the 552-byte column, 536-byte index and 1812-byte foreign-key records. */
static int schema_info(sqlite3 *db, const char *tbl_in, Buf *out, char **err)
{
	Table T;
	sqlite3_stmt *st, *cs;
	Buf cols = { 0 }, idx = { 0 }, fks = { 0 };
	int nc = 0, ni = 0, nf = 0, taken[64] = { 0 };
	char *tbl = NULL, *sql = table_sql(db, tbl_in, &tbl);
	if (!sql || !parse_table(&T, sql, tbl)) {
		*err = errf("The specified table does not exist. [ %s ]", tbl_in);
		free(sql);
		free(tbl);
		return 0;
	}

	/* columns, in ordinal order */
	if (sqlite3_prepare_v2(db, "SELECT cid, name, type, \"notnull\", dflt_value, pk FROM pragma_table_info(?1) ORDER BY cid", -1, &st, NULL) == SQLITE_OK) {
		sqlite3_bind_text(st, 1, tbl, -1, SQLITE_TRANSIENT);
		while (sqlite3_step(st) == SQLITE_ROW) {
			unsigned char r[552] = { 0 };
			const char *name = (const char *)sqlite3_column_text(st, 1), *dflt = (const char *)sqlite3_column_text(st, 4);
			unsigned size = 0, flags = 0;
			unsigned char prec = 0, scale = 0;
			int seed = 0, incr = 0, ident = ident_info(db, tbl, name, &seed, &incr);
			unsigned short type = dssce_dbtype_from_decl((const char *)sqlite3_column_text(st, 2), &size, &prec, &scale, &flags);
			char *d = dflt && *dflt != '(' ? errf("(%s)", dflt) : strdup(dflt ? dflt : "");
			put_wstr(r, 0, 129, name);
			put_wstr(r, 258, 129, d);
			free(d);
			flags |= (ident ? 0 : COLFLAG_WRITE) | (sqlite3_column_int(st, 3) || ident ? 0 : COLFLAG_NULLABLE | COLFLAG_MAYBENULL)
				| (sqlite3_column_int(st, 5) ? COLFLAG_KEY : 0);
			put16(r, 516, type);
			put32(r, 520, flags);
			put32(r, 524, size);
			put32(r, 528, sqlite3_column_int(st, 0) + 1);
			put16(r, 532, prec);
			put16(r, 534, scale);
			put16(r, 536, ident);
			put32(r, 540, seed);
			put32(r, 544, incr);
			buf_put(&cols, r, 552);
			nc++;
		}
		sqlite3_finalize(st);
	}

	/* the primary key, then unique constraints and indexes */
	for (int i = 0; i < T.n; i++)
		if (T.c[i].kind == 'P' && sqlite3_prepare_v2(db, "SELECT name, 0 FROM pragma_table_info(?1) WHERE pk > 0 ORDER BY pk", -1, &cs, NULL) == SQLITE_OK) {
			sqlite3_bind_text(cs, 1, tbl, -1, SQLITE_TRANSIENT);
			index_records(&idx, &ni, cs, T.c[i].name, 1, 1, 0);
			break;
		}
	if (sqlite3_prepare_v2(db, "SELECT name, \"unique\", origin FROM pragma_index_list(?1) WHERE origin <> 'pk' ORDER BY origin DESC, name", -1, &st, NULL) == SQLITE_OK) {
		sqlite3_bind_text(st, 1, tbl, -1, SQLITE_TRANSIENT);
		while (sqlite3_step(st) == SQLITE_ROW) {
			const char *name = (const char *)sqlite3_column_text(st, 0);
			int constraint = !strcmp((const char *)sqlite3_column_text(st, 2), "u");
			char *keys[32];
			int nk = 0;
			Cons *c = NULL;
			if (sqlite3_prepare_v2(db, "SELECT name, desc FROM pragma_index_xinfo(?1) WHERE key = 1 ORDER BY seqno", -1, &cs, NULL) != SQLITE_OK) continue;
			sqlite3_bind_text(cs, 1, name, -1, SQLITE_TRANSIENT);
			if (constraint) {
				while (nk < 32 && sqlite3_step(cs) == SQLITE_ROW) keys[nk++] = dup_col(cs, 0);
				c = match_cons(&T, 'U', keys, nk, taken);
				while (nk) free(keys[--nk]);
				sqlite3_reset(cs);
			}
			index_records(&idx, &ni, cs, c ? c->name : name, sqlite3_column_int(st, 1), 0, constraint);
		}
		sqlite3_finalize(st);
	}

	/* foreign keys, one record per column pair */
	if (sqlite3_prepare_v2(db, "SELECT id, \"table\", \"from\", \"to\", on_update, on_delete, seq FROM pragma_foreign_key_list(?1) ORDER BY id, seq", -1, &st, NULL) == SQLITE_OK) {
		sqlite3_bind_text(st, 1, tbl, -1, SQLITE_TRANSIENT);
		int rc = sqlite3_step(st);
		while (rc == SQLITE_ROW) {
			int id = sqlite3_column_int(st, 0), n = 0;
			char *from[32], *to[32], *ref = NULL, *upd = dup_col(st, 4), *del = dup_col(st, 5);
			char *rsql = table_sql(db, (const char *)sqlite3_column_text(st, 1), &ref);
			if (!ref) ref = dup_col(st, 1);
			for (; rc == SQLITE_ROW && sqlite3_column_int(st, 0) == id; rc = sqlite3_step(st)) {
				if (n == 32) continue;
				from[n] = dup_col(st, 2);
				to[n] = dup_col(st, 3);
				if (!to[n] && sqlite3_prepare_v2(db, "SELECT name FROM pragma_table_info(?1) WHERE pk = ?2", -1, &cs, NULL) == SQLITE_OK) {
					sqlite3_bind_text(cs, 1, ref, -1, SQLITE_TRANSIENT);
					sqlite3_bind_int(cs, 2, n + 1);
					if (sqlite3_step(cs) == SQLITE_ROW) to[n] = dup_col(cs, 0);
					sqlite3_finalize(cs);
				}
				n++;
			}
			Cons *c = match_cons(&T, 'F', from, n, taken);
			char *gen = NULL, *pkn = pk_name(db, ref);
			if (!c && asprintf(&gen, "FK_%s_%d", tbl, id + 1) < 0) gen = NULL;
			for (int k = 0; k < n; k++) {
				unsigned char r[1812] = { 0 };
				put_wstr(r, 0, 129, c ? c->name : gen);
				put_wstr(r, 258, 129, ref);
				put_wstr(r, 516, 129, pkn);
				put_wstr(r, 774, 129, upd);
				put_wstr(r, 1032, 129, del);
				put_wstr(r, 1290, 129, to[k]);
				put_wstr(r, 1548, 129, from[k]);
				buf_put(&fks, r, 1812);
				nf++;
				free(from[k]);
				free(to[k]);
			}
			free(gen); free(pkn); free(rsql); free(ref); free(upd); free(del);
		}
		sqlite3_finalize(st);
	}

	buf_i32(out, nc);
	buf_i32(out, 24);
	buf_i32(out, ni);
	buf_i32(out, 24 + cols.len);
	buf_i32(out, nf);
	buf_i32(out, 24 + cols.len + idx.len);
	buf_put(out, cols.d, cols.len);
	buf_put(out, idx.d, idx.len);
	buf_put(out, fks.d, fks.len);
	free(cols.d); free(idx.d); free(fks.d);
	free_table(&T);
	free(sql);
	free(tbl);
	return 1;
}

/* ------------------------------------------------------------------------------------ exports */

/* the pipe's current database, or NULL with the device's error set */
static sqlite3 *pipe_db(Pipe *p)
{
	sqlite3 *db = p && dssce_pipe_is_open(p) ? dssce_pipe_db(p) : NULL;
	if (p && !db) dssce_set_error(p, E_FAIL, "The database is not open.");
	return db;
}

static BOOL done(Pipe *p, int ok, char *err)
{
	if (!ok && p && err) dssce_set_error(p, E_FAIL, err);
	free(err);
	dssce_unlock();
	return ok;
}

BOOL GetTableSchemaInfo(void *ph, const uint16_t *table)
{
	dssce_lock();
	Pipe *p = dssce_pipe(ph);
	sqlite3 *db = pipe_db(p);
	char *err = NULL, *tbl = dssce_utf8(table);
	Buf b = { 0 };
	int ok = db && tbl && schema_info(db, tbl, &b, &err);
	if (ok) dssce_queue(p, 523, b.d, b.len);
	free(b.d);
	free(tbl);
	return done(p, ok, err);
}

/* run one statement in a savepoint with an update of the identity metadata */
static int alter(sqlite3 *db, const char *sql, const char *meta, const char *a, const char *b, const char *c, char **err)
{
	sqlite3_stmt *st;
	int ok = exec(db, "SAVEPOINT dssce_ddl", err);
	if (ok) ok = exec(db, sql, err);
	if (ok && sqlite3_prepare_v2(db, meta, -1, &st, NULL) == SQLITE_OK) {
		sqlite3_bind_text(st, 1, a, -1, SQLITE_TRANSIENT);
		sqlite3_bind_text(st, 2, b, -1, SQLITE_TRANSIENT);
		if (c) sqlite3_bind_text(st, 3, c, -1, SQLITE_TRANSIENT);
		sqlite3_step(st);
		sqlite3_finalize(st);
	}
	if (!ok) exec(db, "ROLLBACK TO dssce_ddl", NULL);
	exec(db, "RELEASE dssce_ddl", NULL);
	return ok;
}

BOOL TableRename(void *ph, const uint16_t *oldName, const uint16_t *newName)
{
	dssce_lock();
	Pipe *p = dssce_pipe(ph);
	sqlite3 *db = pipe_db(p);
	char *err = NULL, *o = dssce_utf8(oldName), *n = dssce_utf8(newName);
	int ok = 0;
	if (db && o && n) {
		char *sql = sqlite3_mprintf("ALTER TABLE \"%w\" RENAME TO \"%w\"", o, n);
		ok = alter(db, sql, "UPDATE __dssce_identity SET tbl=?2 WHERE tbl=?1", o, n, NULL, &err);
		sqlite3_free(sql);
	}
	free(o);
	free(n);
	return done(p, ok, err);
}

BOOL ColumnRename(void *ph, const uint16_t *table, const uint16_t *oldName, const uint16_t *newName)
{
	dssce_lock();
	Pipe *p = dssce_pipe(ph);
	sqlite3 *db = pipe_db(p);
	char *err = NULL, *t = dssce_utf8(table), *o = dssce_utf8(oldName), *n = dssce_utf8(newName);
	int ok = 0;
	if (db && t && o && n) {
		char *sql = sqlite3_mprintf("ALTER TABLE \"%w\" RENAME COLUMN \"%w\" TO \"%w\"", t, o, n);
		ok = alter(db, sql, "UPDATE __dssce_identity SET col=?3 WHERE tbl=?1 AND col=?2", t, o, n, &err);
		sqlite3_free(sql);
	}
	free(t); free(o); free(n);
	return done(p, ok, err);
}

/* An index made by CREATE INDEX is made again under the new name; a primary key or unique
   constraint gets the new name in its table's text. */
BOOL IndexRename(void *ph, const uint16_t *table, const uint16_t *oldName, const uint16_t *newName)
{
	dssce_lock();
	Pipe *p = dssce_pipe(ph);
	sqlite3 *db = pipe_db(p);
	char *err = NULL, *t = dssce_utf8(table), *o = dssce_utf8(oldName), *n = dssce_utf8(newName);
	int ok = 0;
	sqlite3_stmt *st = db && t && o && n ? row(db, "SELECT sql FROM sqlite_master WHERE type='index' AND name=?1 COLLATE NOCASE "
		"AND tbl_name=?2 COLLATE NOCASE AND sql IS NOT NULL", o, t) : NULL;
	if (st) {
		Lex L;
		char *isql = dup_col(st, 0);
		sqlite3_finalize(st);
		lex(&L, isql);
		int j = 0;
		while (j < L.n && !is_kw(&L, j, "INDEX")) j++;
		j += is_kw(&L, j + 1, "IF") ? 4 : 1;
		const char **repl = calloc(L.n + 1, sizeof(char *));
		char *q = sqlite3_mprintf("\"%w\"", n), *drop = sqlite3_mprintf("DROP INDEX \"%w\"", o);
		if (j < L.n) repl[j] = q;
		char *nsql = emit(&L, repl);
		ok = exec(db, "SAVEPOINT dssce_ddl", &err) && exec(db, drop, &err) && exec(db, nsql, &err);
		if (!ok) exec(db, "ROLLBACK TO dssce_ddl", NULL);
		exec(db, "RELEASE dssce_ddl", NULL);
		sqlite3_free(q); sqlite3_free(drop);
		free(nsql); free(repl); free(L.t); free(isql);
	} else if (db && t && o && n) {
		Table T;
		char *real = NULL, *tsql = table_sql(db, t, &real);
		if (tsql && parse_table(&T, tsql, real)) {
			Cons *c = find_cons(&T, o);
			if (c && (c->kind == 'P' || c->kind == 'U')) {
				char *nsql = edit_table(&T, tsql, NULL, c, n, NULL);
				ok = rebuild(db, real, nsql, 0, &err);
				free(nsql);
			} else err = errf("The specified index does not exist. [ %s ]", o);
			free_table(&T);
		} else err = errf("The specified table does not exist. [ %s ]", t);
		free(tsql);
		free(real);
	}
	free(t); free(o); free(n);
	return done(p, ok, err);
}

typedef struct { uint16_t strTableSrc[129], strTableTgt[129]; int nColumns; } SCHTableTransfer;
typedef struct { uint16_t strColumnSrc[129], strColumnTgt[129]; int iColumnSrc, iColumnTgt; } SCHColumnMap;

/* Copies the mapped columns (all columns of the same name when none is mapped) of one table into
   another of the same database: Progress (12), then Ok (10) or Fail (11) with an error-queue
   message. */
BOOL TableTransfer(void *ph, SCHTableTransfer *xfer, SCHColumnMap *map)
{
	dssce_lock();
	Pipe *p = dssce_pipe(ph);
	sqlite3 *db = pipe_db(p);
	if (!db || !xfer) return done(p, 0, NULL);
	char *err = NULL, *src = dssce_utf8(xfer->strTableSrc), *tgt = dssce_utf8(xfer->strTableTgt);
	Txt into = { 0 }, from = { 0 };
	int n = 0, ok;
	for (int i = 0; map && i < xfer->nColumns && i < 1024; i++) {
		char *s = dssce_utf8(map[i].strColumnSrc), *t = dssce_utf8(map[i].strColumnTgt);
		if (*s && *t) {
			char *a = sqlite3_mprintf("%s\"%w\"", n ? ", " : "", t), *b = sqlite3_mprintf("%s\"%w\"", n ? ", " : "", s);
			tx_add(&into, a, -1);
			tx_add(&from, b, -1);
			sqlite3_free(a);
			sqlite3_free(b);
			n++;
		}
		free(s);
		free(t);
	}
	char *sql = NULL;
	if (n) sql = sqlite3_mprintf("INSERT INTO \"%w\" (%s) SELECT %s FROM \"%w\"", tgt, into.s, from.s, src);
	else {
		sqlite3_stmt *st = row(db, "SELECT group_concat('\"' || replace(t.name, '\"', '\"\"') || '\"', ', ') FROM pragma_table_info(?1) t "
			"JOIN pragma_table_info(?2) s ON s.name = t.name COLLATE NOCASE", tgt, src);
		const char *list = st ? (const char *)sqlite3_column_text(st, 0) : NULL;
		if (list) sql = sqlite3_mprintf("INSERT INTO \"%w\" (%s) SELECT %s FROM \"%w\"", tgt, list, list, src);
		if (st) sqlite3_finalize(st);
	}
	dssce_queue(p, CMD_PROGRESS, NULL, 0);
	ok = sql && exec(db, "SAVEPOINT dssce_copy", &err) && exec(db, sql, &err);
	if (sql) {
		if (!ok) exec(db, "ROLLBACK TO dssce_copy", NULL);
		exec(db, "RELEASE dssce_copy", NULL);
	}
	if (ok) dssce_queue(p, CMD_OK, NULL, 0);
	else {
		int len;
		if (!err) err = errf("The tables have no columns to copy. [ %s ]", src);
		unsigned char *pl = dssce_error_payload(E_FAIL, err, 1, &len);
		dssce_queue_error(p, CMD_FAIL, pl, len);
		dssce_queue(p, CMD_FAIL, NULL, 0);
		free(pl);
	}
	sqlite3_free(sql);
	free(into.s); free(from.s); free(src); free(tgt); free(err);
	return done(p, 1, NULL);
}

/* Checks the source database and writes a repaired (rebuilt) copy to the destination; the reply
   is Ok (10), or Error (1) with the device's message. 0 only when there is no open pipe. */
static int repair(void *ph, const uint16_t *src, const uint16_t *dst)
{
	char s[4096], d[4096], *err = NULL;
	struct stat sb;
	sqlite3 *db = NULL;
	sqlite3_stmt *st;
	dssce_lock();
	Pipe *p = dssce_pipe(ph);
	if (!p || !dssce_pipe_is_open(p)) { dssce_unlock(); return 0; }
	char *name = dssce_utf8(src);
	if (!src || !dst || !dssce_host_path(src, s, sizeof s) || !dssce_host_path(dst, d, sizeof d)) err = strdup("The path is not valid.");
	else if (stat(s, &sb) != 0) err = errf("The database file cannot be found. Check the path to the database. [ File name = %s ]", name);
	else if (sqlite3_open_v2(s, &db, SQLITE_OPEN_READONLY, NULL) != SQLITE_OK) err = strdup(sqlite3_errmsg(db));
	else {
		if (sqlite3_prepare_v2(db, "PRAGMA integrity_check", -1, &st, NULL) != SQLITE_OK) err = strdup(sqlite3_errmsg(db));
		else {
			if (sqlite3_step(st) == SQLITE_ROW && strcmp((const char *)sqlite3_column_text(st, 0), "ok"))
				err = dup_col(st, 0);
			sqlite3_finalize(st);
		}
		/* the copy is rebuilt from the rows, so a check that failed on an index only is repaired */
		if (sqlite3_prepare_v2(db, "VACUUM INTO ?1", -1, &st, NULL) == SQLITE_OK) {
			sqlite3_bind_text(st, 1, d, -1, SQLITE_TRANSIENT);
			if (sqlite3_step(st) == SQLITE_DONE) { free(err); err = NULL; }
			else if (!err) err = strdup(sqlite3_errmsg(db));
			sqlite3_finalize(st);
		} else if (!err) err = strdup(sqlite3_errmsg(db));
	}
	sqlite3_close(db);
	if (err) {
		int len;
		unsigned char *pl = dssce_error_payload(E_FAIL, err, 1, &len);
		dssce_queue(p, CMD_ERROR, pl, len);
		free(pl);
	} else dssce_queue(p, CMD_OK, NULL, 0);
	free(err);
	free(name);
	dssce_unlock();
	return 1;
}

int RepairDatabase3(void *ph, const uint16_t *src, const uint16_t *dst, int option)
{
	(void)option;
	return repair(ph, src, dst);
}

int RepairDatabase(void *ph, const uint16_t *src, const uint16_t *dst, int option, int version)
{
	(void)option;
	(void)version;
	return repair(ph, src, dst);
}

/* Change tracking: no caller reads tracked changes (nothing handles ChangedRow), and this device
   keeps none, so it says so: 0, with the device's error. */
static int track(void *ph, void *dbh)
{
	dssce_lock();
	Pipe *p = dssce_pipe(ph);
	(void)dbh;
	return done(p, 0, strdup("This device does not track changes."));
}

int SqlCeDbTrack(void *ph, void *dbh, int generation) { (void)generation; return track(ph, dbh); }
int SqlCeDbTrackMarked(void *ph, void *dbh, int generation) { (void)generation; return track(ph, dbh); }

typedef struct { int iIndex, nType; uint16_t strTableName[129], strColumnName[129]; int nSeed, nIncr; } ALTERIDENTITY;

/* new seed and increment of an identity column; the next row inserted gets the seed */
BOOL TableSetIdentity(void *ph, ALTERIDENTITY *a)
{
	dssce_lock();
	Pipe *p = dssce_pipe(ph);
	sqlite3 *db = pipe_db(p);
	char *err = NULL, *t = a ? dssce_utf8(a->strTableName) : NULL, *c = a ? dssce_utf8(a->strColumnName) : NULL;
	int ok = 0, seed, incr;
	if (db && t && c) {
		if (!ident_info(db, t, c, &seed, &incr)) err = errf("The column is not an identity column. [ %s ]", c);
		else ok = ident_register(db, t, c, a->nSeed, a->nIncr, &err);
	}
	free(t);
	free(c);
	return done(p, ok, err);
}
