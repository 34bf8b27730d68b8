/*
 * Stand-in for SelvoNorLib.DLL, the maker's Windows device library, which cannot be had here.
 * It serves folders of this machine as devices: each folder in $SELVONOR_DEVICES is one device,
 * named by its folder name, and what that folder holds is the device's storage. Only the entry
 * points that mdlSelvoNorLib.vb calls are exported. Strings come in as UTF-16; object ids are
 * paths below the device folder, each beginning with '/'; "DEVICE" is the device's root.
 * Build: gcc -shared -fPIC -o SelvoNorLib.DLL SelvoNorLib.c
 */
#define _GNU_SOURCE
#include <dirent.h>
#include <errno.h>
#include <fcntl.h>
#include <iconv.h>
#include <limits.h>
#include <pthread.h>
#include <stdint.h>
#include <stdio.h>
#include <stdlib.h>
#include <string.h>
#include <sys/stat.h>
#include <unistd.h>

enum { STATE_Normal, STATE_Success, STATE_Exclamation, STATE_Critical };
#define E_FAIL ((int64_t)(int32_t)0x80004005)
#define E_ABORT ((int64_t)(int32_t)0x80004004)
#define STG_E_ACCESSDENIED ((int64_t)(int32_t)0x80030005)
#define HRESULT_ERRNO(e) ((int64_t)(int32_t)(0x80070000u | ((unsigned)(e) & 0xFFFF)))

static pthread_mutex_t lock = PTHREAD_MUTEX_INITIALIZER;
static int state;
static int64_t hresult;
static uint64_t done, total;
static char message[1024];
static volatile int aborting;
static char root[PATH_MAX];

static void set_status(int s, int64_t hr, const char *msg)
{
    pthread_mutex_lock(&lock);
    state = s;
    hresult = hr;
    snprintf(message, sizeof message, "%s", msg);
    pthread_mutex_unlock(&lock);
}

static void set_progress(uint64_t d, uint64_t t)
{
    pthread_mutex_lock(&lock);
    done = d;
    total = t;
    pthread_mutex_unlock(&lock);
}

static void fail_errno(const char *what)
{
    char msg[512];
    int e = errno;
    snprintf(msg, sizeof msg, "%s:%s", what, strerror(e));
    set_status(STATE_Critical, HRESULT_ERRNO(e), msg);
}

static size_t convert(const char *from, const char *to, const char *in, size_t inlen, char *out, size_t outlen)
{
    iconv_t cd = iconv_open(to, from);
    char *pin = (char *)in, *pout = out;
    size_t left = outlen;
    iconv(cd, &pin, &inlen, &pout, &left);
    iconv_close(cd);
    return outlen - left;
}

/* UTF-16 from the program into UTF-8; a PC path's backslashes become slashes. */
static void from_utf16(const uint16_t *s, char *out, size_t outlen, int pc_path)
{
    size_t n = 0;
    while (s && s[n])
        n++;
    size_t len = convert("UTF-16LE", "UTF-8", (const char *)s, n * 2, out, outlen - 1);
    out[len] = 0;
    for (char *p = out; pc_path && *p; p++)
        if (*p == '\\')
            *p = '/';
}

/* The file or folder on this machine behind an object id. */
static int object_path(const uint16_t *id, char *out, size_t outlen)
{
    char sid[PATH_MAX];
    from_utf16(id, sid, sizeof sid, 0);
    if (!root[0]) {
        set_status(STATE_Critical, E_FAIL, "No device is open");
        return 0;
    }
    snprintf(out, outlen, "%s%s", root, strcmp(sid, "DEVICE") == 0 ? "" : sid);
    return 1;
}

void SelvoNor_ClearStatus(void)
{
    aborting = 0;
    set_progress(0, 0);
    set_status(STATE_Normal, 0, "");
}

