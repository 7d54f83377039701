/* Stand-in for the two profile functions of Windows' kernel32 that Form1 calls, built into
   libkernel32.so for Mono. Mono hands the strings over as UTF-8; a path's '\' is read as '/'. */
#include <ctype.h>
#include <stdio.h>
#include <stdlib.h>
#include <string.h>
#include <strings.h>

/* Reads the whole file, or gives "" when there is none; the caller frees both. */
static char *load(const char *file, char **path)
{
    FILE *f;
    char *text, *p;
    long size = 0;

    *path = strdup(file);
    for (p = *path; *p; p++)
        if (*p == '\\') *p = '/';
    f = fopen(*path, "rb");
    if (f && !fseek(f, 0, SEEK_END)) size = ftell(f), rewind(f);
    text = calloc(size + 1, 1);
    if (f) fread(text, 1, size, f), fclose(f);
    return text;
}

/* Ends the line at its line break and gives the start of the next line, or NULL. */
static char *cut(char *line)
{
    char *next = strchr(line, '\n');

    if (next) *next++ = '\0';
    if (*line && line[strlen(line) - 1] == '\r') line[strlen(line) - 1] = '\0';
    return next;
}

static char *trim(char *s)
{
    char *end;

    while (isspace((unsigned char)*s)) s++;
    for (end = s + strlen(s); end > s && isspace((unsigned char)end[-1]); ) *--end = '\0';
    return s;
}

/* -1 when the line is no section header, else whether it names the section (without case). */
static int section(const char *line, const char *name)
{
    const char *end;

    while (isspace((unsigned char)*line)) line++;
    if (*line != '[' || !(end = strchr(line, ']'))) return -1;
    return (size_t)(end - line - 1) == strlen(name) && !strncasecmp(line + 1, name, end - line - 1);
}

/* The text after '=' when the line holds the key (compared without case), else NULL. */
static char *value_of(char *line, const char *key)
{
    char *equals = strchr(line, '='), *end = equals;

    while (isspace((unsigned char)*line)) line++;
    if (!equals) return NULL;
    while (end > line && isspace((unsigned char)end[-1])) end--;
    return (size_t)(end - line) == strlen(key) && !strncasecmp(line, key, end - line) ? equals + 1 : NULL;
}

int GetPrivateProfileStringW(const char *app, const char *key, const char *def, char *ret, int size,
                             const char *file)
{
    char *path, *text = load(file, &path), *line, *next, *value = NULL;
    const char *from;
    int in = 0, s, n = 0, length, chars = 0;

    for (line = text; line && !value; line = next) {
        next = cut(line);
        if ((s = section(line, app)) >= 0) in = s;
        else if (in && (value = value_of(line, key))) value = trim(value);
    }
    from = value ? value : def ? def : "";
    /* whole UTF-8 characters that fit before the NUL; the count is in UTF-16 characters */
    for (; from[n]; n += length, chars += length == 4 ? 2 : 1) {
        unsigned char c = from[n];
        length = c >= 0xF0 ? 4 : c >= 0xE0 ? 3 : c >= 0xC0 ? 2 : 1;
        if (n + length > size - 1) break;
        memcpy(ret + n, from + n, length);
    }
    if (size > 0) ret[n] = '\0';
    free(text);
    free(path);
    return chars;
}

int WritePrivateProfileStringW(const char *app, const char *key, const char *string, const char *file)
{
    char *path, *text = load(file, &path), *line, *next;
    int in = 0, done = 0, blanks = 0, s;
    FILE *f = fopen(path, "wb");

    for (line = text; f && line; line = next) {
        next = cut(line);
        if (!next && !*line) break;
        s = section(line, app);
        if (s >= 0 && in && !done) {    /* the key goes at the end of its section */
            fprintf(f, "%s=%s\r\n", key, string);
            done = 1;
        }
        if (s >= 0) in = s;
        if (in && !line[strspn(line, " \t")]) {   /* blank lines wait until the section goes on */
            blanks++;
            continue;
        }
        for (; blanks; blanks--) fputs("\r\n", f);
        if (in && s < 0 && value_of(line, key)) {
            if (!done) fprintf(f, "%s=%s\r\n", key, string);
            done = 1;
            continue;
        }
        fprintf(f, "%s\r\n", line);
    }
    if (f && !done) {
        if (!in) fprintf(f, "[%s]\r\n", app);
        fprintf(f, "%s=%s\r\n", key, string);
    }
    for (; f && blanks; blanks--) fputs("\r\n", f);
    free(text);
    free(path);
    return f && !fclose(f);
}
