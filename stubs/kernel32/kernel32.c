/* Stand-in for kernel32's GetPrivateProfileStringA and WritePrivateProfileStringA, the two
   functions that Ini_Control declares, built as libkernel32.so for Mono. A file name is a
   Windows path: a leading C: stands for the folder that LANVEVIK_DRIVE_C names, and
   backslashes are folder separators. */
#include <stdio.h>
#include <stdlib.h>
#include <string.h>
#include <strings.h>

static void unix_path(const char *name, char *out, size_t size)
{
    const char *drive = getenv("LANVEVIK_DRIVE_C");
    size_t n = 0;

    if (drive && (name[0] == 'c' || name[0] == 'C') && name[1] == ':') {
        n = (size_t)snprintf(out, size, "%s", drive);
        if (n >= size) n = size - 1;
        name += 2;
    }
    for (; *name && n + 1 < size; name++) out[n++] = *name == '\\' ? '/' : *name;
    out[n] = 0;
}

static char *read_all(const char *path)
{
    FILE *f = fopen(path, "rb");
    char *text;
    long len;

    if (!f) return NULL;
    fseek(f, 0, SEEK_END);
    len = ftell(f);
    rewind(f);
    text = malloc(len + 1);
    len = (long)fread(text, 1, len, f);
    text[len] = 0;
    fclose(f);
    return text;
}

static void trim(const char **a, const char **b)
{
    while (*a < *b && (**a == ' ' || **a == '\t')) (*a)++;
    while (*b > *a && ((*b)[-1] == ' ' || (*b)[-1] == '\t')) (*b)--;
}

/* Whether a..b, less its spaces, is name, whatever their case. */
static int same(const char *a, const char *b, const char *name)
{
    const char *c = name, *d = name + strlen(name);

    trim(&a, &b);
    trim(&c, &d);
    return b - a == d - c && strncasecmp(a, c, b - a) == 0;
}

struct spot {
    const char *line, *next;   /* the key's line, and the line after it */
    const char *value, *value_end;
    const char *section_end;   /* where a new key of the section goes; NULL with no section */
};

static void find(const char *text, const char *section, const char *key, struct spot *s)
{
    const char *p = text, *end, *next, *a, *b, *c;
    int in = 0;

    memset(s, 0, sizeof *s);
    while (*p) {
        end = p + strcspn(p, "\r\n");
        next = end;
        if (*next == '\r') next++;
        if (*next == '\n') next++;
        a = p;
        b = end;
        trim(&a, &b);
        if (a < b && *a == '[' && (c = memchr(a, ']', b - a))) {
            in = same(a + 1, c, section);
            if (in) s->section_end = next;
        } else if (in && a < b) {
            s->section_end = next;
            c = memchr(a, '=', b - a);
            if (c && same(a, c, key)) {
                s->line = p;
                s->next = next;
                s->value = c + 1;
                s->value_end = b;
                trim(&s->value, &s->value_end);
                return;
            }
        }
        p = next;
    }
}

int GetPrivateProfileStringA(const char *section, const char *key, const char *def,
                             char *buffer, int size, const char *file)
{
    char path[4096];
    struct spot s = {0};
    const char *value = def ? def : "";
    size_t n = strlen(value);
    char *text;

    unix_path(file, path, sizeof path);
    text = read_all(path);
    if (text) find(text, section, key, &s);
    if (s.line) {
        value = s.value;
        n = s.value_end - s.value;
    }
    if (size <= 0) n = 0;
    else {
        if (n > (size_t)size - 1) n = size - 1;
        memcpy(buffer, value, n);
        buffer[n] = 0;
    }
    free(text);
    return (int)n;
}

int WritePrivateProfileStringA(const char *section, const char *key, const char *value,
                               const char *file)
{
    char path[4096];
    struct spot s;
    const char *at;
    char *text;
    FILE *f;
    int ok;

    unix_path(file, path, sizeof path);
    text = read_all(path);
    if (!text) text = calloc(1, 1);
    find(text, section, key, &s);
    f = fopen(path, "wb");
    if (!f) {
        free(text);
        return 0;
    }
    if (s.line) {
        fwrite(text, 1, s.line - text, f);
        fprintf(f, "%s=%s\n", key, value);
        fputs(s.next, f);
    } else {
        at = s.section_end ? s.section_end : text + strlen(text);
        fwrite(text, 1, at - text, f);
        if (at > text && at[-1] != '\n') fputc('\n', f);
        if (!s.section_end) fprintf(f, "[%s]\n", section);
        fprintf(f, "%s=%s\n", key, value);
        fputs(at, f);
    }
    ok = fclose(f) == 0;
    free(text);
    return ok;
}