int SelvoNor_GetStatus(int64_t *hr, uint64_t *pos, uint64_t *size, uint16_t *msg)
{
    pthread_mutex_lock(&lock);
    int s = state;
    *hr = hresult;
    *pos = done;
    *size = total;
    size_t len = convert("UTF-8", "UTF-16LE", message, strlen(message), (char *)msg, 2046);
    msg[len / 2] = 0;
    pthread_mutex_unlock(&lock);
    return s;
}

void SelvoNor_GetDevices(const uint16_t *output_file)
{
    char out[PATH_MAX], path[PATH_MAX];
    const char *devices = getenv("SELVONOR_DEVICES");
    struct dirent **names;
    int count = 0, n = devices ? scandir(devices, &names, NULL, alphasort) : -1;
    from_utf16(output_file, out, sizeof out, 1);
    FILE *f = fopen(out, "w");
    if (!f) {
        fail_errno("GetDevices:fopen");
        return;
    }
    for (int i = 0; i < n; i++) {
        struct stat st;
        snprintf(path, sizeof path, "%s/%s", devices, names[i]->d_name);
        if (names[i]->d_name[0] != '.' && stat(path, &st) == 0 && S_ISDIR(st.st_mode)) {
            fprintf(f, "%s\t%s\n", path, names[i]->d_name);
            count++;
        }
        free(names[i]);
    }
    if (n > 0)
        free(names);
    fclose(f);
    if (count)
        set_status(STATE_Success, 0, "");
    else
        set_status(STATE_Exclamation, 0, "GetDevices:No device");
}

void SelvoNor_OpenDevice(const uint16_t *device_id)
{
    char path[PATH_MAX];
    struct stat st;
    from_utf16(device_id, path, sizeof path, 0);
    if (stat(path, &st) != 0 || !S_ISDIR(st.st_mode)) {
        fail_errno("OpenDevice");
        return;
    }
    snprintf(root, sizeof root, "%s", path);
    set_status(STATE_Success, 0, "");
}

void SelvoNor_CloseDevice(void)
{
    root[0] = 0;
    set_status(STATE_Success, 0, "");
}

void SelvoNor_GetObjects(const uint16_t *parent_id, const uint16_t *output_file)
{
    char parent[PATH_MAX], out[PATH_MAX], path[PATH_MAX * 2];
    struct dirent **names;
    if (!object_path(parent_id, parent, sizeof parent))
        return;
    from_utf16(output_file, out, sizeof out, 1);
    int n = scandir(parent, &names, NULL, alphasort);
    if (n < 0) {
        fail_errno("GetObjects:scandir");
        return;
    }
    FILE *f = fopen(out, "w");
    for (int i = 0; i < n; i++) {
        struct stat st;
        const char *name = names[i]->d_name;
        snprintf(path, sizeof path, "%s/%s", parent, name);
        if (f && strcmp(name, ".") && strcmp(name, "..") && stat(path, &st) == 0)
            fprintf(f, "%s\t%s\t%s\n", path + strlen(root), S_ISDIR(st.st_mode) ? "FOLDER" : "FILE", name);
        free(names[i]);
    }
    free(names);
    if (!f) {
        fail_errno("GetObjects:fopen");
        return;
    }
    fclose(f);
    set_status(STATE_Success, 0, "");
}

/* Copies in chunks, showing the bytes done; an existing destination fails with exist_hr. */
static void stream_copy(const char *src, const char *dest, int64_t exist_hr)
{
    static char buf[65536];
    struct stat st;
    int in = open(src, O_RDONLY);
    if (in < 0 || fstat(in, &st) != 0) {
        fail_errno("StreamCopy:Open");
        if (in >= 0)
            close(in);
        return;
    }
    int out = open(dest, O_WRONLY | O_CREAT | O_EXCL, 0644);
    if (out < 0) {
        if (errno == EEXIST)
            set_status(STATE_Critical, exist_hr, "StreamCopy:IStream:Write");
        else
            fail_errno("StreamCopy:Create");
        close(in);
        return;
    }
    uint64_t copied = 0;
    set_progress(0, (uint64_t)st.st_size);
    for (;;) {
        if (aborting) {
            set_status(STATE_Critical, E_ABORT, "StreamCopy:Abort");
            break;
        }
        ssize_t n = read(in, buf, sizeof buf);
        if (n == 0) {
            set_status(STATE_Success, 0, "");
            break;
        }
        if (n < 0 || write(out, buf, (size_t)n) != n) {
            fail_errno("StreamCopy:Copy");
            break;
        }
        copied += (uint64_t)n;
        set_progress(copied, (uint64_t)st.st_size);
    }
    close(in);
    close(out);
    pthread_mutex_lock(&lock);
    int s = state;
    pthread_mutex_unlock(&lock);
    if (s != STATE_Success)
        unlink(dest);
}

