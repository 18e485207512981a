/*
 * Stand-in for Windows' kernel32 on machines without it: the two INI calls that Divers declares,
 * GetPrivateProfileStringA and WritePrivateProfileStringA, doing the real reading and writing of
 * the file. The build compiles it into libkernel32.so beside MAJTurboUpDate.exe, where Mono looks
 * for "kernel32". Sections and keys match regardless of case; the program's backslashes in the
 * path become "/".
 */
#include <stdio.h>
#include <stdlib.h>
#include <string.h>
#include <strings.h>

#define PATH_SIZE 4096

/* Reads the whole file into a new string, or gives NULL when it can't be read; path receives the
 * file name with "/" for every backslash. */
static char *load(const char *file, char *path)
{
    FILE *f;
    long n;
    char *text, *c;

    snprintf(path, PATH_SIZE, "%s", file);
    for (c = path; *c; c++)
        if (*c == '\\') *c = '/';
    if (!(f = fopen(path, "rb"))) return NULL;
    fseek(f, 0, SEEK_END);
    n = ftell(f);
    rewind(f);
    text = malloc(n + 1);
    n = fread(text, 1, n, f);
    text[n] = 0;
    fclose(f);
    return text;
}

static const char *skip_spaces(const char *p)
{
    while (*p == ' ' || *p == '\t') p++;
    return p;
}

/* The end of [s, e) less the spaces, tabs and carriage returns that close it. */
static const char *trim_end(const char *s, const char *e)
{
    while (e > s && (e[-1] == ' ' || e[-1] == '\t' || e[-1] == '\r')) e--;
    return e;
}

static int same(const char *s, const char *e, const char *name)
{
    return (size_t)(e - s) == strlen(name) && strncasecmp(s, name, e - s) == 0;
}

/* Finds the key's line in the section: *line is its start and *end the end of its value. When
 * the key is missing, *line is NULL and *end is where a new key of the section goes, or NULL
 * when the section is missing too. */
static void find(const char *text, const char *section, const char *key, const char **line, const char **end)
{
    const char *p = text, *insert = NULL;
    int in_section = 0;

    *line = NULL;
    while (*p) {
        const char *eol = p + strcspn(p, "\n");
        const char *s = skip_spaces(p), *e = trim_end(s, eol);
        if (*s == '[') {
            const char *close = memchr(s, ']', e - s);
            in_section = close && same(s + 1, close, section);
        } else if (in_section) {
            const char *eq = memchr(s, '=', e - s);
            if (eq && same(s, trim_end(s, eq), key)) {
                *line = p;
                *end = e;
                return;
            }
        }
        p = *eol ? eol + 1 : eol;
        if (in_section && s < e) insert = p;
    }
    *end = insert;
}

/* Copies the key's value, or lpDefault when the file, section or key is missing, into the
 * buffer, cut to its size; gives the count of characters copied. */
int GetPrivateProfileStringA(const char *lpAppName, const char *lpKeyName, const char *lpDefault,
                             char *lpReturnedString, int nSize, const char *lpFileName)
{
    char path[PATH_SIZE];
    char *text = load(lpFileName, path);
    const char *line = NULL, *end, *value = lpDefault, *value_end = lpDefault + strlen(lpDefault);
    int n;

    if (text) find(text, lpAppName, lpKeyName, &line, &end);
    if (line) {
        value = skip_spaces(strchr(line, '=') + 1);
        value_end = trim_end(value, end);
    }
    n = value_end - value;
    if (n > nSize - 1) n = nSize - 1;
    memcpy(lpReturnedString, value, n);
    lpReturnedString[n] = 0;
    free(text);
    return n;
}

/* Sets the key to lpString: replaces its value, or adds the key, the section or the file, and
 * leaves the rest of the file as it was. Gives 1 when the file is written, else 0. */
long WritePrivateProfileStringA(const char *lpAppName, const char *lpKeyName, const char *lpString,
                                const char *lpFileName)
{
    char path[PATH_SIZE];
    char *text = load(lpFileName, path);
    const char *line, *end, *head;
    FILE *f;

    if (!text) text = calloc(1, 1);
    find(text, lpAppName, lpKeyName, &line, &end);
    head = line ? line : end ? end : text + strlen(text);
    if (!(f = fopen(path, "wb"))) {
        free(text);
        return 0;
    }
    fwrite(text, 1, head - text, f);
    if (head > text && head[-1] != '\n') fputs("\r\n", f);
    if (!line && !end) fprintf(f, "[%s]\r\n", lpAppName);
    fprintf(f, line ? "%s=%s" : "%s=%s\r\n", lpKeyName, lpString);
    fputs(line ? end : head, f);
    fclose(f);
    free(text);
    return 1;
}
