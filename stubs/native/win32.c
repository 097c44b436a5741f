/* Stand-in for the Win32 entry points (kernel32, user32, ...) that the program's Declare
 * statements reach. Mono maps those libraries onto this one with <dllmap> in each assembly's
 * .config file. Where a job needs a result the work is done here; window calls answer
 * neutrally. Strings arrive as UTF-8. */
#define _GNU_SOURCE
#include <stdio.h>
#include <stdlib.h>
#include <string.h>
#include <strings.h>
#include <ctype.h>

#include <stdint.h>
#include <unistd.h>
#include <errno.h>
#include <time.h>
#include <pwd.h>
#include <ftw.h>
#include <malloc.h>
#include <spawn.h>
#include <sys/mman.h>
#include <sys/stat.h>
#include <sys/wait.h>
#include <sys/syscall.h>

#define E_NOTIMPL ((int)0x80004001)

static char *unix_path(const char *path);

/* ---- Window, hook and icon calls answer neutrally: no window, no handle ------------------ */

#define NEUTRAL(name) intptr_t name() { return 0; }
NEUTRAL(AttachThreadInput) NEUTRAL(BringWindowToTop) NEUTRAL(EnableWindow)
NEUTRAL(EnumChildWindows) NEUTRAL(FindWindowEx) NEUTRAL(GetAncestor) NEUTRAL(GetCapture)
NEUTRAL(GetCaretPos) NEUTRAL(GetDlgCtrlID) NEUTRAL(GetForegroundWindow) NEUTRAL(GetTopWindow)
NEUTRAL(GetWindowLongA) NEUTRAL(GetWindowPlacement) NEUTRAL(GetWindowTextLength)
NEUTRAL(PostMessageA) NEUTRAL(ReleaseCapture) NEUTRAL(SendMessage) NEUTRAL(SendMessageA)
NEUTRAL(SetFocus) NEUTRAL(SetWindowLongA) NEUTRAL(SetWindowPos) NEUTRAL(ShowWindow)
NEUTRAL(WindowFromPoint) NEUTRAL(CreateToolhelp32Snapshot)
NEUTRAL(LoadLibrary) NEUTRAL(LoadLibraryA) NEUTRAL(FreeLibrary) NEUTRAL(GetProcAddress)
NEUTRAL(ReleaseStgMedium) NEUTRAL(CreateDCA) NEUTRAL(DestroyIcon)
/* COM class objects: registering answers S_OK and registers nothing (there is no COM here). */
NEUTRAL(CoRegisterClassObject) NEUTRAL(CoRevokeClassObject)

int AllowSetForegroundWindow(int process) { return 1; }
int CloseHandle(intptr_t handle) { return 1; }
int DeleteDC(intptr_t hdc) { return 1; }

/* The display is 32 bits a pixel in one plane. */
int GetDeviceCaps(intptr_t hdc, int index) { return index == 12 ? 32 : index == 14; }

int GetWindowText(intptr_t hwnd, char *text, int size)
{
    if (size > 0) *text = 0;
    return 0;
}

int GetClassName(intptr_t hwnd, char *name, int size) { return GetWindowText(hwnd, name, size); }

int GetWindowThreadProcessId(intptr_t hwnd, int *process)
{
    *process = 0;
    return 0;
}

/* ---- Processes, threads, time, the machine and the user ---------------------------------- */

intptr_t GetCurrentProcess(void) { return -1; }
intptr_t GetCurrentThreadId(void) { return syscall(SYS_gettid); }

/* Only the own process (the pseudo handle -1) can be ended; it ends at once. */
int TerminateProcess(intptr_t process, int code)
{
    if (process == -1) _exit(code);
    return 0;
}

unsigned GetTickCount(void)
{
    struct timespec t;
    clock_gettime(CLOCK_MONOTONIC, &t);
    return (unsigned)(t.tv_sec * 1000 + t.tv_nsec / 1000000);
}

void Sleep(int milliseconds)
{
    struct timespec t = { milliseconds / 1000, milliseconds % 1000 * 1000000L };
    while (nanosleep(&t, &t) && errno == EINTR) ;
}

