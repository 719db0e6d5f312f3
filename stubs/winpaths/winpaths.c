/* winpaths: stands in for the Windows path rules that the programs rely on, on the Linux host.
 * The programs build paths with "\" and an empty drive (e.g. "Program Files (x86)\FenbeNex\..."
 * relative to the working folder). Under Mono, "\" is an ordinary name character, so folders
 * come out as one odd name. Preloaded with LD_PRELOAD into mono, this library turns every "\"
 * into "/" in the path arguments of the libc calls Mono (runtime, libmono-native,
 * libMonoPosixHelper) makes for files, folders and process starts. A mkdir or a file creation
 * whose path had "\" also makes the missing parent folders, since Mono checked the parents
 * under the "\" name, and a new *.exe file gets execute bits, as Windows starts any .exe.
 * Of a process's arguments, argv[0] and those that name an existing file are turned too.
 * Build: gcc -shared -fPIC -O2 -o winpaths.so winpaths.c -ldl */
#undef _FORTIFY_SOURCE
#define _GNU_SOURCE
#include <dirent.h>
#include <dlfcn.h>
#include <errno.h>
#include <fcntl.h>
#include <limits.h>
#include <stdarg.h>
#include <stdio.h>
#include <stdlib.h>
#include <string.h>
#include <sys/stat.h>
#include <sys/statfs.h>
#include <sys/statvfs.h>
#include <sys/time.h>
#include <unistd.h>
#include <utime.h>

/* Copies p into buf with "\" turned into "/"; returns p itself when it holds no "\". */
static const char *fix(const char *p, char *buf)
{
    size_t i, n;
    if (!p || !strchr(p, '\\') || (n = strlen(p)) >= PATH_MAX) return p;
    for (i = 0; i <= n; i++) buf[i] = p[i] == '\\' ? '/' : p[i];
    return buf;
}

/* Windows starts any .exe; Mono's non-shell starts want execute bits, so a new *.exe gets
 * one wherever it is readable. */
static mode_t exe(const char *p, mode_t m)
{
    size_t n = p ? strlen(p) : 0;
    return n > 4 && !strcasecmp(p + n - 4, ".exe") ? m | ((m & 0444) >> 2) : m;
}

/* The next definition of a symbol; glibc keeps some (e.g. __xstat) only as old versions. */
static void *next(const char *name)
{
    void *f = dlsym(RTLD_NEXT, name);
    return f ? f : dlvsym(RTLD_NEXT, name, "GLIBC_2.2.5");
}

