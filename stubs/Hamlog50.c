/* Stand-in for Hamlog50.dll, the logbook program's native library, for running under Mono.
 * Only dbf_open, dbf_rcount and dbf_close, as Hamlog.read_hdb_rec calls them: the logbook file
 * (hamlog.hdb) is a dBase III table, whose header they read for real. */
#include <fcntl.h>
#include <stdlib.h>
#include <string.h>
#include <unistd.h>

/* Hamlog.DbfHandle2 as marshalled: the dBase header's first 4 bytes (version and date of the
 * last update), its record count and header size, the current record and the open file. */
typedef struct {
    unsigned char LastUpdate[4];
    int Rcount;
    int hsize;
    int RecordNumber;
    int FileHandle;
    unsigned char Temp[260];
} DbfHandle2;

/* Returns 0 when the table is open; non-zero, with a count of 0, when it can't be read. */
int dbf_open(const char *path, DbfHandle2 *d)
{
    unsigned char h[12];
    char *p = strdup(path ? path : ""), *c;
    for (c = p; *c; c++)
        if (*c == '\\') *c = '/';
    memset(d, 0, sizeof *d);
    d->FileHandle = open(p, O_RDONLY);
    free(p);
    if (d->FileHandle < 0) return 1;
    if (read(d->FileHandle, h, sizeof h) != sizeof h) {
        close(d->FileHandle);
        d->FileHandle = -1;
        return 2;
    }
    memcpy(d->LastUpdate, h, 4);
    d->Rcount = h[4] | h[5] << 8 | h[6] << 16 | h[7] << 24;
    d->hsize = h[8] | h[9] << 8;
    return 0;
}

int dbf_rcount(DbfHandle2 *d)
{
    return d->Rcount;
}

void dbf_close(DbfHandle2 *d)
{
    if (d->FileHandle >= 0) close(d->FileHandle);
    d->FileHandle = -1;
}
