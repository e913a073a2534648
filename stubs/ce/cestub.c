/*
 * libcestub.so: stands in, on Linux, for the Windows CE system DLLs that the program calls through
 * P/Invoke: coredll.dll, aygshell.dll, cellcore.dll and Commctrl (commctrl.dll), and the device's
 * own InterIrDA.dll. Mono loads it in their place through the <dllmap> entries of the program's
 * .config file (003_PocketPC/src/app.config).
 *
 * It exports only the functions that a job of the program calls, each doing the plain thing on
 * Linux:
 *   - serial port ("COM1:", "BSP2:"): the bytes written go to the file <CESTUB_OUT>/COM1.out;
 *     the port settings are accepted and nothing is ever received;
 *   - IrDA printer (InterIrDA.dll): the bytes sent go to <CESTUB_OUT>/IRDA.out;
 *     CESTUB_OUT is an environment variable naming a folder, /tmp when unset; the files are
 *     appended to;
 *   - ordinary files: CreateFile, SetFileTime, GetFileInformationByHandle, CloseHandle on the
 *     Linux file, its path with '\' read as '/' (as MONO_IOMAP does for the managed side);
 *   - the clock: SetLocalTime reports success and leaves this machine's clock alone;
 *   - battery: GetSystemPowerStatusEx reads /sys/class/power_supply, else "AC, no battery";
 *   - CreateProcess starts this machine's program for the device program named (the calculator
 *     calc.exe is xcalc) and fails with ERROR_FILE_NOT_FOUND for any other name;
 *   - shell, input panel, cursor, hot keys, idle timer, full screen: report success, change nothing;
 *   - windows: no window messages exist here; FindWindow returns a stand-in handle, GetFocus,
 *     GetCapture and GetWindow return none, SendMessage answers 0; a window made with
 *     CreateWindowEx (the code makes only the date-time picker, SysDateTimePick32) keeps the date
 *     it is given, starting at the current local time, and answers DTM_GETSYSTEMTIME with it;
 *   - device identity (KernelIoControl, SystemParametersInfo) and telephony (TAPI): "not
 *     supported"; GetSystemInfo describes this machine;
 *   - dial-up (RAS): the device's dial-up is a host, not rebuilt: one phone-book entry, "Red local",
 *     stands for this machine's own network; dialing it connects at once (the connection is
 *     listed until it is hung up) and hanging up ends it.
 *
 * Argument types follow the VB declarations, not the CE headers: handles are 32-bit Integer
 * except where a declaration uses IntPtr, and every string is declared with the default ANSI
 * CharSet, which Mono passes as a UTF-8 char*. Handles given out here are small numbers.
 * Errors are kept per thread for GetLastError and also left in errno, which is what Mono reports
 * through Marshal.GetLastWin32Error for declarations with SetLastError:=True.
 *
 * Build: stubs/ce/build.sh (gcc -shared -fPIC).
 */
#define _GNU_SOURCE
#include <ctype.h>
#include <dirent.h>
#include <errno.h>
#include <fcntl.h>
#include <pthread.h>
#include <spawn.h>
#include <stdint.h>
#include <stdio.h>
#include <stdlib.h>
#include <string.h>
#include <strings.h>
#include <sys/stat.h>
#include <sys/wait.h>
#include <time.h>
#include <unistd.h>

#define EXPORT __attribute__((visibility("default")))

typedef int32_t BOOL;
#define TRUE 1
#define FALSE 0

extern char **environ;

/* ------------------------------------------------------------------ errors */

#define ERROR_FILE_NOT_FOUND 2
#define ERROR_PATH_NOT_FOUND 3
#define ERROR_TOO_MANY_OPEN_FILES 4
#define ERROR_ACCESS_DENIED 5
#define ERROR_INVALID_HANDLE 6
#define ERROR_NOT_ENOUGH_MEMORY 8
#define ERROR_GEN_FAILURE 31
#define ERROR_NOT_SUPPORTED 50
#define ERROR_FILE_EXISTS 80
#define ERROR_INVALID_PARAMETER 87
#define ERROR_INVALID_WINDOW_HANDLE 1400

static __thread int32_t last_error;

static void set_last_error(int32_t code)
{
    last_error = code;
    errno = code;
}

static int32_t win32_error(int err)
{
    switch (err) {
    case ENOENT: return ERROR_FILE_NOT_FOUND;
    case ENOTDIR: return ERROR_PATH_NOT_FOUND;
    case EACCES: case EPERM: case EISDIR: case EROFS: return ERROR_ACCESS_DENIED;
    case EEXIST: return ERROR_FILE_EXISTS;
    case ENOMEM: return ERROR_NOT_ENOUGH_MEMORY;
    case EMFILE: case ENFILE: return ERROR_TOO_MANY_OPEN_FILES;
    case EINVAL: return ERROR_INVALID_PARAMETER;
    default: return ERROR_GEN_FAILURE;
    }
}

/* GetLastError: Errors.GetLastError (WinAPI.vb), read by CLaunchProcess.RunApp after a failed
 * CreateProcess. */
EXPORT int32_t GetLastError(void)
{
    return last_error;
}

/* ----------------------------------------------------------------- handles */

enum kind { K_FREE, K_FILE, K_COMM, K_IRDA, K_PROCESS, K_PICKER };

typedef struct {
    uint16_t wYear, wMonth, wDayOfWeek, wDay, wHour, wMinute, wSecond, wMilliseconds;
} SYSTEMTIME;

struct object {
    int kind;
    int fd;           /* K_FILE, K_COMM, K_IRDA */
    int32_t baud;     /* K_COMM: the rate last set */
    pid_t pid;        /* K_PROCESS */
    int exited;       /* K_PROCESS */
    SYSTEMTIME time;  /* K_PICKER */
};

#define NOBJECTS 256
#define HANDLE_BASE 0x100 /* handle = HANDLE_BASE + slot, never 0 nor -1 */
#define HWND_STANDIN 0x10  /* what FindWindow finds */
#define HCURSOR_STANDIN 0x20

static struct object objects[NOBJECTS];
static pthread_mutex_t objects_lock = PTHREAD_MUTEX_INITIALIZER;

static int32_t new_object(int kind)
{
    int32_t h = 0;
    pthread_mutex_lock(&objects_lock);
    for (int i = 0; i < NOBJECTS; i++) {
        if (objects[i].kind == K_FREE) {
            memset(&objects[i], 0, sizeof objects[i]);
            objects[i].kind = kind;
            objects[i].fd = -1;
            h = HANDLE_BASE + i;
            break;
        }
    }
    pthread_mutex_unlock(&objects_lock);
    return h;
}

