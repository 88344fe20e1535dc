/* Stand-in for the Windows DLL functions that the two programs call (kernel32's INI functions,
 * user32's GetSystemMetrics, FindWindow and DestroyIcon, shell32's SHGetFileInfo and
 * FindExecutable), for Mono on Linux. Mono's dllmap (stubs/App.config) sends kernel32.dll,
 * user32.dll and shell32.dll here; strings arrive as UTF-8 char*, so the A names are exported. */
#include <ctype.h>
#include <dlfcn.h>
#include <stdio.h>
#include <stdlib.h>
#include <string.h>
#include <strings.h>
#include <unistd.h>
#include <X11/Xlib.h>

/* ---- kernel32: INI files ---- */

typedef struct { char **line; int count; } Lines;

static char *unix_path(const char *path)
{
    char *p = strdup(path), *c;
    for (c = p; *c; c++)
        if (*c == '\\') *c = '/';
    return p;
}

static void load(const char *file, Lines *ls)
{
    char *path = unix_path(file), buf[4096];
    FILE *f = fopen(path, "r");
    ls->line = NULL;
    ls->count = 0;
    free(path);
    if (!f) return;
    while (fgets(buf, sizeof buf, f)) {
        buf[strcspn(buf, "\r\n")] = 0;
        ls->line = realloc(ls->line, sizeof(char *) * (ls->count + 1));
        ls->line[ls->count++] = strdup(buf);
    }
    fclose(f);
}

static int save(const char *file, Lines *ls)
{
    char *path = unix_path(file);
    FILE *f = fopen(path, "w");
    int i;
    free(path);
    if (!f) return 0;
    for (i = 0; i < ls->count; i++)
        fprintf(f, "%s\r\n", ls->line[i]);
    return fclose(f) == 0;
}

static void unload(Lines *ls)
{
    int i;
    for (i = 0; i < ls->count; i++) free(ls->line[i]);
    free(ls->line);
}

/* Copies s without its leading and trailing white space into out (at most n bytes). */
static void trim(const char *s, size_t len, char *out, size_t n)
{
    while (len && isspace((unsigned char)*s)) { s++; len--; }
    while (len && isspace((unsigned char)s[len - 1])) len--;
    if (len >= n) len = n - 1;
    memcpy(out, s, len);
    out[len] = 0;
}

/* The line of [section], or -1. */
static int find_section(Lines *ls, const char *section)
{
    char name[1024];
    int i;
    for (i = 0; i < ls->count; i++) {
        const char *s = ls->line[i], *end;
        while (isspace((unsigned char)*s)) s++;
        if (*s != '[' || !(end = strchr(s, ']'))) continue;
        trim(s + 1, end - s - 1, name, sizeof name);
        if (strcasecmp(name, section) == 0) return i;
    }
    return -1;
}

/* The line after the last one of the section that starts at line sec. */
static int section_end(Lines *ls, int sec)
{
    int i, last = sec;
    for (i = sec + 1; i < ls->count; i++) {
        const char *s = ls->line[i];
        while (isspace((unsigned char)*s)) s++;
        if (*s == '[') break;
        if (*s) last = i;
    }
    return last + 1;
}

/* The line of key in the section that starts at line sec, or -1; its value goes into value. */
static int find_key(Lines *ls, int sec, const char *key, char *value, size_t n)
{
    char name[1024];
    int i, end = section_end(ls, sec);
    for (i = sec + 1; i < end; i++) {
        const char *s = ls->line[i], *eq = strchr(s, '=');
        if (!eq) continue;
        trim(s, eq - s, name, sizeof name);
        if (strcasecmp(name, key) == 0) {
            if (value) trim(eq + 1, strlen(eq + 1), value, n);
            return i;
        }
    }
    return -1;
}

int GetPrivateProfileStringA(const char *section, const char *key, const char *deflt,
                             char *ret, int size, const char *file)
{
    char value[4096];
    Lines ls;
    int sec, len;
    if (!ret || size <= 0) return 0;
    trim(deflt ? deflt : "", deflt ? strlen(deflt) : 0, value, sizeof value);
    if (section && key) {
        load(file, &ls);
        sec = find_section(&ls, section);
        if (sec >= 0) find_key(&ls, sec, key, value, sizeof value);
        unload(&ls);
    }
    len = strlen(value);
    if (len > size - 1) len = size - 1;
    memcpy(ret, value, len);
    ret[len] = 0;
    return len;
}

int GetPrivateProfileIntA(const char *section, const char *key, int deflt, const char *file)
{
    char value[64];
    char *end;
    long n;
    if (GetPrivateProfileStringA(section, key, "", value, sizeof value, file) == 0) return deflt;
    n = strtol(value, &end, 10);
    return end == value ? 0 : (int)n;
}

