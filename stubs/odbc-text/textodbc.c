/* Stand-in for the Windows "Microsoft Text Driver (*.txt; *.csv)", which this machine lacks: a small
 * ODBC driver that unixODBC loads by that name (see odbcinst.ini beside this file). Dbq names a folder
 * (backslashes are separators); the folder is the database and each file in it a table. The only
 * statement is "select * from [name]" ("]]" inside the brackets stands for "]"): the first line of
 * the file holds the column names, fields are separated by commas, a field in double quotes may hold
 * commas and doubled quotes, every column is text and an empty field is NULL. Any other statement,
 * or a file that isn't there, fails with a diagnostic. Only the calls that OdbcConnection.Open,
 * OdbcDataAdapter.Fill and Close/Dispose make are here; unixODBC maps the W calls onto them. */
#define _GNU_SOURCE
#include <stdio.h>
#include <stdlib.h>
#include <string.h>
#include <strings.h>
#include <sys/stat.h>
#include <iconv.h>
#include <sql.h>
#include <sqlext.h>

/* Every handle starts with its last diagnostic. */
typedef struct { char state[6]; char message[512]; } Diag;
typedef struct { Diag diag; char dir[1024]; } Dbc;
typedef struct {
    Diag diag;
    Dbc *dbc;
    char *text;      /* the file, split in place into cells */
    char **cells;    /* the header, then ncols cells for each row; NULL for an empty field */
    int ncols, nrows, row, count;
    int col;         /* the column SQLGetData last read, and how much of it it has handed out */
    size_t sent;
} Stmt;

static SQLRETURN fail(void *handle, const char *state, const char *message, const char *what)
{
    Diag *d = handle;
    snprintf(d->state, sizeof d->state, "%s", state);
    snprintf(d->message, sizeof d->message, "%s%s", message, what);
    return SQL_ERROR;
}

static void clear(Stmt *s)
{
    free(s->text);
    free(s->cells);
    s->text = NULL;
    s->cells = NULL;
    s->ncols = s->nrows = s->count = 0;
}

static void add(Stmt *s, char *cell)
{
    if (s->count % 64 == 0)
        s->cells = realloc(s->cells, (s->count + 64) * sizeof *s->cells);
    s->cells[s->count++] = cell;
}

/* Reads the field at *p, unquoting it in place; *end tells whether it closed its line. */
static char *field(char **p, int *end)
{
    char *q = *p, *start = q, *w = q;
    if (*q == '"') {
        for (q++; *q && (*q != '"' || q[1] == '"'); q++) {
            if (*q == '"')
                q++;
            *w++ = *q;
        }
        if (*q)
            q++;
    }
    while (*q && *q != ',' && *q != '\r' && *q != '\n')
        *w++ = *q++;
    *end = *q != ',';
    if (*q == ',')
        q++;
    else {
        if (*q == '\r')
            q++;
        if (*q == '\n')
            q++;
    }
    *w = 0;
    *p = q;
    return w == start ? NULL : start;
}

static void load(Stmt *s)
{
    char *p = s->text;
    int end, col;
    do
        add(s, field(&p, &end)), s->ncols++;
    while (!end);
    while (*p) {
        if (*p == '\r' || *p == '\n') {
            p++;
            continue;
        }
        for (col = 0, end = 0; !end; col++) {
            char *cell = field(&p, &end);
            if (col < s->ncols)
                add(s, cell);
        }
        for (; col < s->ncols; col++)
            add(s, NULL);
        s->nrows++;
    }
    s->row = -1;
}

SQLRETURN SQL_API SQLAllocHandle(SQLSMALLINT type, SQLHANDLE input, SQLHANDLE *output)
{
    if (type == SQL_HANDLE_DESC)
        return SQL_ERROR;
    *output = calloc(1, type == SQL_HANDLE_ENV ? sizeof(Diag) : type == SQL_HANDLE_DBC ? sizeof(Dbc) : sizeof(Stmt));
    if (type == SQL_HANDLE_STMT)
        ((Stmt *)*output)->dbc = input;
    return SQL_SUCCESS;
}

SQLRETURN SQL_API SQLFreeHandle(SQLSMALLINT type, SQLHANDLE handle)
{
    if (type == SQL_HANDLE_STMT)
        clear(handle);
    free(handle);
    return SQL_SUCCESS;
}