/* The object behind a handle, if it is of the kind asked for (K_FREE: any kind). */
static struct object *get_object(intptr_t handle, int kind)
{
    int64_t i = (int64_t)(int32_t)handle - HANDLE_BASE;
    if (i < 0 || i >= NOBJECTS || objects[i].kind == K_FREE)
        return NULL;
    if (kind != K_FREE && objects[i].kind != kind)
        return NULL;
    return &objects[i];
}

static void free_object(struct object *o)
{
    pthread_mutex_lock(&objects_lock);
    o->kind = K_FREE;
    pthread_mutex_unlock(&objects_lock);
}

static int write_all(int fd, const uint8_t *buf, int32_t n)
{
    int32_t done = 0;
    while (done < n) {
        ssize_t w = write(fd, buf + done, (size_t)(n - done));
        if (w < 0) {
            if (errno == EINTR)
                continue;
            return -1;
        }
        done += (int32_t)w;
    }
    return done;
}

/* Opens <CESTUB_OUT>/<name> for appending. */
static int open_out(const char *name)
{
    const char *dir = getenv("CESTUB_OUT");
    char path[4096];
    if (dir == NULL || *dir == '\0')
        dir = "/tmp";
    snprintf(path, sizeof path, "%s/%s", dir, name);
    return open(path, O_WRONLY | O_CREAT | O_APPEND | O_CLOEXEC, 0666);
}

/* ----------------------------------------------------------- files, ports */

#define GENERIC_READ 0x80000000u
#define GENERIC_WRITE 0x40000000u
#define CREATE_NEW 1
#define CREATE_ALWAYS 2
#define OPEN_EXISTING 3
#define OPEN_ALWAYS 4
#define TRUNCATE_EXISTING 5
#define INVALID_HANDLE_VALUE (-1)

/* A CE device name: three letters, a number, a colon ("COM1:", "BSP2:"). */
static int is_port_name(const char *name)
{
    int i = 0;
    for (; i < 3; i++)
        if (!isalpha((unsigned char)name[i]))
            return 0;
    if (!isdigit((unsigned char)name[i]))
        return 0;
    while (isdigit((unsigned char)name[i]))
        i++;
    return name[i] == ':' && name[i + 1] == '\0';
}

/* CreateFile: FileIO.CreateFile (WinAPI.vb), used by CRs232.Open for "COMx:" (the serial
 * printer), by cDateTime.SetFechaFichero to stamp a file (the FTP import of index files) and by
 * CVolumeInfo to read volume serial numbers (the licence code). */
EXPORT int32_t CreateFile(const char *lpFileName, int32_t dwDesiredAccess, int32_t dwShareMode,
                          int32_t lpSecurityAttributes, int32_t dwCreationDisposition,
                          int32_t dwFlagsAndAttributes, int32_t hTemplateFile)
{
    (void)dwShareMode; (void)lpSecurityAttributes; (void)dwFlagsAndAttributes; (void)hTemplateFile;
    if (lpFileName == NULL || *lpFileName == '\0') {
        set_last_error(ERROR_PATH_NOT_FOUND);
        return INVALID_HANDLE_VALUE;
    }

    if (is_port_name(lpFileName)) {
        char name[64];
        size_t n = strlen(lpFileName) - 1; /* without the colon */
        if (n > 40)
            n = 40;
        for (size_t i = 0; i < n; i++)
            name[i] = (char)toupper((unsigned char)lpFileName[i]);
        strcpy(name + n, ".out");
        int fd = open_out(name);
        if (fd < 0) {
            set_last_error(win32_error(errno));
            return INVALID_HANDLE_VALUE;
        }
        int32_t h = new_object(K_COMM);
        if (h == 0) {
            close(fd);
            set_last_error(ERROR_TOO_MANY_OPEN_FILES);
            return INVALID_HANDLE_VALUE;
        }
        struct object *o = get_object(h, K_COMM);
        o->fd = fd;
        o->baud = 9600;
        set_last_error(0);
        return h;
    }

    char *path = strdup(lpFileName);
    if (path == NULL) {
        set_last_error(ERROR_NOT_ENOUGH_MEMORY);
        return INVALID_HANDLE_VALUE;
    }
    for (char *p = path; *p; p++)
        if (*p == '\\')
            *p = '/';

    /* A device has only plain files in its folders: device nodes, pipes and sockets of this
     * machine (found when the licence code walks the folders of "\") are not opened. */
    struct stat st;
    if (stat(path, &st) == 0 && !S_ISREG(st.st_mode) && !S_ISDIR(st.st_mode)) {
        free(path);
        set_last_error(ERROR_ACCESS_DENIED);
        return INVALID_HANDLE_VALUE;
    }

    uint32_t access = (uint32_t)dwDesiredAccess;
    int flags = O_CLOEXEC | O_NOCTTY;
    if ((access & GENERIC_READ) && (access & GENERIC_WRITE))
        flags |= O_RDWR;
    else if (access & GENERIC_WRITE)
        flags |= O_WRONLY;
    else
        flags |= O_RDONLY;
    switch (dwCreationDisposition) {
    case CREATE_NEW: flags |= O_CREAT | O_EXCL; break;
    case CREATE_ALWAYS: flags |= O_CREAT | O_TRUNC; break;
    case OPEN_EXISTING: break;
    case OPEN_ALWAYS: flags |= O_CREAT; break;
    case TRUNCATE_EXISTING: flags |= O_TRUNC; break;
    default:
        free(path);
        set_last_error(ERROR_INVALID_PARAMETER);
        return INVALID_HANDLE_VALUE;
    }
    int fd = open(path, flags, 0666);
    int err = errno;
    free(path);
    if (fd < 0) {
        set_last_error(win32_error(err));
        return INVALID_HANDLE_VALUE;
    }
    int32_t h = new_object(K_FILE);
    if (h == 0) {
        close(fd);
        set_last_error(ERROR_TOO_MANY_OPEN_FILES);
        return INVALID_HANDLE_VALUE;
    }
    get_object(h, K_FILE)->fd = fd;
    set_last_error(0);
    return h;
}

/* CloseHandle: FileIO.CloseHandle (WinAPI.vb), after CreateFile above. The callers also close a
 * handle that was never opened (0 or -1): that fails with ERROR_INVALID_HANDLE. */
