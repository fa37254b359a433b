/*
 * Stand-in for the Win32 members that the programs call from KERNEL32.dll and user32.dll
 * (GetPrivateProfileString, WritePrivateProfileString, GetVersionEx, FindWindow, PostMessage).
 * Mono maps those libraries here with a dllmap (see README). Strings arrive as Mono marshals
 * ANSI strings on Linux (UTF-8) and are kept as bytes. Paths are translated as MONO_IOMAP does:
 * backslashes become slashes, "\\server\share" becomes "/server/share", and each part of the
 * path is matched without regard to case when it does not exist as written.
 */
#include <ctype.h>
#include <dirent.h>
#include <stdio.h>
#include <stdlib.h>
#include <string.h>
#include <strings.h>
#include <sys/stat.h>

typedef struct { char *name; char **keys; char **values; int count; } Section;
typedef struct { Section *sections; int count; } Ini;

static int exists(const char *path) { struct stat st; return stat(path, &st) == 0; }

/* Windows path to a path of this machine, each missing part looked up without regard to case. */
static void map_path(const char *win, char *out, size_t size) {
    char tmp[4096];
    size_t n = 0;
    for (const char *p = win; *p && n + 1 < sizeof tmp; p++) {
        char c = (*p == '\\') ? '/' : *p;
        if (c == '/' && n > 0 && tmp[n - 1] == '/') continue;
        tmp[n++] = c;
    }
    tmp[n] = 0;
    out[0] = 0;
    if (tmp[0] != '/') snprintf(out, size, ".");
    char *save = NULL;
    for (char *part = strtok_r(tmp, "/", &save); part; part = strtok_r(NULL, "/", &save)) {
        size_t len = strlen(out);
        snprintf(out + len, size - len, "/%s", part);
        if (exists(out)) continue;
        out[len] = 0;
        DIR *dir = opendir(len ? out : "/");
        struct dirent *ent;
        const char *found = part;
        while (dir && (ent = readdir(dir)) != NULL) {
            if (strcasecmp(ent->d_name, part) == 0) { found = ent->d_name; break; }
        }
        snprintf(out + len, size - len, "/%s", found);
        if (dir) closedir(dir);
    }
}

static char *trim(char *s) {
    while (isspace((unsigned char)*s)) s++;
    char *e = s + strlen(s);
    while (e > s && isspace((unsigned char)e[-1])) *--e = 0;
    return s;
}

static Section *find_section(Ini *ini, const char *name) {
    for (int i = 0; i < ini->count; i++)
        if (strcasecmp(ini->sections[i].name, name) == 0) return &ini->sections[i];
    return NULL;
}

static int find_key(Section *sec, const char *key) {
    for (int i = 0; i < sec->count; i++)
        if (strcasecmp(sec->keys[i], key) == 0) return i;
    return -1;
}

static Section *add_section(Ini *ini, const char *name) {
    ini->sections = realloc(ini->sections, sizeof(Section) * (ini->count + 1));
    Section *sec = &ini->sections[ini->count++];
    sec->name = strdup(name); sec->keys = NULL; sec->values = NULL; sec->count = 0;
    return sec;
}

static void set_key(Section *sec, const char *key, const char *value) {
    int i = find_key(sec, key);
    if (i < 0) {
        sec->keys = realloc(sec->keys, sizeof(char *) * (sec->count + 1));
        sec->values = realloc(sec->values, sizeof(char *) * (sec->count + 1));
        i = sec->count++;
        sec->keys[i] = strdup(key);
    } else {
        free(sec->values[i]);
    }
    sec->values[i] = strdup(value);
}

static void free_ini(Ini *ini) {
    for (int i = 0; i < ini->count; i++) {
        for (int k = 0; k < ini->sections[i].count; k++) {
            free(ini->sections[i].keys[k]); free(ini->sections[i].values[k]);
        }
        free(ini->sections[i].keys); free(ini->sections[i].values); free(ini->sections[i].name);
    }
    free(ini->sections);
}

/* Reads the file; a missing file is an empty INI. Lines before the first section are dropped. */
static void load_ini(const char *path, Ini *ini) {
    ini->sections = NULL; ini->count = 0;
    FILE *f = fopen(path, "rb");
    if (!f) return;
    char line[8192];
    Section *sec = NULL;
    while (fgets(line, sizeof line, f)) {
        char *s = trim(line);
        if (*s == ';' || *s == 0) continue;
        if (*s == '[') {
            char *end = strchr(s, ']');
            if (end) *end = 0;
            sec = find_section(ini, s + 1);
            if (!sec) sec = add_section(ini, s + 1);
            continue;
        }
        char *eq = strchr(s, '=');
        if (!sec || !eq) continue;
        *eq = 0;
        set_key(sec, trim(s), trim(eq + 1));
    }
    fclose(f);
}