/* The code page of the PC character set, which zip archives use for names. */
int GetOEMCP(void) { return 437; }

static int copy_name(char *buffer, int *size, const char *name)
{
    snprintf(buffer, *size > 0 ? *size : 0, "%s", name ? name : "");
    *size = (int)strlen(buffer);
    return 1;
}

int GetComputerName(char *buffer, int *size)
{
    char host[256] = "";
    gethostname(host, sizeof host - 1);
    return copy_name(buffer, size, host);
}

int GetUserName(char *buffer, int *size)
{
    struct passwd *user = getpwuid(geteuid());
    return copy_name(buffer, size, user ? user->pw_name : getenv("USER"));
}

/* The fields the program reads, as nine 32-bit integers. */
void GetSystemInfo(int *info)
{
    int processors = (int)sysconf(_SC_NPROCESSORS_ONLN);
    memset(info, 0, 9 * sizeof *info);
    info[1] = (int)sysconf(_SC_PAGESIZE);
    info[4] = processors >= 31 ? -1 : (1 << processors) - 1;
    info[5] = processors;
    info[6] = 8664;
    info[7] = 65536;
}

/* ---- Global memory and the clipboard ------------------------------------------------------
 * A global handle is memory from Marshal.AllocHGlobal (malloc). The callers keep the pointer
 * that GlobalLock returns in a 32-bit Integer, so memory above 2 GB is handed out as a copy
 * below 2 GB, written back by GlobalUnlock. The clipboard formats and data live in this
 * process. */

static struct { void *memory, *copy; size_t size; } locks[16];

intptr_t GlobalLock(void *memory)
{
    size_t size = memory ? malloc_usable_size(memory) : 0;
    void *copy;
    int i;
    if ((uintptr_t)memory < 0x80000000u) return (intptr_t)memory;
    for (i = 0; i < 16 && locks[i].memory; i++) ;
    if (i == 16) return 0;
#ifdef MAP_32BIT
    copy = mmap(NULL, size, PROT_READ | PROT_WRITE, MAP_PRIVATE | MAP_ANONYMOUS | MAP_32BIT, -1, 0);
#else
    copy = mmap((void *)0x10000000, size, PROT_READ | PROT_WRITE, MAP_PRIVATE | MAP_ANONYMOUS, -1, 0);
#endif
    if (copy == MAP_FAILED) return 0;
    if ((uintptr_t)copy >= 0x80000000u) {
        munmap(copy, size);
        return 0;
    }
    memcpy(copy, memory, size);
    locks[i].memory = memory;
    locks[i].copy = copy;
    locks[i].size = size;
    return (intptr_t)copy;
}

int GlobalUnlock(void *memory)
{
    int i;
    for (i = 0; i < 16; i++)
        if (locks[i].memory == memory) {
            memcpy(memory, locks[i].copy, locks[i].size);
            munmap(locks[i].copy, locks[i].size);
            locks[i].memory = NULL;
        }
    return 0;
}

int GlobalSize(void *memory) { return memory ? (int)malloc_usable_size(memory) : 0; }

static char *formats[64];
static void *clipboard[64];

int RegisterClipboardFormatA(const char *name)
{
    int i;
    for (i = 0; i < 64 && formats[i]; i++)
        if (strcasecmp(formats[i], name) == 0) return 0xC000 + i;
    if (i == 64) return 0;
    formats[i] = strdup(name);
    return 0xC000 + i;
}

int RegisterClipboardFormat(const char *name) { return RegisterClipboardFormatA(name); }

int GetClipboardFormatNameA(int format, char *name, int size)
{
    int i = format - 0xC000;
    if (i < 0 || i >= 64 || !formats[i] || size <= 0) return 0;
    snprintf(name, size, "%s", formats[i]);
    return (int)strlen(name);
}

int OpenClipboard(intptr_t hwnd) { return 1; }
int CloseClipboard(void) { return 1; }