EXPORT int32_t CloseHandle(int32_t hObject)
{
    struct object *o = get_object(hObject, K_FREE);
    if (o == NULL || o->kind == K_PICKER) {
        set_last_error(ERROR_INVALID_HANDLE);
        return FALSE;
    }
    if (o->fd >= 0)
        close(o->fd);
    free_object(o);
    return TRUE;
}

/* WriteFile: FileIO.WriteFile (WinAPI.vb), CRs232.Write: the bytes for the serial printer. */
EXPORT int32_t WriteFile(int32_t hFile, const uint8_t *Buffer, int32_t nNumberOfBytesToWrite,
                         int32_t *lpNumberOfBytesWritten, void *lpOverlapped)
{
    (void)lpOverlapped;
    struct object *o = get_object(hFile, K_FREE);
    if (lpNumberOfBytesWritten != NULL)
        *lpNumberOfBytesWritten = 0;
    if (o == NULL || o->fd < 0) {
        set_last_error(ERROR_INVALID_HANDLE);
        return FALSE;
    }
    if (nNumberOfBytesToWrite <= 0)
        return TRUE;
    int n = write_all(o->fd, Buffer, nNumberOfBytesToWrite);
    if (n < 0) {
        set_last_error(win32_error(errno));
        return FALSE;
    }
    if (lpNumberOfBytesWritten != NULL)
        *lpNumberOfBytesWritten = n;
    return TRUE;
}

/* FlushFileBuffers: FileIO.FlushFileBuffers (WinAPI.vb), CRs232.Close. */
EXPORT BOOL FlushFileBuffers(int32_t hFile)
{
    struct object *o = get_object(hFile, K_FREE);
    if (o == NULL || o->fd < 0) {
        set_last_error(ERROR_INVALID_HANDLE);
        return FALSE;
    }
    fsync(o->fd);
    return TRUE;
}

/* FILETIME (100 ns since 1601-01-01 UTC) to and from Linux time. */
#define FILETIME_1970 116444736000000000LL

static struct timespec filetime_to_timespec(int64_t ft)
{
    struct timespec ts;
    int64_t t = ft - FILETIME_1970;
    ts.tv_sec = (time_t)(t / 10000000);
    ts.tv_nsec = (long)((t % 10000000) * 100);
    if (ts.tv_nsec < 0) {
        ts.tv_sec -= 1;
        ts.tv_nsec += 1000000000L;
    }
    return ts;
}

static int64_t timespec_to_filetime(struct timespec ts)
{
    return (int64_t)ts.tv_sec * 10000000 + ts.tv_nsec / 100 + FILETIME_1970;
}

/* SetFileTime: Time.SetFileTime (WinAPI.vb), cDateTime.SetFechaFichero. Linux keeps no creation
 * time, so that one is not set. */
EXPORT BOOL SetFileTime(int32_t hFile, const int64_t *lpCreationTime, const int64_t *lpLastAccessTime,
                        const int64_t *lpLastWriteTime)
{
    (void)lpCreationTime;
    struct object *o = get_object(hFile, K_FILE);
    if (o == NULL) {
        set_last_error(ERROR_INVALID_HANDLE);
        return FALSE;
    }
    struct timespec times[2];
    times[0].tv_sec = 0;
    times[0].tv_nsec = UTIME_OMIT;
    times[1] = times[0];
    if (lpLastAccessTime != NULL && *lpLastAccessTime != 0)
        times[0] = filetime_to_timespec(*lpLastAccessTime);
    if (lpLastWriteTime != NULL && *lpLastWriteTime != 0)
        times[1] = filetime_to_timespec(*lpLastWriteTime);
    if (futimens(o->fd, times) != 0) {
        set_last_error(win32_error(errno));
        return FALSE;
    }
    return TRUE;
}

static void put32(uint8_t *p, uint32_t v)
{
    p[0] = (uint8_t)v;
    p[1] = (uint8_t)(v >> 8);
    p[2] = (uint8_t)(v >> 16);
    p[3] = (uint8_t)(v >> 24);
}

static void put64(uint8_t *p, uint64_t v)
{
    put32(p, (uint32_t)v);
    put32(p + 4, (uint32_t)(v >> 32));
}

/* GetFileInformationByHandle: FileIO.GetFileInformationByHandle (WinAPI.vb), CVolumeInfo: the
 * volume serial number of a folder (the licence code). The caller's buffer is the 53-byte
 * FileIO.BY_HANDLE_FILE_INFORMATION, so only the 52 bytes of the Win32 structure are written
 * (not CE's trailing dwOID). The volume serial number is the file system's device number. */
EXPORT int32_t GetFileInformationByHandle(int32_t hFile, uint8_t *ff)
{
    struct object *o = get_object(hFile, K_FILE);
    struct stat st;
    if (o == NULL || ff == NULL) {
        set_last_error(ERROR_INVALID_HANDLE);
        return FALSE;
    }
    if (fstat(o->fd, &st) != 0) {
        set_last_error(win32_error(errno));
        return FALSE;
    }
    uint32_t attributes = 0;
    if (S_ISDIR(st.st_mode))
        attributes |= 0x10; /* FILE_ATTRIBUTE_DIRECTORY */
    if (!(st.st_mode & S_IWUSR))
        attributes |= 0x01; /* FILE_ATTRIBUTE_READONLY */
    if (attributes == 0)
        attributes = 0x80;  /* FILE_ATTRIBUTE_NORMAL */
    struct timespec created = st.st_mtim;
    if (st.st_ctim.tv_sec < created.tv_sec)
        created = st.st_ctim;
    put32(ff + 0, attributes);
    put64(ff + 4, (uint64_t)timespec_to_filetime(created));
    put64(ff + 12, (uint64_t)timespec_to_filetime(st.st_atim));
    put64(ff + 20, (uint64_t)timespec_to_filetime(st.st_mtim));
    put32(ff + 28, (uint32_t)st.st_dev);
    put32(ff + 32, (uint32_t)((uint64_t)st.st_size >> 32));
    put32(ff + 36, (uint32_t)st.st_size);
    put32(ff + 40, (uint32_t)st.st_nlink);
    put32(ff + 44, (uint32_t)((uint64_t)st.st_ino >> 32));
    put32(ff + 48, (uint32_t)st.st_ino);
    return TRUE;
}

/* The serial port settings (Comm, WinAPI.vb), all from CRs232.Open/Write. They apply to a port
 * opened by CreateFile; the DCB is the VB Comm.DCB, whose first two fields (DCBlength, BaudRate)
 * are those of the Win32 DCB, and only those are read or written. */