int WritePrivateProfileStringA(const char *section, const char *key, const char *value, const char *file)
{
    Lines ls;
    char *line;
    int sec, at, ok;
    /* All NULL asks Windows to flush its cache: the file is always written at once here. */
    if (!section) return 1;
    load(file, &ls);
    sec = find_section(&ls, section);
    if (!key) {
        if (sec >= 0) {
            int end = section_end(&ls, sec), i;
            for (i = sec; i < end; i++) free(ls.line[i]);
            memmove(ls.line + sec, ls.line + end, sizeof(char *) * (ls.count - end));
            ls.count -= end - sec;
        }
    } else if (!value) {
        at = sec >= 0 ? find_key(&ls, sec, key, NULL, 0) : -1;
        if (at >= 0) {
            free(ls.line[at]);
            memmove(ls.line + at, ls.line + at + 1, sizeof(char *) * (ls.count - at - 1));
            ls.count--;
        }
    } else {
        line = malloc(strlen(key) + strlen(value) + 2);
        sprintf(line, "%s=%s", key, value);
        if (sec < 0) {
            ls.line = realloc(ls.line, sizeof(char *) * (ls.count + 2));
            ls.line[ls.count] = malloc(strlen(section) + 3);
            sprintf(ls.line[ls.count++], "[%s]", section);
            ls.line[ls.count++] = line;
        } else if ((at = find_key(&ls, sec, key, NULL, 0)) >= 0) {
            free(ls.line[at]);
            ls.line[at] = line;
        } else {
            at = section_end(&ls, sec);
            ls.line = realloc(ls.line, sizeof(char *) * (ls.count + 1));
            memmove(ls.line + at + 1, ls.line + at, sizeof(char *) * (ls.count - at));
            ls.line[at] = line;
            ls.count++;
        }
    }
    ok = save(file, &ls);
    unload(&ls);
    return ok;
}

/* ---- user32 ---- */

int GetSystemMetrics(int index)
{
    switch (index) {
    case 4:  return 19;  /* SM_CYCAPTION */
    case 15: return 19;  /* SM_CYMENU */
    case 33: return 4;   /* SM_CYFRAME */
    default: return 0;
    }
}

static Window find_title(Display *d, Window w, const char *title)
{
    Window root, parent, *kids = NULL, found = 0;
    unsigned int n, i;
    char *name = NULL;
    if (XFetchName(d, w, &name) && name) {
        if (strcmp(name, title) == 0) found = w;
        XFree(name);
    }
    if (!found && XQueryTree(d, w, &root, &parent, &kids, &n)) {
        for (i = 0; i < n && !found; i++) found = find_title(d, kids[i], title);
        if (kids) XFree(kids);
    }
    return found;
}

/* The X window whose title is windowName, or 0; the class name is not looked at. */
void *FindWindowA(const char *className, const char *windowName)
{
    Display *d;
    Window w = 0;
    (void)className;
    if (!windowName || !(d = XOpenDisplay(NULL))) return NULL;
    w = find_title(d, DefaultRootWindow(d), windowName);
    XCloseDisplay(d);
    return (void *)(size_t)w;
}

/* ---- shell32 ---- */

typedef struct {
    void *hIcon;
    int iIcon;
    unsigned int dwAttributes;
    char szDisplayName[260];
    char szTypeName[80];
} SHFILEINFOA;

#define SHGFI_ICON 0x100
#define SHGFI_DISPLAYNAME 0x200
#define SHGFI_TYPENAME 0x400

/* A blank 16x16 bitmap from libgdiplus, the handle that Mono's Icon.FromHandle takes. */
static void *blank_icon(void)
{
    typedef int (*create_fn)(int, int, int, int, void *, void **);
    static create_fn create;
    void *bitmap = NULL;
    if (!create) {
        void *lib = dlopen("libgdiplus.so.0", RTLD_LAZY);
        if (!lib) lib = dlopen("libgdiplus.so", RTLD_LAZY);
        if (lib) create = (create_fn)dlsym(lib, "GdipCreateBitmapFromScan0");
    }
    if (create) create(16, 16, 0, 0x26200A /* PixelFormat32bppARGB */, NULL, &bitmap);
    return bitmap;
}

size_t SHGetFileInfoA(const char *path, unsigned int attributes, SHFILEINFOA *info,
                      unsigned int size, unsigned int flags)
{
    const char *name, *ext;
    char *p;
    (void)attributes;
    if (!path || !info || size < sizeof(SHFILEINFOA)) return 0;
    name = strrchr(path, '/');
    if (!name || strrchr(name, '\\')) name = strrchr(path, '\\');
    name = name ? name + 1 : path;
    if (flags & SHGFI_DISPLAYNAME) snprintf(info->szDisplayName, sizeof info->szDisplayName, "%s", name);
    if (flags & SHGFI_TYPENAME) {
        ext = strrchr(name, '.');
        if (ext && ext[1]) {
            snprintf(info->szTypeName, sizeof info->szTypeName, "%s File", ext + 1);
            for (p = info->szTypeName; *p != ' '; p++) *p = toupper((unsigned char)*p);
        } else {
            snprintf(info->szTypeName, sizeof info->szTypeName, "File");
        }
    }
    if (flags & SHGFI_ICON) info->hIcon = blank_icon();
    return 1;
}

/* user32's DestroyIcon: frees a bitmap that SHGetFileInfoA made. */
int DestroyIcon(void *icon)
{
    typedef int (*dispose_fn)(void *);
    void *lib = dlopen("libgdiplus.so.0", RTLD_LAZY);
    dispose_fn dispose = lib ? (dispose_fn)dlsym(lib, "GdipDisposeImage") : NULL;
    int ok = icon && dispose && dispose(icon) == 0;
    if (lib) dlclose(lib);
    return ok;
}

/* The program that opens web pages here: xdg-open from the PATH. */
size_t FindExecutableA(const char *file, const char *directory, char *result)
{
    char *path = getenv("PATH"), *copy, *dir, *save = NULL, candidate[4096];
    size_t found = 31; /* SE_ERR_NOASSOC */
    (void)file;
    (void)directory;
    if (!result) return 2;
    result[0] = 0;
    if (!path) return found;
    copy = strdup(path);
    for (dir = strtok_r(copy, ":", &save); dir; dir = strtok_r(NULL, ":", &save)) {
        snprintf(candidate, sizeof candidate, "%s/xdg-open", dir);
        if (access(candidate, X_OK) == 0) {
            snprintf(result, 260, "%s", candidate);
            found = 42;
            break;
        }
    }
    free(copy);
    return found;
}
