/* Stand-in for the Windows kernel32 library: only LoadLibraryA and FreeLibrary, which the
 * programs call through `Declare ... Lib "kernel32"`. Built with gcc into libkernel32.so, which
 * Mono finds beside the program (the build in stubs/SentinelRMS/SentinelRMS.csproj does this).
 * LoadLibraryA takes a Windows path ('\' separators), and returns a non-zero handle when the file
 * exists and can be read, else 0. No code is loaded from the file. FreeLibrary releases the handle. */
#include <stdio.h>
#include <stdlib.h>
#include <string.h>

#define MAX_HANDLES 256
static char *loaded[MAX_HANDLES]; /* handle n is slot n - 1 */

int LoadLibraryA(const char *path)
{
    char *p;
    FILE *f;
    int i;
    if (path == NULL) return 0;
    p = strdup(path);
    for (i = 0; p[i]; i++) if (p[i] == '\\') p[i] = '/';
    f = fopen(p, "rb");
    if (f == NULL) { free(p); return 0; }
    fclose(f);
    for (i = 0; i < MAX_HANDLES; i++)
        if (loaded[i] == NULL) { loaded[i] = p; return i + 1; }
    free(p);
    return 0;
}

int FreeLibrary(int handle)
{
    if (handle < 1 || handle > MAX_HANDLES || loaded[handle - 1] == NULL) return 0;
    free(loaded[handle - 1]);
    loaded[handle - 1] = NULL;
    return 1;
}