static struct object *comm_object(int32_t h)
{
    struct object *o = get_object(h, K_COMM);
    if (o == NULL)
        set_last_error(ERROR_INVALID_HANDLE);
    return o;
}

EXPORT int32_t GetCommState(int32_t hCommDev, int32_t *lpDCB)
{
    struct object *o = comm_object(hCommDev);
    if (o == NULL || lpDCB == NULL)
        return FALSE;
    lpDCB[0] = 28; /* sizeof(DCB) */
    lpDCB[1] = o->baud;
    return TRUE;
}

EXPORT int32_t SetCommState(int32_t hCommDev, const int32_t *lpDCB)
{
    struct object *o = comm_object(hCommDev);
    if (o == NULL || lpDCB == NULL)
        return FALSE;
    o->baud = lpDCB[1];
    return TRUE;
}

EXPORT int32_t SetupComm(int32_t hFile, int32_t dwInQueue, int32_t dwOutQueue)
{
    (void)dwInQueue; (void)dwOutQueue;
    return comm_object(hFile) != NULL;
}

EXPORT int32_t SetCommTimeouts(int32_t hFile, const void *lpCommTimeouts)
{
    (void)lpCommTimeouts;
    return comm_object(hFile) != NULL;
}

/* No line errors ever happen on this port. The third argument is declared ByVal Integer. */
EXPORT int32_t ClearCommError(int32_t hFile, int32_t *lpErrors, int32_t lpStat)
{
    (void)lpStat;
    if (comm_object(hFile) == NULL)
        return FALSE;
    if (lpErrors != NULL)
        *lpErrors = 0;
    return TRUE;
}

EXPORT int32_t PurgeComm(int32_t hFile, int32_t dwFlags)
{
    (void)dwFlags;
    return comm_object(hFile) != NULL;
}

EXPORT int32_t EscapeCommFunction(int32_t nCid, int32_t nFunc)
{
    (void)nFunc;
    return comm_object(nCid) != NULL;
}

/* ---------------------------------------------------------- IrDA printer */

/* InterIRDA.IrLPTConnect/IrLPTSendB/IrLPTDisconnect (005 InterIRDA.vb), the IrDA printer
 * (CImpresoraIrDA through NET.CIrDA). The connection is the file <CESTUB_OUT>/IRDA.out:
 * IrLPTConnect returns its socket number, or -1 when it cannot be opened; IrLPTSendB returns the
 * number of bytes sent, or -1; IrLPTDisconnect returns 0, or -1 for an unknown socket. */
EXPORT int32_t IrLPTConnect(void)
{
    int fd = open_out("IRDA.out");
    if (fd < 0) {
        set_last_error(win32_error(errno));
        return -1;
    }
    int32_t h = new_object(K_IRDA);
    if (h == 0) {
        close(fd);
        return -1;
    }
    get_object(h, K_IRDA)->fd = fd;
    return h;
}

EXPORT int32_t IrLPTSendB(int32_t Socket, const uint8_t *Texto, int32_t size)
{
    struct object *o = get_object(Socket, K_IRDA);
    if (o == NULL)
        return -1;
    if (size <= 0)
        return 0;
    return write_all(o->fd, Texto, size);
}

EXPORT int32_t IrLPTDisconnect(int32_t Socket)
{
    struct object *o = get_object(Socket, K_IRDA);
    if (o == NULL)
        return -1;
    close(o->fd);
    free_object(o);
    return 0;
}

/* -------------------------------------------------------------- processes */

typedef struct {
    intptr_t hProcess, hThread, dwProcessId, dwThreadId;
} PROCESS_INFORMATION; /* Process.ProcessInfo (WinAPI.vb): four IntPtr */

/* The device programs that this machine can start, by file name. */
static const struct { const char *device; const char *linux_program; } programs[] = {
    { "calc.exe", "xcalc" },
};

/* CreateProcess: Process.CreateProcess (WinAPI.vb), CLaunchProcess.RunApp (the calculator). */
EXPORT int32_t CreateProcess(const char *imageName, const char *cmdLine, void *lpProcessAttributes,
                             void *lpThreadAttributes, int32_t boolInheritHandles,
                             int32_t dwCreationFlags, void *lpEnvironment, void *lpszCurrentDir,
                             void *si, PROCESS_INFORMATION *pi)
{
    (void)cmdLine; (void)lpProcessAttributes; (void)lpThreadAttributes; (void)boolInheritHandles;
    (void)dwCreationFlags; (void)lpEnvironment; (void)lpszCurrentDir; (void)si;
    const char *program = NULL;
    if (imageName != NULL) {
        const char *base = imageName;
        for (const char *p = imageName; *p; p++)
            if (*p == '\\' || *p == '/')
                base = p + 1;
        for (size_t i = 0; i < sizeof programs / sizeof programs[0]; i++)
            if (strcasecmp(base, programs[i].device) == 0)
                program = programs[i].linux_program;
    }
    if (program == NULL) {
        set_last_error(ERROR_FILE_NOT_FOUND);
        return FALSE;
    }
    int32_t h = new_object(K_PROCESS);
    if (h == 0) {
        set_last_error(ERROR_NOT_ENOUGH_MEMORY);
        return FALSE;
    }
    char *argv[] = { (char *)program, NULL };
    pid_t pid;
    int err = posix_spawnp(&pid, program, NULL, NULL, argv, environ);
    if (err != 0) {
        free_object(get_object(h, K_PROCESS));
        set_last_error(win32_error(err));
        return FALSE;
    }
    get_object(h, K_PROCESS)->pid = pid;
    if (pi != NULL) {
        pi->hProcess = h;
        pi->hThread = h;
        pi->dwProcessId = pid;
        pi->dwThreadId = pid;
    }
    set_last_error(0);
    return TRUE;
}

#define WAIT_OBJECT_0 0
#define WAIT_TIMEOUT 258
#define WAIT_FAILED (-1)
#define INFINITE (-1)

/* WaitForSingleObject: Synchronization.WaitForSingleObject (WinAPI.vb), CLaunchProcess.RunApp
 * waits for the program it started. */
