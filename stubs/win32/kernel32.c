/* Stand-in for the kernel32.dll entry points that the parts bind with Declare/DllImport:
   the private-profile (INI file) functions over real files, Sleep and GetWindowsDirectory.
   Built by the build into libkernel32.so beside each program that needs it. */
#include <stdio.h>
#include <stdlib.h>
#include <string.h>
#include <strings.h>
#include <ctype.h>
#include <unistd.h>
#include <dirent.h>

#define MAXLINES 20000
typedef struct { int n; char *line[MAXLINES]; } ini_t;

static char *unixpath(const char *p) {
    char *s = strdup(p ? p : ""), *c;
    for (c = s; *c; c++) if (*c == '\\') *c = '/';
    /* Windows file names ignore case: an existing file whose name differs only in case is the one meant */
    if (access(s, F_OK) != 0 && (c = strrchr(s, '/')) != NULL) {
        DIR *d;
        struct dirent *e;
        *c = 0;
        if ((d = opendir(*s ? s : "/")) != NULL) {
            while ((e = readdir(d)) != NULL)
                if (!strcasecmp(e->d_name, c + 1)) { strcpy(c + 1, e->d_name); break; }
            closedir(d);
        }
        *c = '/';
    }
    return s;
}
static char *trim(char *s) {
    char *e;
    while (*s && isspace((unsigned char)*s)) s++;
    e = s + strlen(s);
    while (e > s && isspace((unsigned char)e[-1])) *--e = 0;
    return s;
}
static void load(ini_t *f, const char *file) {
    char buf[65536], *path = unixpath(file);
    FILE *fp = fopen(path, "r");
    f->n = 0;
    if (fp) {
        while (f->n < MAXLINES && fgets(buf, sizeof buf, fp)) {
            buf[strcspn(buf, "\r\n")] = 0;
            f->line[f->n++] = strdup(buf);
        }
        fclose(fp);
    }
    free(path);
}
static int save(ini_t *f, const char *file) {
    char *path = unixpath(file);
    FILE *fp = fopen(path, "w");
    int i;
    free(path);
    if (!fp) return 0;
    for (i = 0; i < f->n; i++) fprintf(fp, "%s\r\n", f->line[i]);
    fclose(fp);
    return 1;
}
static void release(ini_t *f) { int i; for (i = 0; i < f->n; i++) free(f->line[i]); f->n = 0; }
/* section name of a "[name]" line (copied to out), else 0 */
static int section_of(const char *l, char *out, size_t sz) {
    char tmp[4096], *t, *e;
    snprintf(tmp, sizeof tmp, "%s", l);
    t = trim(tmp);
    if (*t != '[' || !(e = strchr(t, ']'))) return 0;
    *e = 0;
    snprintf(out, sz, "%s", trim(t + 1));
    return 1;
}
/* index of the section's header line, or -1 */
static int find_section(ini_t *f, const char *sec) {
    char name[4096]; int i;
    for (i = 0; i < f->n; i++)
        if (section_of(f->line[i], name, sizeof name) && !strcasecmp(name, sec)) return i;
    return -1;
}
static int section_end(ini_t *f, int start) {
    char name[4096]; int i;
    for (i = start + 1; i < f->n; i++) if (section_of(f->line[i], name, sizeof name)) break;
    return i;
}
/* splits "key=value" into trimmed key and value; 0 for lines without '=' or comments */
static int key_of(const char *l, char *key, size_t ksz, char *val, size_t vsz) {
    char tmp[65536], *eq, *t;
    snprintf(tmp, sizeof tmp, "%s", l);
    t = trim(tmp);
    if (*t == ';' || !(eq = strchr(t, '='))) return 0;
    *eq = 0;
    snprintf(key, ksz, "%s", trim(t));
    if (val) snprintf(val, vsz, "%s", trim(eq + 1));
    return 1;
}
/* copies a list of strings, each ended by \0, the list by a second \0 */
static long put_list(char *out, int size, char **items, int n) {
    long pos = 0; int i;
    if (size < 2) return 0;
    for (i = 0; i < n; i++) {
        size_t len = strlen(items[i]);
        if (pos + (long)len + 2 > size) { len = size - pos - 2; if ((long)len < 0) break; }
        memcpy(out + pos, items[i], len);
        pos += len;
        out[pos++] = 0;
        if (pos >= size - 1) break;
    }
    out[pos] = 0;
    if (pos == 0) out[1] = 0;
    return pos;
}
static long copy_out(char *out, int size, const char *s) {
    size_t len = strlen(s);
    if (size <= 0) return 0;
    if ((long)len > size - 1) len = size - 1;
    memcpy(out, s, len);
    out[len] = 0;
    return len;
}

long GetPrivateProfileSectionNamesA(char *out, int size, const char *file) {
    ini_t f; char name[4096]; char *items[MAXLINES]; int i, n = 0; long r;
    load(&f, file);
    for (i = 0; i < f.n; i++) if (section_of(f.line[i], name, sizeof name)) items[n++] = strdup(name);
    r = put_list(out, size, items, n);
    for (i = 0; i < n; i++) free(items[i]);
    release(&f);
    return r;
}
long GetPrivateProfileSectionNames(char *out, int size, const char *file) { return GetPrivateProfileSectionNamesA(out, size, file); }

