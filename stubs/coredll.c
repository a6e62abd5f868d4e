/* Stands in for the Pocket PC's coredll.dll: only the functions src/clsSysAPI.vb declares, with the
   signatures of those declarations. Built by stubs.vbproj into libcoredll.so beside the program.
   Window calls hand back one fixed handle and succeed. ShellExecuteEx stands for the device's shell:
   it writes "verb file" to standard output and fails when a local file does not exist. There is no
   device database here, so CeOpenDatabaseEx gives the invalid handle value. */
#include <stdio.h>
#include <stdlib.h>
#include <stdint.h>
#include <string.h>
#include <ctype.h>
#include <unistd.h>

#define HWND_HERE ((void *)0x10)

/* Same member order and types as clsSysAPI.SHELLEXECUTEINFO (IntPtr = pointer size). */
typedef struct {
    uint32_t cbSize, fMask;
    void *hwnd;
    const uint16_t *lpVerb, *lpFile, *lpParameters, *lpDirectory;
    uint32_t nShow;
    void *hInstApp, *lpIDList, *lpClass, *hkeyClass;
    uint32_t dwHotKey;
    void *hIcon, *hProcess;
} SHELLEXECUTEINFO;

void *FindWindow(const char *lpClassName, const char *lpWindowName) { return HWND_HERE; }
void *GetActiveWindow(void) { return HWND_HERE; }
void *SetActiveWindow(void *hWnd) { return HWND_HERE; }
void *GetCapture(void) { return HWND_HERE; }
int SetForegroundWindow(void *hWnd) { return 1; }

void *LocalAlloc(int flags, int size) { return calloc(1, size); }
void LocalFree(void *ptr) { free(ptr); }

/* The strings are null-terminated UTF-16 (written by Encoding.Unicode); this gives UTF-8. */
static char *Utf8(const uint16_t *s)
{
    size_t n = 0, o = 0;
    char *r;
    while (s && s[n]) n++;
    r = malloc(n * 3 + 1);
    for (size_t i = 0; i < n; i++) {
        uint32_t c = s[i];
        if (c >= 0xD800 && c < 0xDC00 && i + 1 < n && s[i + 1] >= 0xDC00 && s[i + 1] < 0xE000)
            c = 0x10000 + ((c - 0xD800) << 10) + (s[++i] - 0xDC00);
        if (c < 0x80) r[o++] = c;
        else if (c < 0x800) { r[o++] = 0xC0 | c >> 6; r[o++] = 0x80 | (c & 0x3F); }
        else if (c < 0x10000) { r[o++] = 0xE0 | c >> 12; r[o++] = 0x80 | (c >> 6 & 0x3F); r[o++] = 0x80 | (c & 0x3F); }
        else { r[o++] = 0xF0 | c >> 18; r[o++] = 0x80 | (c >> 12 & 0x3F); r[o++] = 0x80 | (c >> 6 & 0x3F); r[o++] = 0x80 | (c & 0x3F); }
    }
    r[o] = 0;
    return r;
}

int ShellExecuteEx(SHELLEXECUTEINFO *ex)
{
    char *verb = Utf8(ex->lpVerb), *file = Utf8(ex->lpFile), *p = file;
    int ok = 1;

    printf("%s %s\n", verb, file);
    fflush(stdout);
    /* An address with a scheme (http:, mailto:, ...) is handed on; "C:" is a drive, not a scheme.
       A file: address and a plain path name a local file, which must exist. */
    while (isalpha((unsigned char)*p)) p++;
    if (*p != ':' || p - file < 2 || strncmp(file, "file:", 5) == 0) {
        p = strncmp(file, "file:", 5) == 0 ? file + 5 : file;
        for (char *q = p; *q; q++) if (*q == '\\') *q = '/';
        ok = access(p, F_OK) == 0; /* a missing file leaves errno ENOENT (2, file not found) */
    }
    free(verb);
    free(file);
    return ok;
}

int CeOpenDatabaseEx(void *pceguid, int *poid, void *lpszName, int propid, int dwFlags, int pRequest) { return -1; }
int CeReadRecordPropsEx(int hDbase, int dwFlags, int *lpcPropID, int rgPropID, void **lplpBuffer, int *lpcbBuffer, int hHeap) { return 0; }
int CloseHandle(int hObject) { return 1; }