int SetClipboardData(int format, void *data)
{
    int i = format - 0xC000;
    if (i < 0 || i >= 64 || !formats[i]) return 0;
    clipboard[i] = data;
    return 1;
}

void *GetClipboardData(int format)
{
    int i = format - 0xC000;
    return i < 0 || i >= 64 ? NULL : clipboard[i];
}

/* ---- Shell: special folders, file names, opening, printing and deleting ------------------ */

/* Makes a folder and its parents. */
static void make_folder(const char *path)
{
    char copy[4096], *c;
    snprintf(copy, sizeof copy, "%s", path);
    for (c = copy + 1; *c; c++)
        if (*c == '/') {
            *c = 0;
            mkdir(copy, 0700);
            *c = '/';
        }
    mkdir(copy, 0700);
}

/* A folder under the home: the environment variable that names it, else its usual place. */
static void home_folder(char *path, size_t size, const char *variable, const char *usual, const char *sub)
{
    const char *home = getenv("HOME"), *set = variable ? getenv(variable) : NULL;
    if (set && *set) snprintf(path, size, "%s%s", set, sub);
    else snprintf(path, size, "%s/%s%s", home ? home : "", usual, sub);
}

/* The shell folders the program asks for (CSIDL ids), on the user's home and XDG folders. A
 * missing folder is made, as a new home may lack it. */
int SHGetFolderPathA(intptr_t hwnd, int csidl, intptr_t token, int flags, char *path)
{
    static const struct { int id; const char *variable, *usual, *sub; } folders[] = {
        { 0, "XDG_DESKTOP_DIR", "Desktop", "" },         { 16, "XDG_DESKTOP_DIR", "Desktop", "" },
        { 5, "XDG_DOCUMENTS_DIR", "Documents", "" },     { 40, NULL, "", "" },
        { 26, "XDG_CONFIG_HOME", ".config", "" },        { 28, "XDG_DATA_HOME", ".local/share", "" },
        { 8, "XDG_DATA_HOME", ".local/share", "/Recent" }, { 9, "XDG_DATA_HOME", ".local/share", "/SendTo" },
    };
    size_t i;
    for (i = 0; i < sizeof folders / sizeof *folders; i++)
        if (folders[i].id == (csidl & 0xFF)) {
            home_folder(path, 260, folders[i].variable, folders[i].usual, folders[i].sub);
            make_folder(path);
            return 0;
        }
    return (int)0x80070057;
}

/* The display name of a file is its name; there are no shell icons (hIcon stays 0). */
struct shfileinfo { int hIcon, iIcon, dwAttributes; char szDisplayName[260], szTypeName[80]; };

int SHGetFileInfo(const char *file, int attributes, struct shfileinfo *info, int size, int flags)
{
    char *path = unix_path(file), *name = strrchr(path, '/');
    int found = access(path, F_OK) == 0;
    info->hIcon = info->iIcon = 0;
    if (flags & 0x200) snprintf(info->szDisplayName, 260, "%s", name ? name + 1 : path);
    free(path);
    return found;
}

/* Opens a file, folder or address with the desktop's opener (xdg-open), prints with lp, runs
 * a program; returns above 32 once started, 2 for a missing file, 31 without the tool. */
int ShellExecute(intptr_t hwnd, const char *operation, const char *file, const char *parameters,
                 const char *directory, int show)
{
    const char *colon = file ? strchr(file, ':') : NULL, *script;
    int address = colon && colon - file > 1, status = 31;
    char *path, *dir = directory ? unix_path(directory) : strdup(""), *argv[7];
    struct stat info;
    pid_t child;
    if (!file) return 2;
    path = address ? strdup(file) : unix_path(file);
    if (!address && stat(path, &info) != 0) status = 2;
    else {
        if (operation && strcasecmp(operation, "print") == 0)
            script = "command -v lp >/dev/null || exit 31; cd \"$2\" 2>/dev/null; lp \"$0\" >/dev/null 2>&1 &";
        else if (!address && S_ISREG(info.st_mode) && access(path, X_OK) == 0)
            script = "cd \"$2\" 2>/dev/null; \"$0\" $1 </dev/null >/dev/null 2>&1 &";
        else
            script = "command -v xdg-open >/dev/null || exit 31; cd \"$2\" 2>/dev/null; xdg-open \"$0\" >/dev/null 2>&1 &";
        argv[0] = "sh"; argv[1] = "-c"; argv[2] = (char *)script; argv[3] = path;
        argv[4] = (char *)(parameters ? parameters : ""); argv[5] = dir; argv[6] = NULL;
        if (posix_spawn(&child, "/bin/sh", NULL, NULL, argv, environ) == 0 &&
            waitpid(child, &status, 0) == child)
            status = WIFEXITED(status) && WEXITSTATUS(status) == 0 ? 42 : 31;
    }
    free(path);
    free(dir);
    return status;
}