long GetPrivateProfileSectionA(const char *sec, char *out, int size, const char *file) {
    ini_t f; char *items[MAXLINES]; int i, s, e, n = 0; long r;
    load(&f, file);
    s = find_section(&f, sec ? sec : "");
    if (s >= 0) {
        e = section_end(&f, s);
        for (i = s + 1; i < e; i++) {
            char *t = trim(f.line[i]);
            if (*t && *t != ';') items[n++] = t;
        }
    }
    r = put_list(out, size, items, n);
    release(&f);
    return r;
}
long GetPrivateProfileSection(const char *sec, char *out, int size, const char *file) { return GetPrivateProfileSectionA(sec, out, size, file); }

long GetPrivateProfileStringA(const char *sec, const char *key, const char *def, char *out, int size, const char *file) {
    ini_t f; char k[4096]; static char v[65536]; char *items[MAXLINES]; int i, s, e, n = 0; long r;
    char defbuf[65536];
    snprintf(defbuf, sizeof defbuf, "%s", def ? def : "");
    if (!sec) return GetPrivateProfileSectionNamesA(out, size, file);
    load(&f, file);
    s = find_section(&f, sec);
    if (!key) {
        if (s >= 0) {
            e = section_end(&f, s);
            for (i = s + 1; i < e; i++)
                if (key_of(f.line[i], k, sizeof k, NULL, 0)) items[n++] = strdup(k);
        }
        r = put_list(out, size, items, n);
        for (i = 0; i < n; i++) free(items[i]);
        release(&f);
        return r;
    }
    if (s >= 0) {
        e = section_end(&f, s);
        for (i = s + 1; i < e; i++)
            if (key_of(f.line[i], k, sizeof k, v, sizeof v) && !strcasecmp(k, key)) {
                size_t len = strlen(v);
                if (len >= 2 && ((v[0] == '"' && v[len - 1] == '"') || (v[0] == '\'' && v[len - 1] == '\''))) {
                    v[len - 1] = 0;
                    memmove(v, v + 1, len - 1);
                }
                r = copy_out(out, size, v);
                release(&f);
                return r;
            }
    }
    release(&f);
    return copy_out(out, size, trim(defbuf));
}
long GetPrivateProfileString(const char *sec, const char *key, const char *def, char *out, int size, const char *file) { return GetPrivateProfileStringA(sec, key, def, out, size, file); }

long WritePrivateProfileStringA(const char *sec, const char *key, const char *val, const char *file) {
    ini_t f; char k[4096], line[65536]; int i, s, e;
    if (!sec) return 0;
    load(&f, file);
    s = find_section(&f, sec);
    if (!key) {                                   /* delete the whole section */
        if (s >= 0) {
            e = section_end(&f, s);
            for (i = s; i < e; i++) free(f.line[i]);
            memmove(&f.line[s], &f.line[e], (f.n - e) * sizeof(char *));
            f.n -= e - s;
        }
    } else {
        if (s < 0) {
            if (!val) { release(&f); return 1; }
            snprintf(line, sizeof line, "[%s]", sec);
            f.line[f.n++] = strdup(line);
            s = f.n - 1;
        }
        e = section_end(&f, s);
        for (i = s + 1; i < e; i++)
            if (key_of(f.line[i], k, sizeof k, NULL, 0) && !strcasecmp(k, key)) break;
        if (i < e) {
            free(f.line[i]);
            if (val) { snprintf(line, sizeof line, "%s=%s", key, val); f.line[i] = strdup(line); }
            else { memmove(&f.line[i], &f.line[i + 1], (f.n - i - 1) * sizeof(char *)); f.n--; }
        } else if (val && f.n < MAXLINES) {
            while (e > s + 1 && !*trim(f.line[e - 1])) e--;  /* before trailing blank lines */
            memmove(&f.line[e + 1], &f.line[e], (f.n - e) * sizeof(char *));
            snprintf(line, sizeof line, "%s=%s", key, val);
            f.line[e] = strdup(line);
            f.n++;
        }
    }
    i = save(&f, file);
    release(&f);
    return i;
}
long WritePrivateProfileString(const char *sec, const char *key, const char *val, const char *file) { return WritePrivateProfileStringA(sec, key, val, file); }

/* replaces the section's lines with "k=v\0k=v\0\0" */
long WritePrivateProfileSectionA(const char *sec, const char *data, const char *file) {
    ini_t f; char line[65536]; const char *p; int i, s, e, at;
    if (!sec) return 0;
    load(&f, file);
    s = find_section(&f, sec);
    if (s < 0) {
        snprintf(line, sizeof line, "[%s]", sec);
        f.line[f.n++] = strdup(line);
        s = f.n - 1;
    }
    e = section_end(&f, s);
    for (i = s + 1; i < e; i++) free(f.line[i]);
    memmove(&f.line[s + 1], &f.line[e], (f.n - e) * sizeof(char *));
    f.n -= e - s - 1;
    at = s + 1;
    for (p = data ? data : ""; *p && f.n < MAXLINES; p += strlen(p) + 1) {
        memmove(&f.line[at + 1], &f.line[at], (f.n - at) * sizeof(char *));
        f.line[at++] = strdup(p);
        f.n++;
    }
    i = save(&f, file);
    release(&f);
    return i;
}
long WritePrivateProfileSection(const char *sec, const char *data, const char *file) { return WritePrivateProfileSectionA(sec, data, file); }

void Sleep(int ms) { usleep((useconds_t)ms * 1000); }

long GetWindowsDirectoryA(char *out, int size) {
    const char *w = getenv("WINDIR");
    return copy_out(out, size, w ? w : "/tmp");
}