EXPORT int32_t WaitForSingleObject(intptr_t hHandle, int32_t dwMilliseconds)
{
    struct object *o = get_object(hHandle, K_PROCESS);
    if (o == NULL) {
        set_last_error(ERROR_INVALID_HANDLE);
        return WAIT_FAILED;
    }
    int64_t waited = 0;
    while (!o->exited) {
        int status;
        pid_t r = waitpid(o->pid, &status, dwMilliseconds == INFINITE ? 0 : WNOHANG);
        if (r == o->pid || (r < 0 && errno == ECHILD)) {
            o->exited = 1;
            break;
        }
        if (r < 0 && errno != EINTR) {
            set_last_error(win32_error(errno));
            return WAIT_FAILED;
        }
        if (dwMilliseconds != INFINITE && r == 0) {
            if (waited >= dwMilliseconds)
                return WAIT_TIMEOUT;
            usleep(10000);
            waited += 10;
        }
    }
    return WAIT_OBJECT_0;
}

/* ------------------------------------------------------ windows and shell */

/* FindWindow (Windows.FindWindow with strings, WinAPI Windows.vb): PocketPCElements.ShowStart
 * before every form. FindWindowW (Windows.FindWindow with Char()): DT_Picker.Load_DTPicker
 * (frmFecha). Both find the stand-in window. */
EXPORT intptr_t FindWindow(const char *lpClassName, const char *lpWindowName)
{
    (void)lpClassName; (void)lpWindowName;
    return HWND_STANDIN;
}

EXPORT intptr_t FindWindowW(const void *lpClassName, const void *lpWindowName)
{
    (void)lpClassName; (void)lpWindowName;
    return HWND_STANDIN;
}

/* GetWindow: Windows.GetWindow, DT_Picker: the stand-in window has no children or siblings. */
EXPORT intptr_t GetWindow(intptr_t hwnd, int32_t wCmd)
{
    (void)hwnd; (void)wCmd;
    return 0;
}

/* GetWindowTextW: Windows.GetWindowText, DT_Picker: no window has a title here. */
EXPORT int32_t GetWindowTextW(intptr_t hwnd, void *lpString, int32_t cch)
{
    (void)hwnd; (void)lpString; (void)cch;
    return 0;
}

static void local_systemtime(SYSTEMTIME *st)
{
    struct timespec ts;
    struct tm tm;
    clock_gettime(CLOCK_REALTIME, &ts);
    localtime_r(&ts.tv_sec, &tm);
    st->wYear = (uint16_t)(tm.tm_year + 1900);
    st->wMonth = (uint16_t)(tm.tm_mon + 1);
    st->wDayOfWeek = (uint16_t)tm.tm_wday;
    st->wDay = (uint16_t)tm.tm_mday;
    st->wHour = (uint16_t)tm.tm_hour;
    st->wMinute = (uint16_t)tm.tm_min;
    st->wSecond = (uint16_t)tm.tm_sec;
    st->wMilliseconds = (uint16_t)(ts.tv_nsec / 1000000);
}

/* CreateWindowExW: Windows.CreateWindowEx, DT_Picker (frmFecha, frmLiqPantalla): the date-time
 * picker. Nothing is drawn; the window keeps its date for DTM_GETSYSTEMTIME/DTM_SETSYSTEMTIME. */
EXPORT intptr_t CreateWindowExW(int32_t dwExStyle, const void *lpClassName, const void *lpWindowName,
                                int32_t dwStyle, int32_t X, int32_t Y, int32_t nWidth, int32_t nHeight,
                                intptr_t hWndParent, int32_t hMenu, int32_t hInstance, const void *lpParam)
{
    (void)dwExStyle; (void)lpClassName; (void)lpWindowName; (void)dwStyle; (void)X; (void)Y;
    (void)nWidth; (void)nHeight; (void)hWndParent; (void)hMenu; (void)hInstance; (void)lpParam;
    int32_t h = new_object(K_PICKER);
    if (h == 0) {
        set_last_error(ERROR_NOT_ENOUGH_MEMORY);
        return 0;
    }
    local_systemtime(&get_object(h, K_PICKER)->time);
    return h;
}

/* DestroyWindow: Windows.DestroyWindow, DT_Picker when a picker is made again. */
EXPORT int32_t DestroyWindow(intptr_t hwnd)
{
    struct object *o = get_object(hwnd, K_PICKER);
    if (o == NULL) {
        set_last_error(ERROR_INVALID_WINDOW_HANDLE);
        return FALSE;
    }
    free_object(o);
    return TRUE;
}

#define DTM_GETSYSTEMTIME 0x1001
#define DTM_SETSYSTEMTIME 0x1002
#define GDT_VALID 0

/* SendMessageW: MessageQueues.SendMessage/SendMessageSTR/SendMessageLNG/SendMessageSystemTime
 * (WinAPI.vb): DT_Picker, ListViewTable.GridLines, cUtilidadesListView.ReSizeColumns. Handles and
 * wParam are declared 32-bit, so only their low 32 bits are read; lParam carries the SYSTEMTIME
 * of the DTM_ messages. Only the picker answers; any other message or window gives 0. */
EXPORT int32_t SendMessageW(intptr_t hWnd, int32_t wMsg, intptr_t wParam, intptr_t lParam)
{
    struct object *o = get_object((int32_t)hWnd, K_PICKER);
    if (o == NULL)
        return 0;
    switch (wMsg) {
    case DTM_GETSYSTEMTIME:
        if (lParam == 0)
            return -1; /* GDT_ERROR */
        *(SYSTEMTIME *)lParam = o->time;
        return GDT_VALID;
    case DTM_SETSYSTEMTIME:
        if ((int32_t)wParam == GDT_VALID) {
            if (lParam == 0)
                return FALSE;
            o->time = *(const SYSTEMTIME *)lParam;
        }
        return TRUE;
    default:
        return 0;
    }
}

/* InitCommonControlsEx (Commctrl): ShellCommonControls.InitCommonControlsEx (CEWinAPI.vb),
 * DT_Picker registers the date-time picker class. */
EXPORT BOOL InitCommonControlsEx(const void *init)
{
    (void)init;
    return TRUE;
}

/* GetFocus: Keyboard.GetFocus (Keyboard.vb), ListViewTable/cUtilidadesListView: no native window
 * has the focus here. */
EXPORT int32_t GetFocus(void)
{
    return 0;
}

/* GetCapture: MouseInputs.GetCapture (MouseInputs.vb), CDTPicker (frmLiqPantalla): none. */
EXPORT intptr_t GetCapture(void)
{
    return 0;
}