static int remove_entry(const char *path, const struct stat *info, int flag, struct FTW *walk)
{
    return remove(path);
}

/* Moves a file or folder into the desktop's trash (XDG), where it can be restored from. */
static int to_trash(const char *file)
{
    char *path = realpath(file, NULL), trash[2048], target[4096], info[4096], date[32];
    const char *name = path ? strrchr(path, '/') + 1 : NULL, *c;
    time_t now = time(NULL);
    FILE *f;
    int n, result = -1;
    if (!path) return -1;
    home_folder(trash, sizeof trash, "XDG_DATA_HOME", ".local/share", "/Trash");
    snprintf(target, sizeof target, "%s/files", trash);
    make_folder(target);
    snprintf(info, sizeof info, "%s/info", trash);
    make_folder(info);
    for (n = 1; n < 1000; n++) {
        snprintf(target, sizeof target, n == 1 ? "%s/files/%s" : "%s/files/%s.%d", trash, name, n);
        snprintf(info, sizeof info, n == 1 ? "%s/info/%s.trashinfo" : "%s/info/%s.%d.trashinfo", trash, name, n);
        if (access(target, F_OK) != 0 && access(info, F_OK) != 0) break;
    }
    strftime(date, sizeof date, "%Y-%m-%dT%H:%M:%S", localtime(&now));
    if ((f = fopen(info, "w"))) {
        fputs("[Trash Info]\nPath=", f);
        for (c = path; *c; c++)
            if (isalnum((unsigned char)*c) || strchr("/-_.~", *c)) fputc(*c, f);
            else fprintf(f, "%%%02X", (unsigned char)*c);
        fprintf(f, "\nDeletionDate=%s\n", date);
        fclose(f);
        result = rename(path, target);
        if (result != 0) remove(info);
    }
    free(path);
    return result;
}

/* Only deleting (FO_DELETE) is asked for: into the trash with FOF_ALLOWUNDO, else for good.
 * pFrom is a list of names, each ending in a null, the list in a second one. */
struct shfileop { intptr_t hwnd; int wFunc; const char *pFrom, *pTo; short fFlags; int fAnyOperationsAborted; int hNameMappings; const char *lpszProgressTitle; };

int SHFileOperation(struct shfileop *op)
{
    const char *file;
    int failed = 0;
    if (op->wFunc != 3) return 0x78;
    for (file = op->pFrom; file && *file; file += strlen(file) + 1) {
        char *path = unix_path(file);
        failed |= op->fFlags & 0x40 ? to_trash(path) : nftw(path, remove_entry, 16, FTW_DEPTH | FTW_PHYS);
        free(path);
    }
    return failed ? 0x78 : 0;
}

/* Adds a document to the shell's recent documents folder: a shell link (.lnk, the shell link
 * binary format) named after the file, pointing at the path as it was handed (the program reads
 * it back and compares it with its own). The path is a string as the others (SHARD_PATHA 2,
 * SHARD_PATHW 3: Mono hands VB's strings over as UTF-8 with either); a missing file adds nothing. */
