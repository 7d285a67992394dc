/* Stand-in for kernel32 on machines without Windows: just the two calls that INI2XML.Convert makes,
   GetPrivateProfileSectionNamesA and GetPrivateProfileSectionA, reading the INI file for real.
   kernel32.targets builds it as libkernel32.so beside LorsaTro.dll, where Mono finds it for
   Lib "kernel32". */
#define _GNU_SOURCE
#include <ctype.h>
#include <stdio.h>
#include <stdlib.h>
#include <string.h>
#include <strings.h>

/* Drops the blanks around s in place; returns its new start and its length in *len. */
static char *trim(char *s, size_t *len)
{
    size_t n;
    while (isspace((unsigned char)*s))
        s++;
    n = strlen(s);
    while (n > 0 && isspace((unsigned char)s[n - 1]))
        n--;
    s[n] = 0;
    *len = n;
    return s;
}

/* Adds s, ended by a null, and one more null after it. When that does not fit, copies what fits,
   ends the buffer with two nulls, sets *pos to size - 2 and returns 0. */
static int put(char *buf, int size, int *pos, const char *s, size_t len)
{
    if (*pos + (long)len + 2 > size) {
        if (size - 2 > *pos)
            memcpy(buf + *pos, s, size - 2 - *pos);
        buf[size - 2] = buf[size - 1] = 0;
        *pos = size - 2;
        return 0;
    }
    memcpy(buf + *pos, s, len);
    *pos += len;
    buf[(*pos)++] = 0;
    buf[*pos] = 0;
    return 1;
}

/* Lists the section names of the file (section NULL), or the lines of that section, key=value or
   a line without "=" as it stands, into buf; returns the characters copied, not counting the last
   null. */
static int list(const char *section, char *buf, int size, const char *file)
{
    FILE *f = fopen(file, "r");
    char *line = NULL, *s, *end, *value;
    size_t cap = 0, len, vlen;
    int pos = 0, in = 0;

    buf[0] = 0;
    if (f == NULL)
        return 0;
    while (getline(&line, &cap, f) != -1) {
        s = trim(line, &len);
        if (len == 0 || *s == ';')
            continue;
        if (*s == '[') {
            if ((end = strchr(s, ']')) != NULL)
                *end = 0;
            s = trim(s + 1, &len);
            if (section != NULL)
                in = strcasecmp(s, section) == 0;
            else if (!put(buf, size, &pos, s, len))
                break;
        } else if (in) {
            if ((end = strchr(s, '=')) != NULL) {
                *end = 0;
                trim(s, &len);
                value = trim(end + 1, &vlen);
                s[len] = '=';
                memmove(s + len + 1, value, vlen);
                len += 1 + vlen;
            }
            if (!put(buf, size, &pos, s, len))
                break;
        }
    }
    free(line);
    fclose(f);
    return pos;
}

int GetPrivateProfileSectionNamesA(char *lpReturnedString, int nSize, const char *lpFileName)
{
    return list(NULL, lpReturnedString, nSize, lpFileName);
}

int GetPrivateProfileSectionA(const char *lpAppName, char *lpReturnedString, int nSize,
                              const char *lpFileName)
{
    return list(lpAppName, lpReturnedString, nSize, lpFileName);
}
