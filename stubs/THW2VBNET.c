/* Stand-in for THW2VBNET.dll, the logbook program's native library for VB.NET, for running
 * under Mono. Only the members the conversion calls: it reads the records of the logbook file,
 * a dBase III table, for real, one table per handle. Functions that report success return
 * non-zero for it and 0 for a failure. */
#include <stdio.h>
#include <stdlib.h>
#include <string.h>

#define HANDLES 4
#define FIELDS 128

static struct {
    FILE *f;
    unsigned count, hsize, rsize, fields, loaded;
    unsigned off[FIELDS], len[FIELDS];
    char *rec;
} table[HANDLES];

int InitHamlogDLL(void)
{
    return 1;
}

void HamlogClose(int handle, int i)
{
    if (handle < 0 || handle >= HANDLES || !table[handle].f) return;
    fclose(table[handle].f);
    free(table[handle].rec);
    memset(&table[handle], 0, sizeof table[handle]);
}

void DoneHamlogDLL(void)
{
    for (int h = 0; h < HANDLES; h++) HamlogClose(h, 0);
}

/* Opens the table at path for handle and reads its field list. */
int HamlogOpen(int handle, const char *path, int v)
{
    unsigned char h[32];
    if (handle < 0 || handle >= HANDLES) return 0;
    HamlogClose(handle, 0);
    char *p = strdup(path ? path : ""), *c;
    for (c = p; *c; c++)
        if (*c == '\\') *c = '/';
    FILE *f = fopen(p, "rb");
    free(p);
    if (!f) return 0;
    if (fread(h, 1, 32, f) != 32) {
        fclose(f);
        return 0;
    }
    table[handle].f = f;
    table[handle].count = h[4] | h[5] << 8 | h[6] << 16 | (unsigned)h[7] << 24;
    table[handle].hsize = h[8] | h[9] << 8;
    table[handle].rsize = h[10] | h[11] << 8;
    table[handle].rec = malloc(table[handle].rsize);
    unsigned off = 1;   /* after the record's deletion flag */
    while (table[handle].fields < FIELDS && fread(h, 1, 32, f) == 32 && h[0] != 0x0D) {
        table[handle].off[table[handle].fields] = off;
        table[handle].len[table[handle].fields++] = h[16];
        off += h[16];
    }
    return 1;
}

/* Loads record n (1-based) into the handle's buffer. */
int THW_read(int handle, int n, int i)
{
    if (handle < 0 || handle >= HANDLES || !table[handle].f) return 0;
    table[handle].loaded = 0;
    if (n < 1 || (unsigned)n > table[handle].count) return 0;
    if (fseek(table[handle].f, table[handle].hsize + (long)(n - 1) * table[handle].rsize, SEEK_SET) != 0 ||
        fread(table[handle].rec, 1, table[handle].rsize, table[handle].f) != table[handle].rsize)
        return 0;
    return table[handle].loaded = 1;
}

/* Copies field index (0-based) of the loaded record, trailing blanks cut, into s with a NUL. */
int THWVB_ReadBuffer(char *s, int buffersize, int handle, int index)
{
    int n = 0;
    if (buffersize < 1) return 0;
    if (handle >= 0 && handle < HANDLES && table[handle].loaded && index >= 0 && (unsigned)index < table[handle].fields) {
        const char *field = table[handle].rec + table[handle].off[index];
        n = table[handle].len[index];
        while (n > 0 && field[n - 1] == ' ') n--;
        if (n > buffersize - 1) n = buffersize - 1;
        memcpy(s, field, n);
    }
    s[n] = 0;
    return n;
}