static int save_ini(const char *path, Ini *ini) {
    FILE *f = fopen(path, "wb");
    if (!f) return 0;
    for (int i = 0; i < ini->count; i++) {
        fprintf(f, "[%s]\r\n", ini->sections[i].name);
        for (int k = 0; k < ini->sections[i].count; k++)
            fprintf(f, "%s=%s\r\n", ini->sections[i].keys[k], ini->sections[i].values[k]);
    }
    return fclose(f) == 0;
}

/* Copies at most size-1 bytes, never cutting a UTF-8 character, and returns the count. */
static unsigned copy_out(char *buf, unsigned size, const char *value) {
    if (!buf || size == 0) return 0;
    size_t n = strlen(value);
    if (n > size - 1) {
        n = size - 1;
        while (n > 0 && ((unsigned char)value[n] & 0xC0) == 0x80) n--;
    }
    memcpy(buf, value, n);
    buf[n] = 0;
    return (unsigned)n;
}

unsigned GetPrivateProfileString(const char *section, const char *key, const char *def,
                                 char *buf, unsigned size, const char *file) {
    char path[4096];
    Ini ini;
    map_path(file ? file : "", path, sizeof path);
    load_ini(path, &ini);
    const char *value = def ? def : "";
    Section *sec = section ? find_section(&ini, section) : NULL;
    int i = (sec && key) ? find_key(sec, key) : -1;
    if (i >= 0) value = sec->values[i];
    char *copy = strdup(value);
    free_ini(&ini);
    /* Windows strips one pair of matching quotes around a value. */
    size_t len = strlen(copy);
    char *v = copy;
    if (len >= 2 && (copy[0] == '"' || copy[0] == '\'') && copy[len - 1] == copy[0]) {
        copy[len - 1] = 0; v = copy + 1;
    }
    unsigned n = copy_out(buf, size, v);
    free(copy);
    return n;
}

int WritePrivateProfileString(const char *section, const char *key, const char *value,
                              const char *file) {
    if (!section && !key && !value) return 1; /* flush: every write is already on disk */
    if (!section || !file) return 0;
    char path[4096];
    Ini ini;
    map_path(file, path, sizeof path);
    load_ini(path, &ini);
    Section *sec = find_section(&ini, section);
    if (!key) {
        if (sec) {
            Section copy = *sec;
            int at = (int)(sec - ini.sections);
            memmove(sec, sec + 1, sizeof(Section) * (ini.count - at - 1));
            ini.count--;
            for (int k = 0; k < copy.count; k++) { free(copy.keys[k]); free(copy.values[k]); }
            free(copy.keys); free(copy.values); free(copy.name);
        }
    } else if (!value) {
        int i = sec ? find_key(sec, key) : -1;
        if (i >= 0) {
            free(sec->keys[i]); free(sec->values[i]);
            memmove(&sec->keys[i], &sec->keys[i + 1], sizeof(char *) * (sec->count - i - 1));
            memmove(&sec->values[i], &sec->values[i + 1], sizeof(char *) * (sec->count - i - 1));
            sec->count--;
        }
    } else {
        if (!sec) sec = add_section(&ini, section);
        set_key(sec, key, value);
    }
    int ok = save_ini(path, &ini);
    free_ini(&ini);
    return ok;
}

/* The ANSI OSVERSIONINFOEX: 156 bytes. This machine reports itself as an NT workstation. */
typedef struct {
    unsigned dwOSVersionInfoSize, dwMajorVersion, dwMinorVersion, dwBuildNumber, dwPlatformId;
    char szCSDVersion[128];
    unsigned short wServicePackMajor, wServicePackMinor, wSuiteMask;
    unsigned char wProductType, wReserved;
} OSVERSIONINFOEXA;

int GetVersionEx(OSVERSIONINFOEXA *info) {
    if (!info || (info->dwOSVersionInfoSize != sizeof(OSVERSIONINFOEXA) &&
                  info->dwOSVersionInfoSize != 148)) return 0;
    unsigned size = info->dwOSVersionInfoSize;
    memset(info, 0, size);
    info->dwOSVersionInfoSize = size;
    info->dwPlatformId = 2;
    if (size == sizeof(OSVERSIONINFOEXA)) info->wProductType = 1;
    return 1;
}

/* There are no Explorer windows here: no window is found, and no message can be posted. */
void *FindWindow(const char *cls, const char *title) { (void)cls; (void)title; return NULL; }

int PostMessage(void *wnd, unsigned msg, void *wparam, void *lparam) {
    (void)wnd; (void)msg; (void)wparam; (void)lparam;
    return 0;
}
