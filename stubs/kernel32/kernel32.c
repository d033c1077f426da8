/* Stand-in for the Windows kernel32.dll private-profile (INI file) functions that
 * 004 Misario.Utility's INIHelpers calls through Win32.Unmanaged:
 * GetPrivateProfileStringA and WritePrivateProfileStringA. Built as libkernel32.so, which
 * Mono loads for `Declare ... Lib "kernel32"`. Sections and keys match without regard to
 * case, values are trimmed and lose surrounding quotes, lines starting with ';' are
 * comments. A file name without a folder is looked up in %windir% when that is set, as
 * Windows does; backslashes in paths are read as slashes. */
#include <ctype.h>
#include <stdio.h>
#include <stdlib.h>
#include <string.h>
#include <strings.h>

#define MAXLINE 4096

static void resolve(const char *name, char *out, size_t n)
{
    const char *windir = getenv("windir") ? getenv("windir") : getenv("WINDIR");
    char *p;
    if (!strchr(name, '/') && !strchr(name, '\\') && windir && *windir)
        snprintf(out, n, "%s/%s", windir, name);
    else
        snprintf(out, n, "%s", name);
    for (p = out; *p; p++)
        if (*p == '\\') *p = '/';
}

static char *trim(char *s)
{
    char *e;
    while (isspace((unsigned char)*s)) s++;
    e = s + strlen(s);
    while (e > s && isspace((unsigned char)e[-1])) *--e = 0;
    return s;
}

/* If line is "[name]", returns name (trimmed, in place); else NULL. */
static char *section_of(char *line)
{
    char *s = trim(line), *e;
    if (*s != '[' || !(e = strchr(s, ']'))) return NULL;
    *e = 0;
    return trim(s + 1);
}

/* If line is "key=value", splits it; returns the trimmed key, *value the raw value. */
static char *key_of(char *line, char **value)
{
    char *s = trim(line), *eq;
    if (*s == ';' || *s == '#' || !(eq = strchr(s, '='))) return NULL;
    *eq = 0;
    *value = eq + 1;
    return trim(s);
}

unsigned int GetPrivateProfileStringA(const char *app, const char *key, const char *def,
                                      char *ret, unsigned int size, const char *file)
{
    char path[MAXLINE], line[MAXLINE], *name, *val, *k;
    const char *found = def ? def : "";
    char value[MAXLINE];
    int insec = 0;
    size_t len;
    FILE *f;

    if (!ret || size == 0) return 0;
    resolve(file ? file : "win.ini", path, sizeof path);
    if (app && key && (f = fopen(path, "r"))) {
        while (fgets(line, sizeof line, f)) {
            if ((name = section_of(line))) { insec = strcasecmp(name, app) == 0; continue; }
            if (insec && (k = key_of(line, &val)) && strcasecmp(k, key) == 0) {
                val = trim(val);
                len = strlen(val);
                if (len >= 2 && (val[0] == '"' || val[0] == '\'') && val[len - 1] == val[0]) {
                    val[len - 1] = 0;
                    val++;
                }
                snprintf(value, sizeof value, "%s", val);
                found = value;
                break;
            }
        }
        fclose(f);
    }
    len = strlen(found);
    if (len > size - 1) len = size - 1;
    memcpy(ret, found, len);
    ret[len] = 0;
    return (unsigned int)len;
}

int WritePrivateProfileStringA(const char *app, const char *key, const char *str, const char *file)
{
    char path[MAXLINE], tmp[MAXLINE + 8], line[MAXLINE], copy[MAXLINE], *name, *val, *k;
    int insec = 0, seen = 0, done = 0;
    FILE *in, *out;

    if (!app || !key || !str || !file) return 0;
    resolve(file, path, sizeof path);
    snprintf(tmp, sizeof tmp, "%s.tmp", path);
    if (!(out = fopen(tmp, "w"))) return 0;
    if ((in = fopen(path, "r"))) {
        while (fgets(line, sizeof line, in)) {
            strcpy(copy, line);
            if ((name = section_of(copy))) {
                if (insec && !done) { fprintf(out, "%s=%s\n", key, str); done = 1; }
                insec = strcasecmp(name, app) == 0;
                seen |= insec;
            } else if (insec && !done && (k = key_of(copy, &val)) && strcasecmp(k, key) == 0) {
                fprintf(out, "%s=%s\n", key, str);
                done = 1;
                continue;
            }
            fputs(line, out);
            if (line[0] && line[strlen(line) - 1] != '\n') fputc('\n', out);
        }
        fclose(in);
    }
    if (!done) {
        if (!seen) fprintf(out, "[%s]\n", app);
        fprintf(out, "%s=%s\n", key, str);
    }
    if (fclose(out) != 0 || rename(tmp, path) != 0) { remove(tmp); return 0; }
    return 1;
}