#define REAL(ret, name, types) \
    static ret (*real) types; \
    if (!real) real = (ret (*) types)next(#name)
#define BUF1 char b1[PATH_MAX]
#define BUF2 char b1[PATH_MAX], b2[PATH_MAX]

/* One path argument, passed through. */
#define WRAP1(ret, name, params, types, args) \
    ret name params { BUF1; REAL(ret, name, types); return real args; }

WRAP1(int, stat, (const char *p, struct stat *s), (const char *, struct stat *), (fix(p, b1), s))
WRAP1(int, lstat, (const char *p, struct stat *s), (const char *, struct stat *), (fix(p, b1), s))
WRAP1(int, stat64, (const char *p, struct stat64 *s), (const char *, struct stat64 *), (fix(p, b1), s))
WRAP1(int, lstat64, (const char *p, struct stat64 *s), (const char *, struct stat64 *), (fix(p, b1), s))
WRAP1(int, fstatat, (int d, const char *p, struct stat *s, int f), (int, const char *, struct stat *, int), (d, fix(p, b1), s, f))
WRAP1(int, fstatat64, (int d, const char *p, struct stat64 *s, int f), (int, const char *, struct stat64 *, int), (d, fix(p, b1), s, f))
WRAP1(int, __xstat, (int v, const char *p, struct stat *s), (int, const char *, struct stat *), (v, fix(p, b1), s))
WRAP1(int, __lxstat, (int v, const char *p, struct stat *s), (int, const char *, struct stat *), (v, fix(p, b1), s))
WRAP1(int, __xstat64, (int v, const char *p, struct stat64 *s), (int, const char *, struct stat64 *), (v, fix(p, b1), s))
WRAP1(int, __lxstat64, (int v, const char *p, struct stat64 *s), (int, const char *, struct stat64 *), (v, fix(p, b1), s))
WRAP1(int, __fxstatat, (int v, int d, const char *p, struct stat *s, int f), (int, int, const char *, struct stat *, int), (v, d, fix(p, b1), s, f))
WRAP1(int, __fxstatat64, (int v, int d, const char *p, struct stat64 *s, int f), (int, int, const char *, struct stat64 *, int), (v, d, fix(p, b1), s, f))
WRAP1(int, statfs, (const char *p, struct statfs *s), (const char *, struct statfs *), (fix(p, b1), s))
WRAP1(int, statvfs, (const char *p, struct statvfs *s), (const char *, struct statvfs *), (fix(p, b1), s))
WRAP1(int, access, (const char *p, int m), (const char *, int), (fix(p, b1), m))
WRAP1(int, faccessat, (int d, const char *p, int m, int f), (int, const char *, int, int), (d, fix(p, b1), m, f))
WRAP1(int, rmdir, (const char *p), (const char *), (fix(p, b1)))
WRAP1(int, unlink, (const char *p), (const char *), (fix(p, b1)))
WRAP1(int, unlinkat, (int d, const char *p, int f), (int, const char *, int), (d, fix(p, b1), f))
WRAP1(int, remove, (const char *p), (const char *), (fix(p, b1)))
WRAP1(int, chdir, (const char *p), (const char *), (fix(p, b1)))
WRAP1(int, chmod, (const char *p, mode_t m), (const char *, mode_t), (fix(p, b1), m))
WRAP1(int, truncate, (const char *p, off_t l), (const char *, off_t), (fix(p, b1), l))
WRAP1(long, pathconf, (const char *p, int n), (const char *, int), (fix(p, b1), n))
WRAP1(int, utime, (const char *p, const struct utimbuf *t), (const char *, const struct utimbuf *), (fix(p, b1), t))
WRAP1(int, utimes, (const char *p, const struct timeval t[2]), (const char *, const struct timeval *), (fix(p, b1), t))
WRAP1(int, lutimes, (const char *p, const struct timeval t[2]), (const char *, const struct timeval *), (fix(p, b1), t))
WRAP1(int, utimensat, (int d, const char *p, const struct timespec t[2], int f), (int, const char *, const struct timespec *, int), (d, fix(p, b1), t, f))
WRAP1(ssize_t, readlink, (const char *p, char *o, size_t n), (const char *, char *, size_t), (fix(p, b1), o, n))
WRAP1(char *, realpath, (const char *p, char *o), (const char *, char *), (fix(p, b1), o))
WRAP1(DIR *, opendir, (const char *p), (const char *), (fix(p, b1)))
WRAP1(FILE *, fopen, (const char *p, const char *m), (const char *, const char *), (fix(p, b1), m))
WRAP1(FILE *, fopen64, (const char *p, const char *m), (const char *, const char *), (fix(p, b1), m))
WRAP1(int, creat, (const char *p, mode_t m), (const char *, mode_t), (fix(p, b1), exe(p, m)))
WRAP1(int, creat64, (const char *p, mode_t m), (const char *, mode_t), (fix(p, b1), exe(p, m)))
WRAP1(int, __open_2, (const char *p, int f), (const char *, int), (fix(p, b1), f))
WRAP1(int, __open64_2, (const char *p, int f), (const char *, int), (fix(p, b1), f))
WRAP1(int, __openat_2, (int d, const char *p, int f), (int, const char *, int), (d, fix(p, b1), f))

/* Two path arguments. */
#define WRAP2(name, p, q) \
    int name(const char *p, const char *q) { BUF2; REAL(int, name, (const char *, const char *)); return real(fix(p, b1), fix(q, b2)); }
WRAP2(rename, from, to)
WRAP2(link, from, to)
WRAP2(symlink, target, name)

/* open and friends take a mode only with O_CREAT or O_TMPFILE. */
#define MODE(f) mode_t m = 0; if ((f) & (O_CREAT | O_TMPFILE)) { va_list a; va_start(a, f); m = exe(p, va_arg(a, int)); va_end(a); }
/* Windows makes "a\b\c" as three folders, and code makes a file's folder before the file;
 * Mono looked for the parents under the "\" name, so a mkdir or a file creation whose path had
 * "\" makes the missing folders above it. */
static void parents(char *q)
{
    char *s;
    REAL(int, mkdir, (const char *, mode_t));
    for (s = q + 1; (s = strchr(s, '/')); *s++ = '/') { *s = 0; real(q, 0777); }
}
#define OPEN(name) \
    int name(const char *p, int f, ...) { \
        BUF1; MODE(f); const char *q = fix(p, b1); int r; \
        REAL(int, name, (const char *, int, mode_t)); \
        r = real(q, f, m); \
        if (r < 0 && q != p && (f & O_CREAT) && errno == ENOENT) { parents(b1); r = real(q, f, m); } \
        return r; }
OPEN(open)
OPEN(open64)
int openat(int d, const char *p, int f, ...) { BUF1; MODE(f); REAL(int, openat, (int, const char *, int, mode_t)); return real(d, fix(p, b1), f, m); }
int openat64(int d, const char *p, int f, ...) { BUF1; MODE(f); REAL(int, openat64, (int, const char *, int, mode_t)); return real(d, fix(p, b1), f, m); }

int mkdir(const char *p, mode_t m)
{
    BUF1;
    const char *q = fix(p, b1);
    REAL(int, mkdir, (const char *, mode_t));
    int r = real(q, m);
    if (r == 0 || q == p || errno != ENOENT) return r;
    parents(b1);
    return real(q, m);
}

/* Process starts: the program path, argv[0], and any other argument that names an existing
 * file once its "\" are turned (Mono starts a managed .exe as "mono <path> ..." and takes the
 * program's folder from that argument). */
static char *const *fixargv(char *const *argv, char **copy, size_t max)
{
    size_t i, n = 0;
    int changed = 0;
    struct stat s;
    char b[PATH_MAX];
    if (!argv) return argv;
    while (argv[n]) n++;
    if (n >= max) return argv;
    memcpy(copy, argv, (n + 1) * sizeof *copy);
    for (i = 0; i < n; i++)
        if (fix(argv[i], b) != argv[i] && (i == 0 || stat(b, &s) == 0)) {
            copy[i] = strdup(b);
            changed = 1;
        }
    return changed ? copy : argv;
}
#define EXEC(name, envdecl, envarg) \
    int name(const char *p, char *const argv[] envdecl) { \
        BUF1; char *copy[4096]; \
        REAL(int, name, (const char *, char *const * envdecl)); \
        return real(fix(p, b1), fixargv(argv, copy, 4096) envarg); }
#define COMMA ,
EXEC(execve, COMMA char *const *e, COMMA e)
EXEC(execv, , )
EXEC(execvp, , )
