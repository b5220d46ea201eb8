/* Stand-in for the ODBC driver "Microsoft Access Driver (*.mdb)" (not to be had on Linux).
   It registers under that name (odbcinst.ini, made by build.sh) and hands every call on to
   Debian's SQLite ODBC driver, which this library is linked against: the driver manager finds
   each SQL* function there, except the connect call below, which rewrites the Access
   connection string: DBQ=<path> becomes Database=<path> with '\' as '/', and NoCreat=1 is
   added so that a missing .mdb file fails as it does in Access. Each .mdb is an SQLite file.
   The SQLite driver has no wide (W) calls: the driver manager turns wide calls into these. */
#include <dlfcn.h>
#include <stdio.h>
#include <stdlib.h>
#include <string.h>
#include <strings.h>
#include <sql.h>
#include <sqlext.h>

#ifndef SQLITE_ODBC_LIB
#define SQLITE_ODBC_LIB "libsqlite3odbc.so"
#endif

/* Rewrites "a=b;DBQ=c:\x.mdb;..." into "Database=c:/x.mdb;NoCreat=1;a=b;..." (FILEDSN and Driver left out). */
static char *rewrite(const char *in)
{
    size_t n = strlen(in);
    char *out = calloc(1, 2 * n + 32), *db = calloc(1, n + 1);
    char *copy = strdup(in), *save = NULL, *tok;
    char *rest = calloc(1, n + 2);
    for (tok = strtok_r(copy, ";", &save); tok; tok = strtok_r(NULL, ";", &save)) {
        while (*tok == ' ') tok++;
        if (!strncasecmp(tok, "DBQ=", 4)) {
            strcpy(db, tok + 4);
            for (char *p = db; *p; p++) if (*p == '\\') *p = '/';
        } else if (strncasecmp(tok, "FILEDSN=", 8) && strncasecmp(tok, "Driver=", 7) && *tok) {
            strcat(rest, tok);
            strcat(rest, ";");
        }
    }
    sprintf(out, "Database=%s;NoCreat=1;%s", db, rest);
    free(copy); free(db); free(rest);
    return out;
}

static void *real(const char *name)
{
    static void *lib;
    if (!lib) lib = dlopen(SQLITE_ODBC_LIB, RTLD_NOW);
    return lib ? dlsym(lib, name) : NULL;
}

typedef SQLRETURN (*connect_a)(SQLHDBC, SQLHWND, SQLCHAR *, SQLSMALLINT, SQLCHAR *, SQLSMALLINT,
                               SQLSMALLINT *, SQLUSMALLINT);

SQLRETURN SQL_API SQLDriverConnect(SQLHDBC dbc, SQLHWND hwnd, SQLCHAR *in, SQLSMALLINT inLen,
                                   SQLCHAR *out, SQLSMALLINT outMax, SQLSMALLINT *outLen,
                                   SQLUSMALLINT completion)
{
    char *s = inLen == SQL_NTS ? strdup((char *)in) : strndup((char *)in, inLen);
    char *conn = rewrite(s);
    SQLRETURN r = ((connect_a)real("SQLDriverConnect"))(dbc, hwnd, (SQLCHAR *)conn, SQL_NTS, out,
                                                         outMax, outLen, SQL_DRIVER_NOPROMPT);
    free(s); free(conn);
    return r;
}