void SHAddToRecentDocs(int flags, const char *data)
{
    static const unsigned char clsid[16] = { 1, 0x14, 2, 0, 0, 0, 0, 0, 0xC0, 0, 0, 0, 0, 0, 0, 0x46 };
    char *path, *target, folder[2048], link[4096], *name;
    unsigned char header[0x4C] = { 0x4C };
    int32_t field[12] = { 0 }, info = 0x1C + 17, length;
    struct stat status;
    FILE *f;
    if (!data || (flags != 2 && flags != 3)) return;
    path = unix_path(data);
    target = realpath(path, NULL);
    free(path);
    if (!target || stat(target, &status) != 0 || !(name = strrchr(target, '/')) || !name[1]) { free(target); return; }
    SHGetFolderPathA(0, 8, 0, 0, folder);
    snprintf(link, sizeof link, "%s/%s.lnk", folder, name + 1);
    length = strlen(data) + 1;
    /* Header: its size, the class id, HasLinkInfo, the file attributes and ShowCommand normal. */
    memcpy(header + 4, clsid, 16);
    header[0x14] = 2;
    header[0x18] = S_ISDIR(status.st_mode) ? 0x10 : 0x20;
    header[0x3C] = 1;
    /* LinkInfo: its size, header size, VolumeIDAndLocalBasePath, the offsets of the volume id,
     * the local base path and the (empty) common path suffix; a fixed drive without a label. */
    field[0] = info + length + 1;
    field[1] = 0x1C;
    field[2] = 1;
    field[3] = 0x1C;
    field[4] = info;
    field[6] = info + length;
    field[7] = 17;
    field[8] = 3;
    field[10] = 0x10;
    if ((f = fopen(link, "wb"))) {
        fwrite(header, 1, sizeof header, f);
        fwrite(field, 1, info, f);
        fwrite(data, 1, length, f);
        fwrite("\0\0\0\0\0", 1, 5, f);
        fclose(f);
    }
    free(target);
}

/* ---- COM and OLE: there is none here, so each call fails with E_NOTIMPL and no object (the
 * desktop folder is made below). The active-object table only hands out cookies, as no other
 * process can look the object up. */

int CoCreateInstance(void *clsid, void *outer, int context, void *iid, void **object) { *object = NULL; return E_NOTIMPL; }
int CreateFileMoniker(void *name, void **moniker) { *moniker = NULL; return E_NOTIMPL; }
int CreateItemMoniker(void *delimiter, void *item, void **moniker) { *moniker = NULL; return E_NOTIMPL; }
int GetClassFile(void *name, void *clsid) { return E_NOTIMPL; }
int GetRunningObjectTable(int reserved, void **table) { *table = NULL; return E_NOTIMPL; }
int StgCreateDocfile(void *name, int mode, int reserved, void **storage) { *storage = NULL; return E_NOTIMPL; }
int StgOpenStorage(void *name, void *priority, int mode, void *exclude, int reserved, void **storage) { *storage = NULL; return E_NOTIMPL; }

int RegisterActiveObject(void *object, void *clsid, int flags, int *cookie)
{
    static int next;
    *cookie = ++next;
    return 0;
}

int RevokeActiveObject(int cookie, void *reserved) { return 0; }

/* ---- Indexing Service: every existing folder counts as covered by the local catalog -------- */

int LocateCatalogs(const char *scope, int bookmark, char *machine, int *machine_size,
                   char *catalog, int *catalog_size)
{
    char *path = unix_path(scope);
    struct stat info;
    int found = stat(path, &info) == 0 && S_ISDIR(info.st_mode);
    free(path);
    if (!found) return 1;
    snprintf(machine, *machine_size, ".");
    snprintf(catalog, *catalog_size, "System");
    *machine_size = 2;
    *catalog_size = 7;
    return 0;
}

/* ---- INI profile strings ---------------------------------------------------------------- */

static char *unix_path(const char *path)
{
    char *p = strdup(path), *c;
    for (c = p; *c; c++)
        if (*c == '\\') *c = '/';
    return p;
}

static char *trim(char *s)
{
    char *e;
    while (isspace((unsigned char)*s)) s++;
    e = s + strlen(s);
    while (e > s && isspace((unsigned char)e[-1])) *--e = 0;
    return s;
}

