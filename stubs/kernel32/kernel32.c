/*
 * Stand-in for the two ini-file calls of Windows' kernel32 that IniFile and PeachtreeIniInfo
 * import: Mono has no kernel32, but it loads this library when it is built as libkernel32.so
 * beside the program. It reads and writes real ini files: section and key names match in any
 * case, backslashes in the path are taken as separators, a missing file, section or key gives
 * the default, and a write creates the file, the section or the key.
 */
#include <ctype.h>
#include <stdio.h>
#include <stdlib.h>
#include <string.h>
#include <strings.h>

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
    while (e > s && isspace((unsigned char)e[-1])) *--e = '\0';
    return s;
}

/* Reads the whole file into lines; returns the count, or -1 when the file can't be read. */
static int read_lines(const char *path, char ***lines)
{
    FILE *f = fopen(path, "r");
    char buf[4096];
    int n = 0, cap = 16;
    if (!f) return -1;
    *lines = malloc(cap * sizeof(char *));
    while (fgets(buf, sizeof buf, f)) {
        buf[strcspn(buf, "\r\n")] = '\0';
        if (n == cap) *lines = realloc(*lines, (cap *= 2) * sizeof(char *));
        (*lines)[n++] = strdup(buf);
    }
    fclose(f);
    return n;
}

static void free_lines(char **lines, int n)
{
    while (n > 0) free(lines[--n]);
    free(lines);
}

/* The name of a "[section]" line, trimmed in place into tmp, or NULL for any other line. */
static char *section_name(const char *line, char *tmp, size_t size)
{
    char *s, *end;
    snprintf(tmp, size, "%s", line);
    s = trim(tmp);
    if (*s != '[' || !(end = strchr(s, ']'))) return NULL;
    *end = '\0';
    return trim(s + 1);
}

/* Splits a "key=value" line into tmp; returns the key and sets *value, or NULL for no key. */
static char *key_value(const char *line, char *tmp, size_t size, char **value)
{
    char *eq;
    snprintf(tmp, size, "%s", line);
    if (*trim(tmp) == ';' || !(eq = strchr(tmp, '='))) return NULL;
    *eq = '\0';
    *value = trim(eq + 1);
    return trim(tmp);
}

/* Finds the section's header line and the line after its last entry. */
static int find_section(char **lines, int n, const char *section, int *end)
{
    char tmp[4096], *name;
    int i, start = -1;
    for (i = 0; i < n; i++) {
        if (!(name = section_name(lines[i], tmp, sizeof tmp))) continue;
        if (start >= 0) break;
        if (strcasecmp(name, section) == 0) start = i;
    }
    *end = i;
    return start;
}

static int find_key(char **lines, int start, int end, const char *key, char **value, char *tmp, size_t size)
{
    int i;
    char *name;
    for (i = start + 1; i < end; i++)
        if ((name = key_value(lines[i], tmp, size, value)) && strcasecmp(name, key) == 0) return i;
    return -1;
}

int GetPrivateProfileString(const char *section, const char *key, const char *def,
                            char *ret, int size, const char *file)
{
    char **lines = NULL, tmp[4096], *value = NULL, *path;
    const char *found;
    int n, start, end, len;
    if (!ret || size <= 0) return 0;
    path = unix_path(file ? file : "");
    n = read_lines(path, &lines);
    free(path);
    found = def ? def : "";
    if (n >= 0 && section && key && (start = find_section(lines, n, section, &end)) >= 0 &&
        find_key(lines, start, end, key, &value, tmp, sizeof tmp) >= 0) {
        len = strlen(value);
        if (len >= 2 && (value[0] == '"' || value[0] == '\'') && value[len - 1] == value[0]) {
            value[len - 1] = '\0';
            value++;
        }
        found = value;
    }
    len = strlen(found);
    if (len > size - 1) len = size - 1;
    memcpy(ret, found, len);
    ret[len] = '\0';
    if (n >= 0) free_lines(lines, n);
    return len;
}

long WritePrivateProfileString(const char *section, const char *key, const char *val, const char *file)
{
    char **lines = NULL, tmp[4096], *value, *path, *entry = NULL;
    int n, i, start, end, at, skip_from = -1, skip_to = -1;
    FILE *f;
    if (!section || !file) return 0;
    path = unix_path(file);
    n = read_lines(path, &lines);
    if (n < 0) { n = 0; lines = NULL; }
    start = find_section(lines, n, section, &end);
    at = start < 0 ? -1 : (key ? find_key(lines, start, end, key, &value, tmp, sizeof tmp) : -1);
    if (key && val) {
        entry = malloc(strlen(key) + strlen(val) + 2);
        sprintf(entry, "%s=%s", key, val);
    }
    if (!key && start >= 0) { skip_from = start; skip_to = end; }     /* no key: drop the section */
    else if (key && !val && at >= 0) { skip_from = at; skip_to = at + 1; } /* no value: drop the key */
    if (!(f = fopen(path, "w"))) {
        free(path); free(entry);
        if (lines) free_lines(lines, n);
        return 0;
    }
    for (i = 0; i < n; i++) {
        if (i >= skip_from && i < skip_to) continue;
        if (entry && i == at) { fprintf(f, "%s\n", entry); continue; }
        fprintf(f, "%s\n", lines[i]);
        if (entry && at < 0 && start >= 0 && i == end - 1) fprintf(f, "%s\n", entry);
    }
    if (entry && start < 0) fprintf(f, "[%s]\n%s\n", section, entry);
    fclose(f);
    free(path); free(entry);
    if (lines) free_lines(lines, n);
    return 1;
}