/* SHFullScreen (aygshell.dll): UI.SHFullScreen (WinAPI.vb), PocketPCElements.ShowStart. */
EXPORT BOOL SHFullScreen(intptr_t hwndRequester, int32_t dwState)
{
    (void)hwndRequester; (void)dwState;
    return TRUE;
}

/* SipShowIM: InputPanel.SipShowIM (CEWinAPI.vb), frmBase.CerrarForm on every form close and
 * InputPanel.ShowInputPanel. */
EXPORT int32_t SipShowIM(int32_t i)
{
    (void)i;
    return TRUE;
}

/* SipGetInfo: InputPanel.SipGetInfo (CEWinAPI.vb), InputPanel.IsVisibleElSIP: the input panel
 * is hidden (fdwFlags 0) and takes no room. SIPINFO is 48 bytes; cbSize is left as given. */
EXPORT BOOL SipGetInfo(uint8_t *pSipInfo)
{
    if (pSipInfo == NULL) {
        set_last_error(ERROR_INVALID_PARAMETER);
        return FALSE;
    }
    memset(pSipInfo + 4, 0, 44);
    return TRUE;
}

/* LoadCursor, SetCursor: Cursors (Cursors.vb), CWaitCursor.ShowWaitCursor at the start of every
 * menu command; the pointer is Mono's business, so nothing changes. */
static int32_t current_cursor;

EXPORT int32_t LoadCursor(int32_t zeroValue, int32_t cursorID)
{
    (void)zeroValue; (void)cursorID;
    return HCURSOR_STANDIN;
}

EXPORT int32_t SetCursor(int32_t cursorHandle)
{
    int32_t previous = current_cursor;
    current_cursor = cursorHandle;
    return previous;
}

/* RegisterHotKey, UnregisterFunc1: Keyboard (Keyboard.vb), RegisterHKeys.RegisterRecordKey when
 * the menu opens. No key messages arrive here. */
EXPORT BOOL RegisterHotKey(intptr_t hWnd, int32_t id, int32_t Modifiers, int32_t key)
{
    (void)hWnd; (void)id; (void)Modifiers; (void)key;
    return TRUE;
}

EXPORT BOOL UnregisterFunc1(int32_t modifiers, int32_t keyID)
{
    (void)modifiers; (void)keyID;
    return TRUE;
}

/* SystemIdleTimerReset: SystemInformation.SystemIdleTimerReset (CEWinAPI.vb), frmTXFiles while
 * it waits. This machine does not suspend. */
EXPORT void SystemIdleTimerReset(void)
{
}

/* SetLocalTime: Time.SetLocalTime (WinAPI.vb), DateTimeUtility.SetDateTime (frmFecha, "Fecha y
 * hora"). The date and time of this machine belong to it, not to the program: success is
 * reported and the clock is left alone. */
EXPORT BOOL SetLocalTime(const SYSTEMTIME *st)
{
    if (st == NULL) {
        set_last_error(ERROR_INVALID_PARAMETER);
        return FALSE;
    }
    return TRUE;
}

/* ------------------------------------------------------- system information */

/* KernelIoControl: SystemInformation.KernelIoControl (CEWinAPI.vb), IOCTL_HAL_GET_DEVICEID for
 * CSystemInfo.GetDeviceID (About, registration) and CVolumeInfo.GetDeviceID (licence code).
 * There is no CE HAL: not supported, nothing written. */
EXPORT BOOL KernelIoControl(int32_t dwIoControlCode, void *lpInBuf, int32_t nInBufSize, void *lpOutBuf,
                            int32_t nOutBufSize, int32_t *BlpBytesReturned)
{
    (void)dwIoControlCode; (void)lpInBuf; (void)nInBufSize; (void)lpOutBuf; (void)nOutBufSize;
    if (BlpBytesReturned != NULL)
        *BlpBytesReturned = 0;
    set_last_error(ERROR_NOT_SUPPORTED);
    return FALSE;
}

/* SystemParametersInfo: SystemInformation.SystemParametersInfo (CEWinAPI.vb), CSystemInfo
 * .GetPlatformName with the CE-only SPI_GETPLATFORMTYPE/SPI_GETOEMINFO (About, registration):
 * not supported. */
EXPORT BOOL SystemParametersInfo(int32_t uiAction, int32_t iParam, void *pvParam, int32_t fWinIni)
{
    (void)uiAction; (void)iParam; (void)pvParam; (void)fWinIni;
    set_last_error(ERROR_NOT_SUPPORTED);
    return FALSE;
}

/* SystemInformation.SYSTEM_INFO (CEWinAPI.vb): the 32-bit CE layout, pointers as Integer. */
typedef struct {
    uint16_t wProcessorArchitecture, wReserved;
    uint32_t dwPageSize, lpMinimumApplicationAddress, lpMaximumApplicationAddress;
    uint32_t dwActiveProcessorMask, dwNumberOfProcessors, dwProcessorType, dwAllocationGranularity;
    uint16_t wProcessorLevel, wProcessorRevision;
} SYSTEM_INFO32;

/* GetSystemInfo: SystemInformation.GetSystemInfo (CEWinAPI.vb), CSystemInfo.GetSystemInformation
 * (About, registration): this machine's processor, in Win32 numbers. */
EXPORT void GetSystemInfo(SYSTEM_INFO32 *pSI)
{
    if (pSI == NULL)
        return;
    memset(pSI, 0, sizeof *pSI);
#if defined(__x86_64__)
    pSI->wProcessorArchitecture = 9;   /* PROCESSOR_ARCHITECTURE_AMD64 */
    pSI->dwProcessorType = 8664;       /* PROCESSOR_AMD_X8664 */
#elif defined(__i386__)
    pSI->wProcessorArchitecture = 0;   /* PROCESSOR_ARCHITECTURE_INTEL */
    pSI->dwProcessorType = 586;        /* PROCESSOR_INTEL_PENTIUM */
#elif defined(__aarch64__)
    pSI->wProcessorArchitecture = 12;  /* PROCESSOR_ARCHITECTURE_ARM64 */
#elif defined(__arm__)
    pSI->wProcessorArchitecture = 5;   /* PROCESSOR_ARCHITECTURE_ARM */
#else
    pSI->wProcessorArchitecture = 0xFFFF; /* PROCESSOR_ARCHITECTURE_UNKNOWN */
#endif
    long cpus = sysconf(_SC_NPROCESSORS_ONLN);
    if (cpus < 1)
        cpus = 1;
    pSI->dwPageSize = (uint32_t)sysconf(_SC_PAGESIZE);
    pSI->lpMinimumApplicationAddress = 0x10000;
    pSI->lpMaximumApplicationAddress = 0x7FFEFFFF;
    pSI->dwActiveProcessorMask = cpus >= 32 ? 0xFFFFFFFFu : (uint32_t)((1u << cpus) - 1);
    pSI->dwNumberOfProcessors = (uint32_t)cpus;
    pSI->dwAllocationGranularity = 0x10000;
}

