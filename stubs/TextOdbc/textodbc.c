/*
 * Stand-in for the Microsoft Text ODBC driver ("Microsoft Text-Treiber (*.txt; *.csv)"), which
 * Linux does not have: a small ODBC driver that unixODBC loads, built and registered by
 * stubs/TextOdbc/register. The connection string's dbq names a folder; "SELECT * FROM <file>"
 * reads <folder>/<file>, comma-separated text whose first line holds the column names (double
 * quotes around a value may hold commas, "" inside them is one quote). Each later line is a row,
 * every column is text and an empty field is NULL. Bytes are read as Latin-1. unixODBC maps the
 * program's wide calls onto these ANSI ones, reads errors through SQLError and answers any
 * function missing here as not supported.
 */
#include <stdio.h>
#include <stdlib.h>
#include <string.h>
#include <strings.h>
#include <sql.h>
#include <sqlext.h>

#define MAX_COLUMNS 255

typedef struct Handle {
    struct Handle *parent;          /* a statement's connection */
    char state[6];                  /* the last error, empty when none */
    char message[1024];
    char folder[4096];              /* a connection's dbq */
    char *text;                     /* a statement's file, parsed in place */
    char *next;                     /* where the next line starts */
    int columns;
    char *names[MAX_COLUMNS];
    char *row[MAX_COLUMNS];         /* the fetched row, NULL where empty */
    int fetched;
    int getColumn;                  /* SQLGetData's column and how much of it was handed out */
    size_t getOffset;
} Handle;

static SQLRETURN fail(Handle *h, const char *state, const char *message, const char *detail)
{
    snprintf(h->state, sizeof h->state, "%s", state);
    snprintf(h->message, sizeof h->message, "[AlteVan][Text driver stand-in] %.100s%.800s", message, detail);
    return SQL_ERROR;
}

static void copy_out(const char *value, SQLCHAR *buffer, SQLSMALLINT size, SQLSMALLINT *length)
{
    if (buffer && size > 0) snprintf((char *)buffer, size, "%s", value);
    if (length) *length = (SQLSMALLINT)strlen(value);
}

/* Splits the line at h->next into fields (quotes removed, NULL where empty); returns their count. */
static int read_line(Handle *h, char **fields)
{
    char *r = h->next;
    int count = 0;
    while (*r == '\r' || *r == '\n') r++;
    if (*r == '\0') return 0;
    for (;;) {
        char *start = r, *w = r, end;
        int quoted = 0;
        while (*r && (quoted || (*r != ',' && *r != '\r' && *r != '\n'))) {
            if (*r == '"' && quoted && r[1] == '"') { *w++ = '"'; r += 2; }
            else if (*r == '"') { quoted = !quoted; r++; }
            else *w++ = *r++;
        }
        end = *r;
        *w = '\0';
        if (count < MAX_COLUMNS) fields[count++] = w == start ? NULL : start;
        if (end == '\0') break;
        r++;
        if (end != ',') break;
    }
    h->next = r;
    return count;
}

static void close_cursor(Handle *h)
{
    free(h->text);
    h->text = h->next = NULL;
    h->columns = h->fetched = 0;
}

SQLRETURN SQL_API SQLAllocHandle(SQLSMALLINT type, SQLHANDLE input, SQLHANDLE *output)
{
    Handle *h = calloc(1, sizeof(Handle));
    if (!h) return SQL_ERROR;
    h->parent = input;
    *output = h;
    return SQL_SUCCESS;
}

SQLRETURN SQL_API SQLFreeHandle(SQLSMALLINT type, SQLHANDLE handle)
{
    close_cursor(handle);
    free(handle);
    return SQL_SUCCESS;
}

SQLRETURN SQL_API SQLDriverConnect(SQLHDBC dbc, SQLHWND window, SQLCHAR *in, SQLSMALLINT inLength,
                                   SQLCHAR *out, SQLSMALLINT outSize, SQLSMALLINT *outLength,
                                   SQLUSMALLINT completion)
{
    Handle *h = dbc;
    char text[4096];
    const char *key;
    snprintf(text, sizeof text, "%.*s", inLength == SQL_NTS ? (int)strlen((char *)in) : inLength, (char *)in);
    for (key = text; *key; key++) {
        if ((key == text || key[-1] == ';') && strncasecmp(key, "dbq=", 4) == 0) {
            snprintf(h->folder, sizeof h->folder, "%.*s", (int)strcspn(key + 4, ";"), key + 4);
        }
    }
    copy_out(text, out, outSize, outLength);
    return SQL_SUCCESS;
}

SQLRETURN SQL_API SQLDisconnect(SQLHDBC dbc)
{
    return SQL_SUCCESS;
}

SQLRETURN SQL_API SQLGetInfo(SQLHDBC dbc, SQLUSMALLINT type, SQLPOINTER value, SQLSMALLINT size,
                             SQLSMALLINT *length)
{
    if (type == SQL_DRIVER_ODBC_VER) {
        copy_out("03.00", value, size, length);
        return SQL_SUCCESS;
    }
    return fail(dbc, "HY096", "Information type not supported", "");
}

