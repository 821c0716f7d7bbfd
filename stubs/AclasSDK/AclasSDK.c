/*
 * Stand-in for the Aclas scales' native SDK (AclasSDK.dll), which part 022 calls through its
 * wrapper SDK/AclasSDK.cs. Each scale is a folder: the scale at address A (a 32-bit value, first
 * byte highest) is the folder $SCALES_STANDIN_DIR/a.b.c.d (default /tmp/scales), and an address
 * without a folder does not answer. A download task (0) keeps the file it sends under its data
 * type's number (0.txt PLUs, 12.txt Note1 ...), a delete task (3) of "*" drops that data type's
 * records; every task is logged in tasks.log. Tasks complete at once: ExecTaskA reports each
 * record sent (code 1) and the end (code 0, or 2 when the file can't be read) to the callback.
 * Built by 022's project with gcc into libAclasSDK.so, which Mono loads for AclasSDK.dll.
 */
#include <stdio.h>
#include <stdlib.h>
#include <string.h>
#include <sys/stat.h>

enum { PROC_DOWN = 0, PROC_DEL = 3 };
enum { ERR_SUCCESS = 0, ERR_PROGRESS = 1, ERR_TERMINATE = 2 };

typedef struct { unsigned int ProtocolType, Addr, Port; } TASSDKDeviceInfo;
typedef void (*TASSDKOnProgressEvent)(unsigned int code, unsigned int index, unsigned int total, void *user_data);

static int task_count;

/* The folder of the scale at addr; 0 when no scale answers there. */
static int scale_folder(unsigned int addr, char *folder, size_t size)
{
    const char *dir = getenv("SCALES_STANDIN_DIR");
    struct stat st;
    snprintf(folder, size, "%s/%u.%u.%u.%u", dir != NULL && *dir != 0 ? dir : "/tmp/scales",
             addr >> 24, (addr >> 16) & 255, (addr >> 8) & 255, addr & 255);
    return stat(folder, &st) == 0 && S_ISDIR(st.st_mode);
}

int AclasSDK_Initialize(void *adjunct)
{
    return 1;
}

void AclasSDK_Finalize(void)
{
}

int AclasSDK_GetDevicesInfo(unsigned int addr, unsigned int port, unsigned int protocol_type, TASSDKDeviceInfo *info)
{
    char folder[4096];
    if (!scale_folder(addr, folder, sizeof folder))
        return 0;
    info->Addr = addr;
    info->Port = port;
    info->ProtocolType = protocol_type;
    return 1;
}

/* Sends a file's records (after its header line) to the scale, or deletes its records of a data type. */
int AclasSDK_ExecTaskA(unsigned int addr, unsigned int port, unsigned int protocol_type, int proc_type, int data_type,
                       const char *file_name, TASSDKOnProgressEvent on_progress, void *user_data)
{
    char folder[4096], path[4200], line[8192];
    unsigned int total = 0, index = 0;
    FILE *log, *in = NULL, *out = NULL;
    if (!scale_folder(addr, folder, sizeof folder)) {
        on_progress(ERR_TERMINATE, 0, 0, user_data);
        return ++task_count;
    }
    snprintf(path, sizeof path, "%s/tasks.log", folder);
    if ((log = fopen(path, "a")) != NULL) {
        fprintf(log, "%d %d %s\n", proc_type, data_type, file_name != NULL ? file_name : "");
        fclose(log);
    }
    snprintf(path, sizeof path, "%s/%d.txt", folder, data_type);
    if (proc_type == PROC_DEL) {
        remove(path);
        on_progress(ERR_SUCCESS, 0, 0, user_data);
        return ++task_count;
    }
    if (file_name == NULL || (in = fopen(file_name, "rb")) == NULL || (out = fopen(path, "wb")) == NULL) {
        if (in != NULL)
            fclose(in);
        on_progress(ERR_TERMINATE, 0, 0, user_data);
        return ++task_count;
    }
    while (fgets(line, sizeof line, in) != NULL) {
        fputs(line, out);
        if (index++ > 0 && strspn(line, "\r\n") < strlen(line))
            total++;
    }
    fclose(in);
    fclose(out);
    for (index = 1; index <= total; index++)
        on_progress(ERR_PROGRESS, index, total, user_data);
    on_progress(ERR_SUCCESS, total, total, user_data);
    return ++task_count;
}

void AclasSDK_WaitForTask(int task)
{
}
