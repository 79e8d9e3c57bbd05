/* Stand-in for Kernel32's GetPrivateProfileString and WritePrivateProfileString (Windows-only),
 * built as libKernel32.so so that Mono answers the mod's `Declare ... Lib "Kernel32"`.
 * Sections and keys match without regard to case; values are trimmed; a missing key gives the
 * default; a value is cut to fit the buffer; a write creates the file, section and key, or
 * replaces the value. Backslashes in the path are read as slashes. */
#include <ctype.h>
#include <stdio.h>
#include <stdlib.h>
#include <string.h>
#include <strings.h>

#define MAX_LINES 4096
#define LINE_LEN 4096

static void unix_path(const char *in, char *out, size_t n) {
    size_t i;
    for (i = 0; in[i] && i + 1 < n; i++) out[i] = in[i] == '\\' ? '/' : in[i];
    out[i] = 0;
}

static char *trim(char *s) {
    char *e;
    while (isspace((unsigned char)*s)) s++;
    e = s + strlen(s);
    while (e > s && isspace((unsigned char)e[-1])) *--e = 0;
    return s;
}

/* Reads the file into lines (without line ends); returns the count, or -1 when it can't be read. */
static int read_lines(const char *path, char lines[][LINE_LEN]) {
    FILE *f = fopen(path, "r");
    int n = 0;
    if (!f) return -1;
    while (n < MAX_LINES && fgets(lines[n], LINE_LEN, f)) {
        lines[n][strcspn(lines[n], "\r\n")] = 0;
        n++;
    }
    fclose(f);
    return n;
}

/* The section a line opens (trimmed, in buf), or NULL when the line is no section header. */
static char *section_of(const char *line, char *buf) {
    char *s, *end;
    strncpy(buf, line, LINE_LEN - 1);
    buf[LINE_LEN - 1] = 0;
    s = trim(buf);
    if (*s != '[' || !(end = strchr(s, ']'))) return NULL;
    *end = 0;
    return trim(s + 1);
}

/* Whether the line holds the key; *value then points at its trimmed value inside buf. */
static int key_of(const char *line, const char *key, char *buf, char **value) {
    char *eq;
    strncpy(buf, line, LINE_LEN - 1);
    buf[LINE_LEN - 1] = 0;
    if (!(eq = strchr(buf, '='))) return 0;
    *eq = 0;
    if (strcasecmp(trim(buf), key) != 0) return 0;
    *value = trim(eq + 1);
    return 1;
}

int GetPrivateProfileString(const char *section, const char *key, const char *def, char *ret,
                            int size, const char *file) {
    char (*lines)[LINE_LEN], path[LINE_LEN], buf[LINE_LEN], tmp[LINE_LEN], *sec, *value = NULL;
    int n, i, in = 0, len;
    if (size <= 0) return 0;
    lines = malloc(sizeof(char[MAX_LINES][LINE_LEN])); /* per call: the mod calls from several threads */
    unix_path(file, path, sizeof path);
    n = read_lines(path, lines);
    for (i = 0; i < n && !value; i++) {
        if ((sec = section_of(lines[i], tmp))) in = strcasecmp(sec, section) == 0;
        else if (in) key_of(lines[i], key, buf, &value);
    }
    if (!value) {
        strncpy(buf, def ? def : "", LINE_LEN - 1);
        buf[LINE_LEN - 1] = 0;
        value = trim(buf);
    } else {
        len = strlen(value);
        if (len >= 2 && (value[0] == '"' || value[0] == '\'') && value[len - 1] == value[0]) {
            value[len - 1] = 0;
            value++;
        }
    }
    len = strlen(value);
    if (len > size - 1) len = size - 1;
    memcpy(ret, value, len);
    ret[len] = 0;
    free(lines);
    return len;
}

int WritePrivateProfileString(const char *section, const char *key, const char *value,
                              const char *file) {
    char (*lines)[LINE_LEN] = malloc(sizeof(char[MAX_LINES][LINE_LEN])), path[LINE_LEN], buf[LINE_LEN], tmp[LINE_LEN], *sec, *old;
    int n, i, in = 0, found_sec = -1, last = -1, hit = -1;
    FILE *f;
    unix_path(file, path, sizeof path);
    n = read_lines(path, lines);
    if (n < 0) n = 0;
    for (i = 0; i < n && hit < 0; i++) {
        if ((sec = section_of(lines[i], tmp))) {
            in = strcasecmp(sec, section) == 0;
            if (in && found_sec < 0) found_sec = last = i;
        } else if (in) {
            if (key_of(lines[i], key, buf, &old)) hit = i;
            else if (*trim(strcpy(buf, lines[i]))) last = i;
        }
    }
    if (!(f = fopen(path, "w"))) {
        free(lines);
        return 0;
    }
    for (i = 0; i < n; i++) {
        if (i == hit) fprintf(f, "%s=%s\r\n", key, value);
        else fprintf(f, "%s\r\n", lines[i]);
        if (hit < 0 && i == last) fprintf(f, "%s=%s\r\n", key, value);
    }
    if (found_sec < 0) fprintf(f, "[%s]\r\n%s=%s\r\n", section, key, value);
    fclose(f);
    free(lines);
    return 1;
}
