/* Stand-in for the Windows CE system library coredll.dll (and toolhelp.dll, and for the desktop
 * mode winmm.dll PlaySound and Wtsapi32.dll WTSQuerySessionInformation) for the handheld app "MDE Belege" and its updater "MDE Install" on Mono/Linux.
 * Built into libcoredll.so; the exes' .config maps the DLL names here with <dllmap>.
 * Only the calls the code makes. Processes are real Linux processes (fork/exec, waitpid, kill;
 * a handle is the process id); an .exe is started with mono. The device clock is kept as an offset
 * inside this process (the machine's clock is not touched). There is no RAS modem: dialling
 * answers "no connection". There is no sound device: PlaySound succeeds only for a file that exists. */
#define _GNU_SOURCE
#include <dirent.h>
#include <errno.h>
#include <signal.h>
#include <stdint.h>
#include <stdio.h>
#include <stdlib.h>
#include <string.h>
#include <sys/stat.h>
#include <sys/sysinfo.h>
#include <sys/time.h>
#include <sys/wait.h>
#include <time.h>
#include <unistd.h>
#include <ctype.h>

typedef int32_t BOOL;
#define TRUE 1
#define FALSE 0
#define ERROR_FILE_NOT_FOUND 2
#define ERROR_INVALID_HANDLE 6
#define ERROR_NOT_SUPPORTED 50
#define ERROR_INSUFFICIENT_BUFFER 122
#define ERROR_MOD_NOT_FOUND 126
#define WAIT_OBJECT_0 0
#define WAIT_TIMEOUT 258
#define WAIT_FAILED 0xFFFFFFFFu
#define STILL_ACTIVE 259
#define ERROR_NO_CONNECTION 668 /* RAS: "the connection dropped" / no connection */

static __thread int last_error;
static void set_error(int e) { last_error = e; errno = e; }

int GetLastError(void) { return last_error; }

/* ---- paths: Windows paths of the code to local ones ---- */
static void to_local(const char *in, char *out, size_t n)
{
    size_t i;
    for (i = 0; in && in[i] && i + 1 < n; i++) out[i] = in[i] == '\\' ? '/' : in[i];
    out[i] = 0;
}

/* ---- memory ---- */
typedef struct { int32_t dwLength, dwMemoryLoad, dwTotalPhys, dwAvailPhys, dwTotalPageFile,
                 dwAvailPageFile, dwTotalVirtual, dwAvailVirtual; } MEMORYSTATUS;

static int32_t clamp32(unsigned long long v) { return v > 0x7FFFFFFFull ? 0x7FFFFFFF : (int32_t)v; }

void GlobalMemoryStatus(MEMORYSTATUS *ms)
{
    struct sysinfo si;
    if (!ms || sysinfo(&si) != 0) return;
    unsigned long long unit = si.mem_unit ? si.mem_unit : 1;
    unsigned long long total = si.totalram * unit, avail = (si.freeram + si.bufferram) * unit;
    ms->dwLength = sizeof(MEMORYSTATUS);
    ms->dwMemoryLoad = total ? (int32_t)(100 - avail * 100 / total) : 0;
    ms->dwTotalPhys = clamp32(total);
    ms->dwAvailPhys = clamp32(avail);
    ms->dwTotalPageFile = clamp32(si.totalswap * unit);
    ms->dwAvailPageFile = clamp32(si.freeswap * unit);
    ms->dwTotalVirtual = 0x7FFFFFFF;
    ms->dwAvailVirtual = clamp32(avail);
}

/* ---- device id: IOCTL_HAL_GET_DEVICEID from /etc/machine-id ---- */
#define IOCTL_HAL_GET_DEVICEID ((0x101 << 16) | (21 << 2))

