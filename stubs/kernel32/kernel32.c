/* Stand-in for the two Windows INI functions of kernel32 that Config declares
 * (GetPrivateProfileStringA, WritePrivateProfileStringA), built as libkernel32.so so that Mono's
 * P/Invoke of "kernel32" finds it beside LinkToACT.dll. Not Windows: only what Config relies on.
 * Section and key names match without regard to case; a backslash in a path is a separator. */
#include <ctype.h>
#include <stdio.h>
#include <stdlib.h>
#include <string.h>
#include <strings.h>

#define LINE_MAX_LEN 4096

static char *unix_path(const char *path) {
    char *p = strdup(path), *c;
    for (c = p; *c; c++)
        if (*c == '\\') *c = '/';
    return p;
}

static char *trim(char *s) {
    char *end;
    while (isspace((unsigned char)*s)) s++;
    end = s + strlen(s);
    while (end > s && isspace((unsigned char)end[-1])) *--end = '\0';
    return s;
}

/* Returns 1 when the line is "[section]" for that section name. */
static int is_section(char *line, const char *section) {
    char buf[LINE_MAX_LEN], *s, *close;
    strncpy(buf, line, sizeof buf - 1);
    buf[sizeof buf - 1] = '\0';
    s = trim(buf);
    if (*s != '[' || !(close = strchr(s, ']'))) return 0;
    *close = '\0';
    return section ? strcasecmp(trim(s + 1), section) == 0 : 1;
}

/* Returns the value when the line is "key=value" for that key, else NULL. */
static char *key_value(char *line, const char *key) {
    char *eq = strchr(line, '=');
    if (!eq) return NULL;
    *eq = '\0';
    if (strcasecmp(trim(line), key) != 0) { *eq = '='; return NULL; }
    return trim(eq + 1);
}

/* Copies the value of key in section, or the default, into buffer (at most size - 1 characters
 * and a terminating null); returns the number of characters copied. */
int GetPrivateProfileStringA(const char *section, const char *key, const char *def,
                             char *buffer, int size, const char *file) {
    char line[LINE_MAX_LEN], *path = unix_path(file), *value = NULL;
    const char *result = def ? def : "";
    int in_section = 0, n;
    FILE *f = fopen(path, "r");
    free(path);
    if (f) {
        while (!value && fgets(line, sizeof line, f)) {
            if (is_section(line, NULL)) in_section = is_section(line, section);
            else if (in_section) value = key_value(line, key);
        }
        fclose(f);
        if (value) result = value;
    }
    if (size <= 0) return 0;
    n = (int)strlen(result);
    if (n > size - 1) n = size - 1;
    memcpy(buffer, result, n);
    buffer[n] = '\0';
    return n;
}

/* Sets key=value in section, creating the file, the section or the key where missing; returns
 * nonzero on success and zero on failure. */
int WritePrivateProfileStringA(const char *section, const char *key, const char *value,
                               const char *file) {
    char line[LINE_MAX_LEN], copy[LINE_MAX_LEN], *path = unix_path(file);
    char *out = NULL, *tmp;
    size_t len = 0;
    int in_section = 0, done = 0;
    FILE *mem = open_memstream(&out, &len), *f = fopen(path, "r");
    if (f) {
        while (fgets(line, sizeof line, f)) {
            size_t l = strlen(line);
            if (l && line[l - 1] != '\n') strcat(line, "\r\n");
            if (is_section(line, NULL)) {
                if (in_section && !done) { fprintf(mem, "%s=%s\r\n", key, value); done = 1; }
                in_section = is_section(line, section);
            } else if (in_section && !done) {
                strcpy(copy, line);
                if (key_value(copy, key)) { fprintf(mem, "%s=%s\r\n", key, value); done = 1; continue; }
            }
            fputs(line, mem);
        }
        fclose(f);
    }
    if (!done && !in_section) fprintf(mem, "[%s]\r\n", section);
    if (!done) fprintf(mem, "%s=%s\r\n", key, value);
    fclose(mem);
    tmp = out;
    f = fopen(path, "w");
    free(path);
    if (f) {
        fwrite(tmp, 1, len, f);
        done = fclose(f) == 0;
    } else {
        done = 0;
    }
    free(out);
    return done;
}