SQLRETURN SQL_API SQLSetEnvAttr(SQLHENV env, SQLINTEGER attribute, SQLPOINTER value, SQLINTEGER length)
{
    return SQL_SUCCESS;
}

SQLRETURN SQL_API SQLSetConnectAttr(SQLHDBC dbc, SQLINTEGER attribute, SQLPOINTER value, SQLINTEGER length)
{
    return SQL_SUCCESS;
}

SQLRETURN SQL_API SQLSetStmtAttr(SQLHSTMT stmt, SQLINTEGER attribute, SQLPOINTER value, SQLINTEGER length)
{
    return SQL_SUCCESS;
}

SQLRETURN SQL_API SQLDriverConnect(SQLHDBC handle, SQLHWND window, SQLCHAR *in, SQLSMALLINT inLength,
                                   SQLCHAR *out, SQLSMALLINT outMax, SQLSMALLINT *outLength, SQLUSMALLINT completion)
{
    Dbc *dbc = handle;
    char text[2048], *p;
    size_t n = 0;
    snprintf(text, sizeof text, "%.*s", inLength == SQL_NTS ? (int)strlen((char *)in) : inLength, (char *)in);
    for (p = text; (p = strcasestr(p, "dbq=")) && p != text && p[-1] != ';'; p++)
        ;
    for (p = p ? p + 4 : ""; *p && *p != ';' && n < sizeof dbc->dir - 1; p++)
        dbc->dir[n++] = *p == '\\' ? '/' : *p;
    dbc->dir[n] = 0;
    if (out && outMax > 0)
        snprintf((char *)out, outMax, "%s", text);
    if (outLength)
        *outLength = strlen(text);
    return SQL_SUCCESS;
}

SQLRETURN SQL_API SQLGetInfo(SQLHDBC handle, SQLUSMALLINT type, SQLPOINTER value, SQLSMALLINT max, SQLSMALLINT *length)
{
    const char *text = type == SQL_DRIVER_ODBC_VER ? "03.00" : type == SQL_DRIVER_NAME ? "libtextodbc.so" : NULL;
    if (!text)
        return fail(handle, "HY096", "Unknown information type", "");
    if (value && max > 0)
        snprintf(value, max, "%s", text);
    if (length)
        *length = strlen(text);
    return SQL_SUCCESS;
}

SQLRETURN SQL_API SQLDisconnect(SQLHDBC dbc)
{
    return SQL_SUCCESS;
}

SQLRETURN SQL_API SQLExecDirect(SQLHSTMT handle, SQLCHAR *sql, SQLINTEGER length)
{
    Stmt *s = handle;
    char text[1024], name[1024], path[2100], *q = name;
    struct stat st;
    FILE *f;
    size_t i;
    clear(s);
    snprintf(text, sizeof text, "%.*s", length == SQL_NTS ? (int)strlen((char *)sql) : (int)length, (char *)sql);
    if (strncasecmp(text, "select * from [", 15))
        return fail(s, "42000", "Only select * from [name] is understood: ", text);
    for (i = 15; text[i] && (text[i] != ']' || text[i + 1] == ']'); i++) {
        if (text[i] == ']')
            i++;
        *q++ = text[i];
    }
    *q = 0;
    if (text[i] != ']' || text[i + 1])
        return fail(s, "42000", "Syntax error: ", text);
    snprintf(path, sizeof path, "%s/%s", s->dbc->dir, name);
    if (stat(path, &st) || !S_ISREG(st.st_mode) || !(f = fopen(path, "rb")))
        return fail(s, "42S02", "No such table: ", path);
    s->text = calloc(1, st.st_size + 1);
    fread(s->text, 1, st.st_size, f);
    fclose(f);
    load(s);
    return SQL_SUCCESS;
}

SQLRETURN SQL_API SQLNumResultCols(SQLHSTMT handle, SQLSMALLINT *count)
{
    *count = ((Stmt *)handle)->ncols;
    return SQL_SUCCESS;
}

SQLRETURN SQL_API SQLRowCount(SQLHSTMT handle, SQLLEN *count)
{
    *count = -1;
    return SQL_SUCCESS;
}