/* SystemInformation.SYSTEM_POWER_STATUS (CEWinAPI.vb), 24 bytes. */
typedef struct {
    uint8_t ACLineStatus, BatteryFlag, BatteryLifePercent, Reserved1;
    uint32_t BatteryLifeTime, BatteryFullLifeTime;
    uint8_t Reserved2, BackupBatteryFlag, BackupBatteryLifePercent, Reserved3;
    uint32_t BackupBatteryLifeTime, BackupBatteryFullLifeTime;
} SYSTEM_POWER_STATUS_EX;

#define AC_LINE_OFFLINE 0
#define AC_LINE_ONLINE 1
#define AC_LINE_UNKNOWN 0xFF
#define BATTERY_FLAG_HIGH 0x01
#define BATTERY_FLAG_LOW 0x02
#define BATTERY_FLAG_CRITICAL 0x04
#define BATTERY_FLAG_CHARGING 0x08
#define BATTERY_FLAG_NO_BATTERY 0x80
#define BATTERY_FLAG_UNKNOWN 0xFF
#define BATTERY_PERCENTAGE_UNKNOWN 0xFF
#define BATTERY_LIFE_UNKNOWN 0xFFFFFFFFu

/* The first line of /sys/class/power_supply/<supply>/<name>, "" when absent. */
static void read_supply(const char *supply, const char *name, char *buf, size_t size)
{
    char path[512];
    buf[0] = '\0';
    snprintf(path, sizeof path, "/sys/class/power_supply/%s/%s", supply, name);
    FILE *f = fopen(path, "re");
    if (f == NULL)
        return;
    if (fgets(buf, (int)size, f) == NULL)
        buf[0] = '\0';
    fclose(f);
    buf[strcspn(buf, "\n")] = '\0';
}

/* GetSystemPowerStatusEx: SystemInformation.GetSystemPowerStatusEx (CEWinAPI.vb), the battery
 * screen ("Bateria"). fUpdate is ignored: the status is read fresh each time. From the supplies Linux reports
 * in /sys/class/power_supply (a device's own battery, scope "Device", is not this machine's);
 * with none, "AC power, no battery". There is no backup battery. */
EXPORT int32_t GetSystemPowerStatusEx(SYSTEM_POWER_STATUS_EX *p, int32_t fUpdate)
{
    (void)fUpdate;
    if (p == NULL) {
        set_last_error(ERROR_INVALID_PARAMETER);
        return FALSE;
    }
    int mains_found = 0, mains_online = 0, battery_found = 0, percent = -1;
    char status[64] = "";
    DIR *d = opendir("/sys/class/power_supply");
    if (d != NULL) {
        struct dirent *e;
        char type[64], value[64];
        while ((e = readdir(d)) != NULL) {
            if (e->d_name[0] == '.')
                continue;
            read_supply(e->d_name, "scope", value, sizeof value);
            if (strcasecmp(value, "Device") == 0)
                continue;
            read_supply(e->d_name, "type", type, sizeof type);
            if (strcmp(type, "Mains") == 0 || strcmp(type, "USB") == 0) {
                mains_found = 1;
                read_supply(e->d_name, "online", value, sizeof value);
                if (atoi(value) > 0)
                    mains_online = 1;
            } else if (strcmp(type, "Battery") == 0 && !battery_found) {
                read_supply(e->d_name, "present", value, sizeof value);
                if (value[0] != '\0' && atoi(value) == 0)
                    continue;
                battery_found = 1;
                read_supply(e->d_name, "capacity", value, sizeof value);
                if (value[0] != '\0')
                    percent = atoi(value);
                read_supply(e->d_name, "status", status, sizeof status);
            }
        }
        closedir(d);
    }

    memset(p, 0, sizeof *p);
    if (mains_found)
        p->ACLineStatus = mains_online ? AC_LINE_ONLINE : AC_LINE_OFFLINE;
    else if (!battery_found)
        p->ACLineStatus = AC_LINE_ONLINE;
    else if (strcmp(status, "Discharging") == 0)
        p->ACLineStatus = AC_LINE_OFFLINE;
    else if (strcmp(status, "Charging") == 0 || strcmp(status, "Full") == 0)
        p->ACLineStatus = AC_LINE_ONLINE;
    else
        p->ACLineStatus = AC_LINE_UNKNOWN;

    if (!battery_found) {
        p->BatteryFlag = BATTERY_FLAG_NO_BATTERY;
        p->BatteryLifePercent = BATTERY_PERCENTAGE_UNKNOWN;
    } else if (percent < 0 || percent > 100) {
        p->BatteryFlag = BATTERY_FLAG_UNKNOWN;
        p->BatteryLifePercent = BATTERY_PERCENTAGE_UNKNOWN;
    } else {
        p->BatteryLifePercent = (uint8_t)percent;
        p->BatteryFlag = percent > 66 ? BATTERY_FLAG_HIGH : percent < 33 ? BATTERY_FLAG_LOW : 0;
        if (percent < 5)
            p->BatteryFlag |= BATTERY_FLAG_CRITICAL;
        if (strcmp(status, "Charging") == 0)
            p->BatteryFlag |= BATTERY_FLAG_CHARGING;
    }
    p->BatteryLifeTime = BATTERY_LIFE_UNKNOWN;
    p->BatteryFullLifeTime = BATTERY_LIFE_UNKNOWN;
    p->BackupBatteryFlag = BATTERY_FLAG_NO_BATTERY;
    p->BackupBatteryLifePercent = BATTERY_PERCENTAGE_UNKNOWN;
    p->BackupBatteryLifeTime = BATTERY_LIFE_UNKNOWN;
    p->BackupBatteryFullLifeTime = BATTERY_LIFE_UNKNOWN;
    return TRUE;
}

/* ---------------------------------------------------------------- dial-up */

/* CRas (003 CRas.vb), for the connection settings screens, the FTP transfer and the e-mail
 * sending. The structures are laid out as CRas reads them: RASENTRYNAME 48 bytes with the name at
 * 4, RASCONN 52 bytes with the handle at 4 and the name at 8, RASDIALPARAMS with the name at 4;
 * names are UTF-16 there and compared without case. 0 is success. */