/* Reads the whole file; NULL when it cannot be read. */
static char *read_all(const char *file)
{
    char *path = unix_path(file), *buf = NULL;
    FILE *f = fopen(path, "rb");
    long n;
    free(path);
    if (!f) return NULL;
    fseek(f, 0, SEEK_END);
    n = ftell(f);
    fseek(f, 0, SEEK_SET);
    buf = malloc(n + 1);
    buf[fread(buf, 1, n, f)] = 0;
    fclose(f);
    return buf;
}

/* Is this line the header of the named section? */
static int is_section(const char *line, const char *section)
{
    char name[1024];
    const char *s = line, *e;
    while (isspace((unsigned char)*s)) s++;
    if (*s != '[' || !(e = strchr(s, ']'))) return 0;
    snprintf(name, sizeof name, "%.*s", (int)(e - s - 1), s + 1);
    return strcasecmp(trim(name), section) == 0;
}

/* Does this line set the named key? Then *value points at its value. */
static int is_key(char *line, const char *key, char **value)
{
    char *eq = strchr(line, '='), save;
    int hit;
    if (!eq) return 0;
    save = *eq;
    *eq = 0;
    {
        char copy[1024];
        snprintf(copy, sizeof copy, "%s", line);
        hit = strcasecmp(trim(copy), key) == 0;
    }
    *eq = save;
    if (hit && value) *value = trim(eq + 1);
    return hit;
}

int GetPrivateProfileString(const char *section, const char *key, const char *def,
                            char *ret, int size, const char *file)
{
    char *text = read_all(file), *line, *next, *value = NULL;
    const char *result = def ? def : "";
    int in_section = 0, n;
    if (size <= 0) return 0;
    if (text && section && key) {
        for (line = text; line && !value; line = next) {
            next = strchr(line, '\n');
            if (next) *next++ = 0;
            line[strcspn(line, "\r")] = 0;
            if (strchr(trim(line), '[') == line && strchr(line, ']')) in_section = is_section(line, section);
            else if (in_section && is_key(line, key, &value)) result = value;
        }
    }
    n = (int)strlen(result);
    if (n > size - 1) n = size - 1;
    memcpy(ret, result, n);
    ret[n] = 0;
    free(text);
    return n;
}

/* Sets (value), deletes (value NULL) a key, or deletes a section (key NULL). */
int WritePrivateProfileString(const char *section, const char *key, const char *value, const char *file)
{
    char *text = read_all(file), *line, *next, *path;
    int in_section = 0, done = 0;
    size_t cap = (text ? 2 * strlen(text) : 0) + (section ? strlen(section) : 0) +
                 (key ? strlen(key) : 0) + (value ? strlen(value) : 0) + 16;
    char *out = calloc(1, cap);
    FILE *f;
    if (!section) { free(text); free(out); return 0; }
    for (line = text; line && *line; line = next) {
        int header;
        next = strchr(line, '\n');
        if (next) *next++ = 0;
        line[strcspn(line, "\r")] = 0;
        header = *trim(line) == '[' && strchr(line, ']') != NULL;
        if (header) {
            if (in_section && !done && key && value) {
                sprintf(out + strlen(out), "%s=%s\r\n", key, value);
                done = 1;
            }
            in_section = is_section(line, section);
            if (in_section && !key) continue;
        } else if (in_section) {
            if (!key) continue;
            if (is_key(line, key, NULL)) {
                if (value && !done) sprintf(out + strlen(out), "%s=%s\r\n", key, value);
                done = 1;
                continue;
            }
        }
        sprintf(out + strlen(out), "%s\r\n", line);
    }
    if (key && value && !done) {
        if (!in_section) sprintf(out + strlen(out), "[%s]\r\n", section);
        sprintf(out + strlen(out), "%s=%s\r\n", key, value);
    }
    path = unix_path(file);
    f = fopen(path, "wb");
    free(path);
    if (f) {
        fputs(out, f);
        fclose(f);
    }
    free(text);
    free(out);
    return f != NULL;
}

/* ---- reached from part 004 ---- */