SQLRETURN SQL_API SQLExecDirect(SQLHSTMT stmt, SQLCHAR *sql, SQLINTEGER sqlLength)
{
    Handle *h = stmt;
    char text[4096], select[8], from[8], table[1024], path[8192];
    int used = 0;
    FILE *file;
    long size;
    snprintf(text, sizeof text, "%.*s", sqlLength == SQL_NTS ? (int)strlen((char *)sql) : (int)sqlLength, (char *)sql);
    if (sscanf(text, " %7s * %7s %1023s %n", select, from, table, &used) != 3 || text[used] != '\0'
        || strcasecmp(select, "SELECT") != 0 || strcasecmp(from, "FROM") != 0) {
        return fail(h, "HYC00", "Only SELECT * FROM <file> is supported: ", text);
    }
    snprintf(path, sizeof path, "%s/%s", h->parent->folder, table);
    file = fopen(path, "rb");
    if (!file) return fail(h, "42S02", "Could not find the file ", path);
    close_cursor(h);
    if (fseek(file, 0, SEEK_END) == 0 && (size = ftell(file)) >= 0 && (h->text = calloc(size + 1, 1))) {
        rewind(file);
        if (fread(h->text, 1, size, file) != (size_t)size) close_cursor(h);
    }
    fclose(file);
    if (!h->text) return fail(h, "HY000", "Could not read the file ", path);
    h->next = h->text;
    h->columns = read_line(h, h->names);
    return SQL_SUCCESS;
}

SQLRETURN SQL_API SQLNumResultCols(SQLHSTMT stmt, SQLSMALLINT *count)
{
    *count = ((Handle *)stmt)->columns;
    return SQL_SUCCESS;
}

SQLRETURN SQL_API SQLRowCount(SQLHSTMT stmt, SQLLEN *count)
{
    *count = -1;
    return SQL_SUCCESS;
}

SQLRETURN SQL_API SQLColAttribute(SQLHSTMT stmt, SQLUSMALLINT column, SQLUSMALLINT field,
                                  SQLPOINTER text, SQLSMALLINT size, SQLSMALLINT *length,
                                  SQLLEN *number)
{
    Handle *h = stmt;
    if (column < 1 || column > h->columns) return fail(h, "07009", "Invalid descriptor index", "");
    switch (field) {
    case SQL_DESC_NAME:
        copy_out(h->names[column - 1] ? h->names[column - 1] : "", text, size, length);
        return SQL_SUCCESS;
    case SQL_DESC_CONCISE_TYPE:
        *number = SQL_VARCHAR;
        return SQL_SUCCESS;
    }
    return fail(h, "HY091", "Descriptor field not supported", "");
}

SQLRETURN SQL_API SQLFetch(SQLHSTMT stmt)
{
    Handle *h = stmt;
    int i, count;
    if (!h->text) return fail(h, "24000", "Invalid cursor state", "");
    count = read_line(h, h->row);
    h->fetched = count > 0;
    if (count == 0) return SQL_NO_DATA;
    for (i = count; i < h->columns; i++) h->row[i] = NULL;
    h->getColumn = 0;
    return SQL_SUCCESS;
}

SQLRETURN SQL_API SQLGetData(SQLHSTMT stmt, SQLUSMALLINT column, SQLSMALLINT type, SQLPOINTER value,
                             SQLLEN size, SQLLEN *indicator)
{
    Handle *h = stmt;
    const char *data;
    SQLWCHAR *out = value;
    size_t left, fit, i;
    if (!h->fetched) return fail(h, "24000", "Invalid cursor state", "");
    if (column < 1 || column > h->columns) return fail(h, "07009", "Invalid descriptor index", "");
    if (type != SQL_C_WCHAR) return fail(h, "07006", "Only text can be read", "");
    data = h->row[column - 1];
    if (!data) {
        *indicator = SQL_NULL_DATA;
        return SQL_SUCCESS;
    }
    if (column != h->getColumn) {
        h->getColumn = column;
        h->getOffset = 0;
    }
    left = strlen(data) - h->getOffset;
    if (left == 0) return SQL_NO_DATA;
    fit = size >= (SQLLEN)sizeof(SQLWCHAR) ? size / sizeof(SQLWCHAR) - 1 : 0;
    if (fit > left) fit = left;
    for (i = 0; i < fit; i++) out[i] = (unsigned char)data[h->getOffset + i];
    if (size >= (SQLLEN)sizeof(SQLWCHAR)) out[fit] = 0;
    *indicator = left * sizeof(SQLWCHAR);
    h->getOffset += fit;
    if (fit < left) {
        snprintf(h->state, sizeof h->state, "01004");
        snprintf(h->message, sizeof h->message, "String data, right truncated");
        return SQL_SUCCESS_WITH_INFO;
    }
    return SQL_SUCCESS;
}

SQLRETURN SQL_API SQLMoreResults(SQLHSTMT stmt)
{
    return SQL_NO_DATA;
}

SQLRETURN SQL_API SQLFreeStmt(SQLHSTMT stmt, SQLUSMALLINT option)
{
    if (option == SQL_CLOSE) close_cursor(stmt);
    return SQL_SUCCESS;
}

SQLRETURN SQL_API SQLError(SQLHENV env, SQLHDBC dbc, SQLHSTMT stmt, SQLCHAR *state,
                           SQLINTEGER *native, SQLCHAR *message, SQLSMALLINT size,
                           SQLSMALLINT *length)
{
    Handle *h = stmt ? stmt : dbc ? dbc : env;
    if (h->state[0] == '\0') return SQL_NO_DATA;
    copy_out(h->state, state, 6, NULL);
    if (native) *native = 0;
    copy_out(h->message, message, size, length);
    h->state[0] = '\0';
    return SQL_SUCCESS;
}
