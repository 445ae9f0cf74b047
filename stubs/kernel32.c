/* Stand-in for the two Windows kernel32 functions that Form1 declares (GetVersionExA and
 * GetProductInfo), loaded with LD_PRELOAD: Mono maps kernel32.dll to its own runtime, where
 * preloaded symbols are found. The Windows version comes from STANDIN_WINVER as
 * "platform,major,minor,build,suitemask,producttype,CSD text"; unset, it is NT 10.0.19045. */
#include <stdio.h>
#include <stdlib.h>
#include <string.h>

typedef struct {
    unsigned int size, major, minor, build, platform;
    char csd[128];
    unsigned short spMajor, spMinor, suiteMask;
    unsigned char productType, reserved;
} OSVERSIONINFOEXA;

static void version(OSVERSIONINFOEXA *v)
{
    const char *s = getenv("STANDIN_WINVER");
    unsigned int suite = 0, type = 1;
    int csd = 0;
    memset(v, 0, sizeof *v);
    v->platform = 2; v->major = 10; v->build = 19045;
    if (s) {
        sscanf(s, "%u,%u,%u,%u,%u,%u,%n", &v->platform, &v->major, &v->minor, &v->build, &suite, &type, &csd);
        if (csd) strncpy(v->csd, s + csd, sizeof v->csd - 1);
    }
    v->suiteMask = (unsigned short)suite;
    v->productType = (unsigned char)type;
}

int GetVersionExA(OSVERSIONINFOEXA *o)
{
    OSVERSIONINFOEXA v;
    unsigned int size = o->size;
    if (size != 148 && size != sizeof v) return 0;
    version(&v);
    v.size = size;
    memcpy(o, &v, size);
    return 1;
}

int GetProductInfo(unsigned int major, unsigned int minor, unsigned int spMajor, unsigned int spMinor, unsigned int *type)
{
    OSVERSIONINFOEXA v;
    version(&v);
    *type = v.productType;
    return 1;
}
