/*
 * Stand-in for the Datecs scales' native SDK elsdk (elsdk.dll), which part 023 calls through
 * SDK/ElSDK.cs: elsdk_write(ip, command, file) sends a command, with a file for an upload, to the
 * scale at address ip. Here each scale is a folder: the scale at address A is the folder
 * $SCALES_STANDIN_DIR/A (default /tmp/scales), and an address without a folder does not answer.
 * A scale logs every command it gets in commands.log, keeps each file it receives under its
 * command's name (plu_unicode.txt, exmsg.txt, ...) and drops its PLUs on plu_clean.
 * Built by 023's project with gcc into libelsdk.so, which Mono loads for elsdk.dll.
 */
#include <stdio.h>
#include <stdlib.h>
#include <string.h>
#include <sys/stat.h>

enum { PING, SYNC_TIME, PLU, FONT, HOTKEY, AD, LABEL, APP, EXMSG, PLU_UNICODE, PLU_CLEAN };
enum { ERR_SUCCESS = 1, ERR_START_TRANSFERING_EX = 2, ERR_START_TRANSFERING_PLU = 3, ERR_NET = -1, ERR_FILE_PATH = -3 };

static const char *names[] = { "ping", "sync_time", "plu", "font", "hotkey", "ad", "label", "app", "exmsg", "plu_unicode", "plu_clean" };

/* The folder of the scale at ip; 0 when no scale answers there. */
static int scale_folder(const char *ip, char *folder, size_t size)
{
    const char *dir = getenv("SCALES_STANDIN_DIR");
    struct stat st;
    if (ip == NULL || *ip == 0 || strchr(ip, '/') != NULL)
        return 0;
    snprintf(folder, size, "%s/%s", dir != NULL && *dir != 0 ? dir : "/tmp/scales", ip);
    return stat(folder, &st) == 0 && S_ISDIR(st.st_mode);
}

static int copy_file(const char *from, const char *to)
{
    char buffer[8192];
    size_t n;
    FILE *in = fopen(from, "rb"), *out;
    if (in == NULL)
        return 0;
    out = fopen(to, "wb");
    while (out != NULL && (n = fread(buffer, 1, sizeof buffer, in)) > 0)
        fwrite(buffer, 1, n, out);
    fclose(in);
    return out != NULL && fclose(out) == 0;
}

int elsdk_write(const char *ip, int type, const char *file_path)
{
    char folder[4096], path[4200];
    FILE *log;
    if (type < PING || type > PLU_CLEAN || !scale_folder(ip, folder, sizeof folder))
        return ERR_NET;
    snprintf(path, sizeof path, "%s/commands.log", folder);
    if ((log = fopen(path, "a")) != NULL) {
        fprintf(log, "%s%s%s\n", names[type], file_path != NULL ? " " : "", file_path != NULL ? file_path : "");
        fclose(log);
    }
    switch (type) {
    case PING:
    case SYNC_TIME:
        return ERR_SUCCESS;
    case PLU_CLEAN:
        snprintf(path, sizeof path, "%s/%s.txt", folder, names[PLU]);
        remove(path);
        snprintf(path, sizeof path, "%s/%s.txt", folder, names[PLU_UNICODE]);
        remove(path);
        return ERR_SUCCESS;
    default:
        snprintf(path, sizeof path, "%s/%s.txt", folder, names[type]);
        if (file_path == NULL || !copy_file(file_path, path))
            return ERR_FILE_PATH;
        return type == PLU || type == PLU_UNICODE ? ERR_START_TRANSFERING_PLU : type == EXMSG ? ERR_START_TRANSFERING_EX : ERR_SUCCESS;
    }
}