#define RAS_ENTRY "Red local"
#define ERROR_BUFFER_TOO_SMALL 603
#define ERROR_CANNOT_FIND_PHONEBOOK_ENTRY 623
#define ERROR_INVALID_SIZE 632

static volatile int32_t ras_conn; /* handle of the dialed connection, 0 while none */

static void put_name16(uint8_t *p, const char *s)
{
    for (; *s; s++, p += 2) {
        p[0] = (uint8_t)*s;
        p[1] = 0;
    }
    p[0] = p[1] = 0;
}

static int is_entry16(const uint8_t *p)
{
    const char *s = RAS_ENTRY;
    for (; *s; s++, p += 2)
        if (p[1] != 0 || tolower(p[0]) != tolower((unsigned char)*s))
            return 0;
    return p[0] == 0 && p[1] == 0;
}

EXPORT int32_t RasEnumEntries(const char *strReserved, const char *lpszPhoneBookPath, uint8_t *lprasentryname,
                              int32_t *lpcb, int32_t *lpcEntries)
{
    (void)strReserved; (void)lpszPhoneBookPath;
    if (lpcb == NULL || lpcEntries == NULL)
        return ERROR_INVALID_PARAMETER;
    *lpcEntries = 1;
    if (lprasentryname == NULL || *lpcb < 48) {
        *lpcb = 48;
        return ERROR_BUFFER_TOO_SMALL;
    }
    int32_t size; /* the first record's dwSize names the structure version */
    memcpy(&size, lprasentryname, 4);
    if (size != 48)
        return ERROR_INVALID_SIZE;
    memset(lprasentryname, 0, 48);
    put32(lprasentryname, 48);
    put_name16(lprasentryname + 4, RAS_ENTRY);
    *lpcb = 48;
    return 0;
}

EXPORT int32_t RasEnumConnections(uint8_t *lpRasCon, int32_t *lpCb, int32_t *lpcConnections)
{
    if (lpCb == NULL || lpcConnections == NULL)
        return ERROR_INVALID_PARAMETER;
    *lpcConnections = ras_conn != 0;
    if (ras_conn == 0) {
        *lpCb = 0;
        return 0;
    }
    if (lpRasCon == NULL || *lpCb < 52) {
        *lpCb = 52;
        return ERROR_BUFFER_TOO_SMALL;
    }
    memset(lpRasCon, 0, 52);
    put32(lpRasCon, 52);
    put32(lpRasCon + 4, (uint32_t)ras_conn);
    put_name16(lpRasCon + 8, RAS_ENTRY);
    *lpCb = 52;
    return 0;
}

/* The entry has no user, password, phone number or device: the parameters and properties are
 * left as the caller set them. */
EXPORT int32_t RasGetEntryDialParams(const char *lpszPhoneBook, const uint8_t *lpRasDialParams, int32_t *lpfPassword)
{
    (void)lpszPhoneBook;
    if (lpRasDialParams == NULL || !is_entry16(lpRasDialParams + 4))
        return ERROR_CANNOT_FIND_PHONEBOOK_ENTRY;
    if (lpfPassword != NULL)
        *lpfPassword = 0;
    return 0;
}

EXPORT int32_t RasGetEntryProperties(const char *lpszPhoneBook, const char *szEntry, uint8_t *lpbEntry,
                                     int32_t *lpdwEntrySize, void *lpbByte, int32_t *lpdwSize)
{
    (void)lpszPhoneBook; (void)lpbEntry; (void)lpdwEntrySize; (void)lpbByte;
    if (szEntry == NULL || strcasecmp(szEntry, RAS_ENTRY) != 0)
        return ERROR_CANNOT_FIND_PHONEBOOK_ENTRY;
    if (lpdwSize != NULL)
        *lpdwSize = 0;
    return 0;
}

/* Synchronous dial (no notifier, as CRas.Llamar calls it): this machine's network is up. The
 * handle variable must come in NULL: a handle there would name a paused dial to resume, and none is. */
EXPORT int32_t RasDial(void *dialExtensions, void *phoneBookPath, const uint8_t *rasDialParam, int32_t NotifierType,
                       void *notifier, int32_t *hRasConn)
{
    (void)dialExtensions; (void)phoneBookPath; (void)NotifierType; (void)notifier;
    if (hRasConn == NULL || *hRasConn != 0)
        return ERROR_INVALID_HANDLE;
    if (rasDialParam == NULL || !is_entry16(rasDialParam + 4))
        return ERROR_CANNOT_FIND_PHONEBOOK_ENTRY;
    ras_conn = 1;
    if (hRasConn != NULL)
        *hRasConn = ras_conn;
    return 0;
}

EXPORT int32_t RasHangUp(int32_t hRasConn)
{
    if (hRasConn == 0 || hRasConn != ras_conn)
        return ERROR_INVALID_HANDLE;
    ras_conn = 0;
    return 0;
}

/* -------------------------------------------------------------- telephony */

#define LINEERR_INVALAPPHANDLE ((int32_t)0x80000015)
#define LINEERR_INVALLINEHANDLE ((int32_t)0x8000002B)
#define LINEERR_NODRIVER ((int32_t)0x80000043)

/* lineInitializeEx, lineClose, lineShutdown: CTapi (005 CTapi.vb), CVolumeInfo.GetIMEI for the
 * licence code. There is no telephony service provider on this machine, so TAPI does not start
 * (the caller then adds no IMEI); the close calls that follow get the null handles. */
EXPORT int32_t lineInitializeEx(void **lphLineApp, void *hInstance, void *lpfnCallback,
                                const char *lpszFriendlyAppName, int32_t *lpdwNumDevs,
                                int32_t *lpdwAPIVersion, void *lpLineInitializeExParams)
{
    (void)hInstance; (void)lpfnCallback; (void)lpszFriendlyAppName; (void)lpdwAPIVersion;
    (void)lpLineInitializeExParams;
    if (lphLineApp != NULL)
        *lphLineApp = NULL;
    if (lpdwNumDevs != NULL)
        *lpdwNumDevs = 0;
    return LINEERR_NODRIVER;
}

EXPORT int32_t lineClose(intptr_t hLine)
{
    (void)hLine;
    return LINEERR_INVALLINEHANDLE;
}

EXPORT int32_t lineShutdown(intptr_t hLineApp)
{
    (void)hLineApp;
    return LINEERR_INVALAPPHANDLE;
}