BOOL KernelIoControl(int32_t code, void *in, int32_t inSize, unsigned char *out, int32_t outSize, int32_t *returned)
{
    unsigned char id[16];
    char hex[64] = {0};
    FILE *f;
    int i;
    if (code != IOCTL_HAL_GET_DEVICEID) { set_error(ERROR_NOT_SUPPORTED); return FALSE; }
    f = fopen("/etc/machine-id", "r");
    if (!f || !fgets(hex, sizeof hex, f)) { if (f) fclose(f); set_error(ERROR_NOT_SUPPORTED); return FALSE; }
    fclose(f);
    for (i = 0; i < 16; i++) { unsigned int b = 0; sscanf(hex + 2 * i, "%2x", &b); id[i] = (unsigned char)b; }
    /* DEVICE_ID: dwSize, dwPresetIDOffset, dwPresetIDBytes, dwPlatformIDOffset, dwPlatformIDBytes, data */
    int32_t need = 20 + 16;
    if (!out || outSize < need) {
        if (out && outSize >= 4) memcpy(out, &need, 4);
        set_error(ERROR_INSUFFICIENT_BUFFER);
        return FALSE;
    }
    int32_t hdr[5] = { need, 20, 8, 28, 8 };
    memcpy(out, hdr, sizeof hdr);
    memcpy(out + 20, id, 16);
    if (returned) *returned = need;
    return TRUE;
}

/* ---- libraries: only real shared objects load; Windows DLLs are not here ---- */
#include <dlfcn.h>
void *LoadLibrary(const char *name)
{
    char local[4096];
    to_local(name, local, sizeof local);
    void *h = dlopen(local, RTLD_LAZY);
    if (!h) set_error(ERROR_MOD_NOT_FOUND);
    return h;
}

/* ---- platform ---- */
#define SPI_GETPLATFORMTYPE 257
BOOL SystemParametersInfo(uint32_t action, uint32_t param, char *buf, uint32_t winIni)
{
    if (action == SPI_GETPLATFORMTYPE && buf && param > 0) {
        snprintf(buf, param, "%s", "Linux");
        return TRUE;
    }
    set_error(ERROR_NOT_SUPPORTED);
    return FALSE;
}

BOOL StopPowerNotifications(void) { return TRUE; }
void SystemIdleTimerReset(void) { }

/* ---- sound ---- */
BOOL PlaySound(const char *sound, void *mod, int32_t flags)
{
    char local[4096];
    struct stat st;
    if (!sound) return TRUE; /* stop playing */
    to_local(sound, local, sizeof local);
    if (stat(local, &st) != 0) { set_error(ERROR_FILE_NOT_FOUND); return FALSE; }
    return TRUE;
}

/* ---- clock ---- */
typedef struct { uint16_t wYear, wMonth, wDayOfWeek, wDay, wHour, wMinute, wSecond, wMilliseconds; } SYSTEMTIME;
static double clock_offset; /* seconds the device clock runs ahead of the machine's */

static double now_s(void) { struct timeval tv; gettimeofday(&tv, 0); return tv.tv_sec + tv.tv_usec / 1e6; }

static void fill(SYSTEMTIME *st, double t, int local)
{
    time_t s = (time_t)t;
    struct tm tm;
    if (local) localtime_r(&s, &tm); else gmtime_r(&s, &tm);
    st->wYear = tm.tm_year + 1900; st->wMonth = tm.tm_mon + 1; st->wDayOfWeek = tm.tm_wday;
    st->wDay = tm.tm_mday; st->wHour = tm.tm_hour; st->wMinute = tm.tm_min; st->wSecond = tm.tm_sec;
    st->wMilliseconds = (uint16_t)((t - (double)s) * 1000);
}

static double seconds_of(const SYSTEMTIME *st, int local)
{
    struct tm tm = {0};
    tm.tm_year = st->wYear - 1900; tm.tm_mon = st->wMonth - 1; tm.tm_mday = st->wDay;
    tm.tm_hour = st->wHour; tm.tm_min = st->wMinute; tm.tm_sec = st->wSecond; tm.tm_isdst = -1;
    return (double)(local ? mktime(&tm) : timegm(&tm)) + st->wMilliseconds / 1000.0;
}

void GetSystemTime(SYSTEMTIME *st) { if (st) fill(st, now_s() + clock_offset, 0); }
void GetLocalTime(SYSTEMTIME *st) { if (st) fill(st, now_s() + clock_offset, 1); }
uint32_t SetSystemTime(const SYSTEMTIME *st) { if (!st) return FALSE; clock_offset = seconds_of(st, 0) - now_s(); return TRUE; }
uint32_t SetLocalTime(const SYSTEMTIME *st) { if (!st) return FALSE; clock_offset = seconds_of(st, 1) - now_s(); return TRUE; }