void SelvoNor_DownloadFile(const uint16_t *object_id, const uint16_t *dest_pc_file)
{
    char src[PATH_MAX], dest[PATH_MAX];
    if (!object_path(object_id, src, sizeof src))
        return;
    from_utf16(dest_pc_file, dest, sizeof dest, 1);
    stream_copy(src, dest, STG_E_ACCESSDENIED);
}

void SelvoNor_UploadFile(const uint16_t *parent_id, const uint16_t *name, const uint16_t *source_pc_file)
{
    char parent[PATH_MAX], sname[PATH_MAX], src[PATH_MAX], dest[PATH_MAX * 2];
    if (!object_path(parent_id, parent, sizeof parent))
        return;
    from_utf16(name, sname, sizeof sname, 0);
    from_utf16(source_pc_file, src, sizeof src, 1);
    snprintf(dest, sizeof dest, "%s/%s", parent, sname);
    stream_copy(src, dest, E_FAIL);
}

void SelvoNor_CreateFolder(const uint16_t *parent_id, const uint16_t *name)
{
    char parent[PATH_MAX], sname[PATH_MAX], path[PATH_MAX * 2];
    if (!object_path(parent_id, parent, sizeof parent))
        return;
    from_utf16(name, sname, sizeof sname, 0);
    snprintf(path, sizeof path, "%s/%s", parent, sname);
    if (mkdir(path, 0755) == 0)
        set_status(STATE_Success, 0, "");
    else if (errno == EEXIST)
        set_status(STATE_Critical, E_FAIL, "CreateFolder:IPortableDevice:Content:CreateObjectWithPropertiesOnly");
    else
        fail_errno("CreateFolder");
}

void SelvoNor_RemoveObject(const uint16_t *object_id)
{
    char path[PATH_MAX];
    struct stat st;
    if (!object_path(object_id, path, sizeof path))
        return;
    if (stat(path, &st) != 0)
        fail_errno("RemoveObject");
    else if ((S_ISDIR(st.st_mode) ? rmdir(path) : unlink(path)) == 0)
        set_status(STATE_Success, 0, "");
    else if (errno == ENOTEMPTY || errno == EEXIST)
        set_status(STATE_Critical, 1, "RemoveObject:IPortableDevice:Content:CLSID_PortableDevicePropVariantCollection:Delete:NOT S_OK");
    else
        fail_errno("RemoveObject");
}

void SelvoNor_RenameObject(const uint16_t *object_id, const uint16_t *new_name)
{
    char path[PATH_MAX], sname[PATH_MAX], dest[PATH_MAX * 2];
    struct stat st;
    if (!object_path(object_id, path, sizeof path))
        return;
    from_utf16(new_name, sname, sizeof sname, 0);
    char *slash = strrchr(path, '/');
    snprintf(dest, sizeof dest, "%.*s/%s", (int)(slash - path), path, sname);
    if (lstat(dest, &st) == 0)
        set_status(STATE_Critical, 1, "RenameObject:IPortableDevice:Content:IPortableDeviceProperties:SetValues");
    else if (rename(path, dest) == 0)
        set_status(STATE_Success, 0, "");
    else
        fail_errno("RenameObject");
}

void SelvoNor_Abort(void)
{
    aborting = 1;
}