#include <dlfcn.h>

/* There are no shell32.dll or explorer.exe icons here: every icon asked for is a blank 16x16
 * one, made through libgdiplus (already loaded by System.Drawing) so that Icon.FromHandle
 * accepts its handle. */
static intptr_t blank_icon(void)
{
    void *gdiplus = dlopen("libgdiplus.so.0", RTLD_LAZY);
    int (*from_scan0)(int, int, int, int, void *, void **);
    int (*to_hicon)(void *, intptr_t *);
    int (*dispose)(void *);
    void *bitmap = NULL;
    intptr_t icon = 0;
    if (!gdiplus) return 0;
    from_scan0 = (int (*)(int, int, int, int, void *, void **))dlsym(gdiplus, "GdipCreateBitmapFromScan0");
    to_hicon = (int (*)(void *, intptr_t *))dlsym(gdiplus, "GdipCreateHICONFromBitmap");
    dispose = (int (*)(void *))dlsym(gdiplus, "GdipDisposeImage");
    if (from_scan0 && to_hicon && from_scan0(16, 16, 0, 0x26200A /* 32 bits ARGB */, NULL, &bitmap) == 0) {
        to_hicon(bitmap, &icon);
        if (dispose) dispose(bitmap);
    }
    return icon;
}

/* Fills the large and the small handle asked for; returns 1 once an icon was made. */
int ExtractIconEx(const char *file, int index, intptr_t *large, intptr_t *small, int count)
{
    int made = 0;
    if (count <= 0) return 0;
    if (large && (*large = blank_icon())) made = 1;
    if (small && (*small = blank_icon())) made = 1;
    return made;
}

/* Cursor files are not shipped; the caller then keeps its own cursor. */
intptr_t LoadCursorFromFile(const char *file) { return 0; }

/* The shell's desktop folder is the managed Shell32.ShellFolder stand-in (Shell32.dll beside this
 * library), made through Mono's embedding calls; its IUnknown leads the caller back to it. */
int SHGetDesktopFolder(void **folder)
{
    static void *make;
    void *(*root_domain)(void) = (void *(*)(void))dlsym(RTLD_DEFAULT, "mono_get_root_domain");
    void *(*invoke)(void *, void *, void **, void **) = (void *(*)(void *, void *, void **, void **))dlsym(RTLD_DEFAULT, "mono_runtime_invoke");
    void *(*unbox)(void *) = (void *(*)(void *))dlsym(RTLD_DEFAULT, "mono_object_unbox");
    void *exception = NULL, *result;
    *folder = NULL;
    if (!make && root_domain) {
        void *(*open)(void *, const char *) = (void *(*)(void *, const char *))dlsym(RTLD_DEFAULT, "mono_domain_assembly_open");
        void *(*image)(void *) = (void *(*)(void *))dlsym(RTLD_DEFAULT, "mono_assembly_get_image");
        void *(*class_named)(void *, const char *, const char *) = (void *(*)(void *, const char *, const char *))dlsym(RTLD_DEFAULT, "mono_class_from_name");
        void *(*method_named)(void *, const char *, int) = (void *(*)(void *, const char *, int))dlsym(RTLD_DEFAULT, "mono_class_get_method_from_name");
        Dl_info self;
        char path[4096];
        char *slash;
        void *assembly, *shell_folder;
        dladdr((void *)SHGetDesktopFolder, &self);
        snprintf(path, sizeof path - 12, "%s", self.dli_fname);
        slash = strrchr(path, '/');
        strcpy(slash ? slash + 1 : path, "Shell32.dll");
        assembly = open(root_domain(), path);
        shell_folder = assembly ? class_named(image(assembly), "Shell32", "ShellFolder") : NULL;
        make = shell_folder ? method_named(shell_folder, "GetDesktopFolder", 0) : NULL;
    }
    if (!make) return E_NOTIMPL;
    result = invoke(make, NULL, NULL, &exception);
    if (exception || !result) return E_NOTIMPL;
    *folder = *(void **)unbox(result);
    return 0;
}