/* ---- RAS: no modem, no connection ---- */
uint32_t RasEnumConnections(void *conns, int32_t *cb, int32_t *count)
{
    if (count) *count = 0;
    return 0;
}
uint32_t RasHangUp(void *conn) { return ERROR_NO_CONNECTION; }
uint32_t RasDial(void *ext, void *book, void *params, uint32_t notifierType, void *notifier, void **conn)
{
    if (conn) *conn = 0;
    return ERROR_NO_CONNECTION;
}

/* ---- processes ---- */
typedef struct { intptr_t hProcess, hThread; int32_t ProcessId, ThreadId; } PROCESS_INFORMATION;

static int split_args(char *s, char **argv, int max)
{
    int n = 0;
    while (*s && n < max - 1) {
        while (*s == ' ') s++;
        if (!*s) break;
        if (*s == '"') { argv[n++] = ++s; while (*s && *s != '"') s++; }
        else { argv[n++] = s; while (*s && *s != ' ') s++; }
        if (*s) *s++ = 0;
    }
    argv[n] = 0;
    return n;
}

static int ends_with_exe(const char *p)
{
    size_t n = strlen(p);
    return n > 4 && strcasecmp(p + n - 4, ".exe") == 0;
}

BOOL CreateProcess(const char *image, const char *cmdLine, void *pa, void *ta, BOOL inherit, int32_t flags,
                   void *env, void *dir, unsigned char *si, PROCESS_INFORMATION *pi)
{
    char path[4096], args[8192];
    char *argv[64];
    struct stat st;
    int n = 0;
    pid_t pid;
    to_local(image, path, sizeof path);
    if (!image || stat(path, &st) != 0) { set_error(ERROR_FILE_NOT_FOUND); return FALSE; }
    if (ends_with_exe(path)) argv[n++] = "mono";
    argv[n++] = path;
    snprintf(args, sizeof args, "%s", cmdLine ? cmdLine : "");
    split_args(args, argv + n, 64 - n);
    pid = fork();
    if (pid < 0) { set_error(errno); return FALSE; }
    if (pid == 0) {
        execvp(argv[0], argv);
        _exit(127);
    }
    if (pi) { pi->hProcess = pid; pi->hThread = pid; pi->ProcessId = pid; pi->ThreadId = pid; }
    return TRUE;
}

int32_t WaitForSingleObject(intptr_t handle, uint32_t ms)
{
    int status;
    pid_t pid = (pid_t)handle;
    if (pid <= 0) { set_error(ERROR_INVALID_HANDLE); return (int32_t)WAIT_FAILED; }
    if (ms == 0xFFFFFFFFu) {
        if (waitpid(pid, &status, 0) == pid || errno == ECHILD) return WAIT_OBJECT_0;
        set_error(ERROR_INVALID_HANDLE);
        return (int32_t)WAIT_FAILED;
    }
    for (uint32_t waited = 0;; waited += 10) {
        pid_t r = waitpid(pid, &status, WNOHANG);
        if (r == pid || (r < 0 && kill(pid, 0) != 0)) return WAIT_OBJECT_0;
        if (waited >= ms) return WAIT_TIMEOUT;
        usleep(10000);
    }
}

BOOL CloseHandle(intptr_t handle) { return TRUE; }
intptr_t OpenProcess(int32_t access, BOOL inherit, int32_t pid) { return kill(pid, 0) == 0 ? pid : 0; }
BOOL TerminateProcess(intptr_t handle, uint32_t code) { return kill((pid_t)handle, SIGTERM) == 0; }
BOOL GetExitCodeProcess(intptr_t handle, uint32_t *code)
{
    if (code) *code = kill((pid_t)handle, 0) == 0 ? STILL_ACTIVE : 0;
    return TRUE;
}

/* ---- windows: the forms are Mono WinForms windows; there are no native window handles here ---- */
intptr_t FindWindow(const char *cls, const char *name) { return 0; }
BOOL EnableWindow(intptr_t hwnd, BOOL enabled) { return FALSE; }
BOOL SetWindowPos(intptr_t hwnd, intptr_t after, int32_t x, int32_t y, int32_t cx, int32_t cy, uint32_t flags) { return FALSE; }
BOOL ShowWindow(intptr_t hwnd, int32_t cmd) { return FALSE; }
BOOL BringWindowToTop(intptr_t hwnd, int32_t cmd) { return FALSE; }

