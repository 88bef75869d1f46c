/* Stand-in for the Windows shell's SHFileOperationA (shell32.dll), which Mono loads as
 * libshell32.so from the program's folder. Only FO_DELETE is done: each file of pFrom (null
 * separated, ended by a double null) goes to the user's freedesktop trash with FOF_ALLOWUNDO,
 * else it is deleted. Returns 0 on success, nonzero on failure. The structure is read as Mono
 * marshals the editor's SHFILEOPSTRUCT: ANSI strings, a 4-byte Boolean, natural alignment. */
#define _GNU_SOURCE
#include <errno.h>
#include <fcntl.h>
#include <libgen.h>
#include <limits.h>
#include <stdio.h>
#include <stdlib.h>
#include <string.h>
#include <sys/stat.h>
#include <sys/sendfile.h>
#include <time.h>
#include <unistd.h>

#define FO_DELETE 3
#define FOF_ALLOWUNDO 64

typedef struct {
    int hwnd;
    int wFunc;
    const char *pFrom;
    const char *pTo;
    short fFlags;
    int fAnyOperationsAborted;
    int hNameMappings;
    const char *lpszProgressTitle;
} SHFILEOPSTRUCT;

static int move_file(const char *from, const char *to)
{
    struct stat st;
    int in, out, ok;

    if (rename(from, to) == 0) return 0;
    if (errno != EXDEV) return -1;
    /* another file system: copy, then remove the original */
    if ((in = open(from, O_RDONLY)) < 0) return -1;
    fstat(in, &st);
    if ((out = open(to, O_WRONLY | O_CREAT | O_EXCL, st.st_mode & 0777)) < 0) { close(in); return -1; }
    ok = sendfile(out, in, NULL, st.st_size) == st.st_size;
    close(in);
    close(out);
    return ok ? unlink(from) : (unlink(to), -1);
}

/* mkdir -p */
static void make_dirs(char *path)
{
    char *p;

    for (p = path + 1; *p; p++)
        if (*p == '/') { *p = 0; mkdir(path, 0700); *p = '/'; }
    mkdir(path, 0700);
}

/* $XDG_DATA_HOME/Trash (else ~/.local/share/Trash): the file under files/, where it was under info/. */
static int trash(const char *path)
{
    char trash[PATH_MAX], full[PATH_MAX], copy[PATH_MAX], target[PATH_MAX + 300], info[PATH_MAX + 300], date[32];
    const char *data = getenv("XDG_DATA_HOME"), *name;
    time_t now = time(NULL);
    FILE *f;
    int n, fd;

    if (!realpath(path, full)) return -1;
    if (data && *data) snprintf(trash, sizeof trash, "%s/Trash", data);
    else snprintf(trash, sizeof trash, "%s/.local/share/Trash", getenv("HOME"));
    snprintf(target, sizeof target, "%s/files", trash);
    make_dirs(target);
    snprintf(info, sizeof info, "%s/info", trash);
    make_dirs(info);

    /* a name not yet in the trash: name, name.2, name.3, ... */
    strcpy(copy, full);
    name = basename(copy);
    for (n = 1;; n++) {
        snprintf(target, sizeof target, n == 1 ? "%s/files/%s" : "%s/files/%s.%d", trash, name, n);
        snprintf(info, sizeof info, n == 1 ? "%s/info/%s.trashinfo" : "%s/info/%s.%d.trashinfo", trash, name, n);
        if ((fd = open(info, O_WRONLY | O_CREAT | O_EXCL, 0600)) >= 0) break;
        if (errno != EEXIST) return -1;
    }
    strftime(date, sizeof date, "%Y-%m-%dT%H:%M:%S", localtime(&now));
    f = fdopen(fd, "w");
    fprintf(f, "[Trash Info]\nPath=%s\nDeletionDate=%s\n", full, date);
    fclose(f);
    if (move_file(full, target) == 0) return 0;
    unlink(info);
    return -1;
}

int SHFileOperationA(SHFILEOPSTRUCT *op)
{
    const char *p;
    int failed = 0;

    if (!op || op->wFunc != FO_DELETE || !op->pFrom) return 1;
    for (p = op->pFrom; *p; p += strlen(p) + 1)
        if ((op->fFlags & FOF_ALLOWUNDO) ? trash(p) : unlink(p)) failed = 1;
    return failed;
}