SQLRETURN SQL_API SQLColAttribute(SQLHSTMT handle, SQLUSMALLINT col, SQLUSMALLINT field, SQLPOINTER text,
                                  SQLSMALLINT max, SQLSMALLINT *length, SQLLEN *number)
{
    Stmt *s = handle;
    const char *name = s->cells[col - 1] ? s->cells[col - 1] : "";
    if (field != SQL_DESC_NAME) {
        if (number)
            *number = field == SQL_DESC_CONCISE_TYPE ? SQL_VARCHAR : 0; /* every column is text */
        return SQL_SUCCESS;
    }
    if (text && max > 0)
        snprintf(text, max, "%s", name);
    if (length)
        *length = strlen(name);
    return SQL_SUCCESS;
}

SQLRETURN SQL_API SQLFetch(SQLHSTMT handle)
{
    Stmt *s = handle;
    if (!s->cells || s->row + 1 >= s->nrows)
        return SQL_NO_DATA;
    s->row++;
    s->col = 0;
    return SQL_SUCCESS;
}

/* A cell as SQLWCHAR text, for SQL_C_WCHAR. */
static char *utf16(char *cell, size_t *size)
{
    iconv_t cd = iconv_open("UTF-16LE", "UTF-8");
    size_t in = strlen(cell), out = in * 4 + 2;
    char *text = calloc(1, out), *w = text;
    iconv(cd, &cell, &in, &w, &out);
    iconv_close(cd);
    *size = w - text;
    return text;
}

/* Hands a cell out as SQL_C_CHAR or SQL_C_WCHAR text, in pieces when the buffer is too small. */
SQLRETURN SQL_API SQLGetData(SQLHSTMT handle, SQLUSMALLINT col, SQLSMALLINT type, SQLPOINTER buffer,
                             SQLLEN max, SQLLEN *indicator)
{
    Stmt *s = handle;
    char *cell = s->cells[(s->row + 1) * s->ncols + col - 1], *data;
    size_t size, left, n, unit = type == SQL_C_WCHAR ? 2 : 1;
    SQLRETURN ret = SQL_SUCCESS;
    if (col != s->col)
        s->col = col, s->sent = 0;
    if (!cell) {
        *indicator = SQL_NULL_DATA;
        return SQL_SUCCESS;
    }
    data = unit == 2 ? utf16(cell, &size) : (size = strlen(cell), cell);
    left = size - s->sent;
    if (s->sent && !left)
        ret = SQL_NO_DATA;
    else {
        n = max >= (SQLLEN)unit ? (max - unit) / unit * unit : 0;
        if (n > left)
            n = left;
        memcpy(buffer, data + s->sent, n);
        if (max >= (SQLLEN)unit)
            memset((char *)buffer + n, 0, unit);
        if (indicator)
            *indicator = left;
        s->sent += n;
        if (n < left)
            ret = SQL_SUCCESS_WITH_INFO, fail(s, "01004", "String data, right truncated", "");
    }
    if (data != cell)
        free(data);
    return ret;
}

SQLRETURN SQL_API SQLMoreResults(SQLHSTMT handle)
{
    return SQL_NO_DATA;
}

SQLRETURN SQL_API SQLFreeStmt(SQLHSTMT handle, SQLUSMALLINT option)
{
    if (option == SQL_CLOSE || option == SQL_DROP)
        clear(handle);
    if (option == SQL_DROP)
        free(handle);
    return SQL_SUCCESS;
}

SQLRETURN SQL_API SQLGetDiagField(SQLSMALLINT type, SQLHANDLE handle, SQLSMALLINT record, SQLSMALLINT field,
                                  SQLPOINTER value, SQLSMALLINT max, SQLSMALLINT *length)
{
    if (field != SQL_DIAG_NUMBER)
        return SQL_NO_DATA;
    *(SQLINTEGER *)value = ((Diag *)handle)->state[0] != 0;
    return SQL_SUCCESS;
}

SQLRETURN SQL_API SQLGetDiagRec(SQLSMALLINT type, SQLHANDLE handle, SQLSMALLINT record, SQLCHAR *state,
                                SQLINTEGER *native, SQLCHAR *message, SQLSMALLINT max, SQLSMALLINT *length)
{
    Diag *d = handle;
    if (record != 1 || !d->state[0])
        return SQL_NO_DATA;
    if (state)
        strcpy((char *)state, d->state);
    if (native)
        *native = 0;
    if (message && max > 0)
        snprintf((char *)message, max, "%s", d->message);
    if (length)
        *length = strlen(d->message);
    return SQL_SUCCESS;
}
