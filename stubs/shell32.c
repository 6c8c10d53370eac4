/* Stand-in for the Windows shell (shell32.dll, Shell32.dll) and for user32.dll, so that DorbeTra
 * runs under Mono on Linux. stubs/build builds it as libshell32.so, beside the names libShell32.so
 * and libuser32.so, where Mono's DllImport finds it.
 * - ExtractAssociatedIcon and ExtractIconExW give blank placeholder icons (libgdiplus bitmaps, which
 *   Mono takes as icon handles), and none for a file that does not exist; DestroyIcon frees one.
 * - Loaded with LD_PRELOAD, it stands in for the shell opening a URL in the browser. Mono first runs
 *   the URL as a program, as a path under a folder: access, stat and open answer for such a path as
 *   for an executable file, and its execve runs xdg-open with the URL, untouched. */
#define _GNU_SOURCE
#include <dlfcn.h>
#include <iconv.h>
#include <stdint.h>
#include <string.h>
#include <sys/stat.h>
#include <unistd.h>

typedef struct { uint32_t version; void *debug_callback; int no_thread, no_codecs; } GdiplusStartupInput;
int GdiplusStartup(uintptr_t *token, const GdiplusStartupInput *input, void *output);
int GdipCreateBitmapFromScan0(int width, int height, int stride, int format, void *scan0, void **bitmap);
int GdipDisposeImage(void *image);

static void *blank_icon(int size)
{
    static uintptr_t token;
    GdiplusStartupInput input = {1, NULL, 0, 0};
    void *bitmap = NULL;

    if (!token)
        GdiplusStartup(&token, &input, NULL);
    GdipCreateBitmapFromScan0(size, size, 0, 0x26200A /* 32bpp ARGB */, NULL, &bitmap);
    return bitmap;
}

void *ExtractAssociatedIcon(void *instance, const char *path, int *index)
{
    return access(path, F_OK) == 0 ? blank_icon(32) : NULL;
}

unsigned ExtractIconExW(const uint16_t *file, int index, void **large, void **small, unsigned count)
{
    char path[4096] = "", *out = path;
    size_t in_left = 0, out_left = sizeof path - 1;
    unsigned given = 0;
    iconv_t utf8 = iconv_open("UTF-8", "UTF-16LE");

    while (file[in_left])
        in_left++;
    in_left *= 2;
    iconv(utf8, (char **)&file, &in_left, &out, &out_left);
    iconv_close(utf8);
    *out = 0;
    if (access(path, F_OK) != 0)
        return 0;
    if (large && (*large = blank_icon(32)))
        given++;
    if (small && (*small = blank_icon(16)))
        given++;
    return given;
}

int DestroyIcon(void *icon)
{
    return GdipDisposeImage(icon) == 0;
}

/* The URL in a path such as /usr/bin/http://host/page, or NULL. */
static const char *url_in(const char *path)
{
    for (const char *p = path; p && *p; p++)
        if (strncmp(p, "/http://", 8) == 0 || strncmp(p, "/https://", 9) == 0)
            return p + 1;
    return NULL;
}

int access(const char *path, int mode)
{
    static int (*real)(const char *, int);

    if (url_in(path))
        return 0;
    if (!real)
        real = dlsym(RTLD_NEXT, "access");
    return real(path, mode);
}

int stat(const char *path, struct stat *info)
{
    static int (*real)(const char *, struct stat *);

    if (url_in(path)) {
        memset(info, 0, sizeof *info);
        info->st_mode = S_IFREG | 0755;
        return 0;
    }
    if (!real)
        real = dlsym(RTLD_NEXT, "stat");
    return real(path, info);
}

int open(const char *path, int flags, mode_t mode)
{
    static int (*real)(const char *, int, mode_t);

    if (!real)
        real = dlsym(RTLD_NEXT, "open");
    return real(url_in(path) ? "/dev/null" : path, flags, mode);
}

int execve(const char *path, char *const argv[], char *const envp[])
{
    static int (*real)(const char *, char *const[], char *const[]);
    const char *url = url_in(path);

    if (url) {
        char *const xdg_open[] = {"xdg-open", (char *)url, NULL};
        return execvpe("xdg-open", xdg_open, envp);
    }
    if (!real)
        real = dlsym(RTLD_NEXT, "execve");
    return real(path, argv, envp);
}
