/* Stand-in for KERNEL32.DLL's INI file functions (GetPrivateProfileString,
   WritePrivateProfileString, GetPrivateProfileInt) for Mono on Linux. It works on real INI
   files: [section] headers and key=value lines, names compared without case. A backslash in
   the path is taken as a folder separator. */
#include <stdio.h>
#include <stdlib.h>
#include <string.h>
#include <strings.h>
#include <ctype.h>

#define MAX_LINES 4096
#define LINE_SIZE 1024

static void unix_path(const char *path, char *out, size_t size)
{
    size_t i;
    for (i = 0; path[i] && i < size - 1; i++)
        out[i] = path[i] == '\\' ? '/' : path[i];
    out[i] = '\0';
}

static char *trim(char *s)
{
    char *end;
    while (isspace((unsigned char)*s))
        s++;
    end = s + strlen(s);
    while (end > s && isspace((unsigned char)end[-1]))
        *--end = '\0';
    return s;
}

/* Reads the file into lines; returns the count, 0 for a missing or empty file. */
static int read_lines(const char *path, char lines[][LINE_SIZE])
{
    char name[LINE_SIZE];
    FILE *f;
    int n = 0;
    unix_path(path, name, sizeof name);
    f = fopen(name, "r");
    if (!f)
        return 0;
    while (n < MAX_LINES && fgets(lines[n], LINE_SIZE, f)) {
        lines[n][strcspn(lines[n], "\r\n")] = '\0';
        n++;
    }
    fclose(f);
    return n;
}

/* Whether the line is the header of the section; sets *header when it is any header. */
static int is_section(const char *line, const char *section, int *header)
{
    char copy[LINE_SIZE], *s, *close;
    strcpy(copy, line);
    s = trim(copy);
    close = strchr(s, ']');
    *header = s[0] == '[' && close != NULL;
    if (!*header)
        return 0;
    *close = '\0';
    return strcasecmp(trim(s + 1), section) == 0;
}

/* Whether the line sets the key; *value then points at its value inside the line. */
static int is_key(char *line, const char *key, char **value)
{
    char copy[LINE_SIZE], *eq = strchr(line, '=');
    if (!eq)
        return 0;
    memcpy(copy, line, eq - line);
    copy[eq - line] = '\0';
    if (strcasecmp(trim(copy), key) != 0)
        return 0;
    *value = trim(eq + 1);
    return 1;
}

static int find_value(const char *section, const char *key, const char *path, char *out, int size)
{
    static char lines[MAX_LINES][LINE_SIZE];
    int n = read_lines(path, lines), i, in = 0, header;
    char *value;
    for (i = 0; i < n; i++) {
        int match = is_section(lines[i], section, &header);
        if (header)
            in = match;
        else if (in && is_key(lines[i], key, &value)) {
            snprintf(out, size, "%s", value);
            return 1;
        }
    }
    return 0;
}

int GetPrivateProfileString(const char *section, const char *key, const char *def,
                            char *buffer, int size, const char *path)
{
    if (size <= 0)
        return 0;
    if (!find_value(section, key, path, buffer, size))
        snprintf(buffer, size, "%s", def ? def : "");
    return (int)strlen(buffer);
}

int GetPrivateProfileInt(const char *section, const char *key, int def, const char *path)
{
    char value[LINE_SIZE];
    return find_value(section, key, path, value, sizeof value) ? atoi(value) : def;
}

/* Sets the key in the section, adding the key or the section when missing and keeping every
   other line; creates the file on first write. Returns 1 on success, 0 on failure. */
int WritePrivateProfileString(const char *section, const char *key, const char *value,
                              const char *path)
{
    static char lines[MAX_LINES][LINE_SIZE];
    char name[LINE_SIZE], *old;
    int n = read_lines(path, lines), i, in = 0, header, found = -1, last = -1;
    FILE *f;
    for (i = 0; i < n && found < 0; i++) {
        int match = is_section(lines[i], section, &header);
        if (header)
            in = match;
        if (in)
            last = i;
        if (in && !header && is_key(lines[i], key, &old))
            found = i;
    }
    if (found < 0 && n + 2 > MAX_LINES)
        return 0;
    if (found < 0 && last < 0) {
        snprintf(lines[n++], LINE_SIZE, "[%s]", section);
        last = n - 1;
    }
    if (found < 0) {
        memmove(lines[last + 2], lines[last + 1], (size_t)(n - last - 1) * LINE_SIZE);
        found = last + 1;
        n++;
    }
    snprintf(lines[found], LINE_SIZE, "%s=%s", key, value);
    unix_path(path, name, sizeof name);
    f = fopen(name, "w");
    if (!f)
        return 0;
    for (i = 0; i < n; i++)
        fprintf(f, "%s\r\n", lines[i]);
    return fclose(f) == 0;
}