/* ---- toolhelp: process snapshot from /proc ---- */
#define MAX_SNAP 1024
typedef struct { int32_t pid, ppid, threads; char name[260]; } SNAPENTRY;
static SNAPENTRY *snaps[16];
static int snap_count[16], snap_pos[16];

static void exe_name(int pid, char *name, size_t n)
{
    char p[64], buf[8192];
    FILE *f;
    size_t len, i;
    name[0] = 0;
    snprintf(p, sizeof p, "/proc/%d/cmdline", pid);
    if (!(f = fopen(p, "r"))) return;
    len = fread(buf, 1, sizeof buf - 1, f);
    fclose(f);
    buf[len] = 0;
    for (i = 0; i < len; i += strlen(buf + i) + 1) {
        const char *a = buf + i, *base = strrchr(a, '/');
        base = base ? base + 1 : a;
        if (i == 0) snprintf(name, n, "%s", base);
        if (ends_with_exe(a)) { snprintf(name, n, "%s", base); return; } /* a mono program: its .exe */
        if (i == 0 && strncmp(base, "mono", 4) != 0) return;
    }
}

intptr_t CreateToolhelp32Snapshot(uint32_t flags, uint32_t pid)
{
    int slot, n = 0;
    DIR *d;
    struct dirent *e;
    for (slot = 0; slot < 16 && snaps[slot]; slot++);
    if (slot == 16 || !(d = opendir("/proc"))) return -1;
    snaps[slot] = calloc(MAX_SNAP, sizeof(SNAPENTRY));
    while ((e = readdir(d)) && n < MAX_SNAP) {
        if (!isdigit((unsigned char)e->d_name[0])) continue;
        SNAPENTRY *s = &snaps[slot][n];
        char p[64], line[256];
        FILE *f;
        s->pid = atoi(e->d_name);
        exe_name(s->pid, s->name, sizeof s->name);
        if (!s->name[0]) continue;
        snprintf(p, sizeof p, "/proc/%d/status", s->pid);
        if ((f = fopen(p, "r"))) {
            while (fgets(line, sizeof line, f)) {
                sscanf(line, "Threads: %d", &s->threads);
                sscanf(line, "PPid: %d", &s->ppid);
            }
            fclose(f);
        }
        n++;
    }
    closedir(d);
    snap_count[slot] = n;
    snap_pos[slot] = 0;
    return slot + 1;
}

BOOL CloseToolhelp32Snapshot(intptr_t h)
{
    if (h < 1 || h > 16 || !snaps[h - 1]) return FALSE;
    free(snaps[h - 1]);
    snaps[h - 1] = 0;
    return TRUE;
}

/* PROCESSENTRY32 of CE: nine dwords, WCHAR szExeFile[260], th32MemoryBase, th32AccessKey (564 bytes) */
static BOOL put_entry(intptr_t h, unsigned char *pe)
{
    SNAPENTRY *s;
    uint32_t v[9] = {0};
    int i;
    if (h < 1 || h > 16 || !snaps[h - 1] || !pe) { set_error(ERROR_INVALID_HANDLE); return FALSE; }
    if (snap_pos[h - 1] >= snap_count[h - 1]) return FALSE;
    s = &snaps[h - 1][snap_pos[h - 1]++];
    v[0] = 564; v[1] = 1; v[2] = s->pid; v[5] = s->threads; v[6] = s->ppid;
    memcpy(pe, v, sizeof v);
    memset(pe + 36, 0, 520);
    for (i = 0; s->name[i] && i < 259; i++) { pe[36 + 2 * i] = (unsigned char)s->name[i]; pe[37 + 2 * i] = 0; }
    memset(pe + 556, 0, 8);
    return TRUE;
}

BOOL Process32First(intptr_t h, unsigned char *pe)
{
    if (h >= 1 && h <= 16) snap_pos[h - 1] = 0;
    return put_entry(h, pe);
}

BOOL Process32Next(intptr_t h, unsigned char *pe) { return put_entry(h, pe); }

/* ---- Wtsapi32 (desktop mode): no terminal-server session, so the client name is empty ---- */
static const uint16_t empty_wide[1] = { 0 };
BOOL WTSQuerySessionInformation(void *server, int32_t session, int32_t infoClass, void **buffer, uint32_t *bytes)
{
    if (buffer) *buffer = (void *)empty_wide;
    if (bytes) *bytes = sizeof empty_wide;
    return TRUE;
}
