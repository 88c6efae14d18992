/* Stand-in for Windows' kernel32 INI-file calls, built into libkernel32.so for Mono's DllImport:
 * GetPrivateProfileString and WritePrivateProfileString on "[section]" and "key=value" lines.
 * The Windows path's drive and folders don't exist here: the file is the path's last component,
 * in the current folder. */
#include <stdio.h>
#include <stdlib.h>
#include <string.h>
#include <strings.h>
#include <ctype.h>

#define LINE_MAX_LEN 4096
#define MAX_LINES 4096

static const char *file_name(const char *path)
{
    const char *name = path;
    for (const char *p = path; *p; p++)
        if (*p == '/' || *p == '\\')
            name = p + 1;
    return name;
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

/* The section's name where the line is a section header, else NULL. */
static char *section_of(char *line)
{
    char *s = trim(line), *close;
    if (*s != '[' || !(close = strchr(s, ']')))
        return NULL;
    *close = '\0';
    return trim(s + 1);
}

/* Whether the line holds the key; then *value points at its value. */
static int key_of(char *line, const char *key, char **value)
{
    char *eq = strchr(line, '=');
    if (!eq)
        return 0;
    *eq = '\0';
    int found = strcasecmp(trim(line), key) == 0;
    *value = trim(eq + 1);
    return found;
}

int GetPrivateProfileString(const char *section, const char *key, const char *def,
                            char *ret, int size, const char *path)
{
    const char *value = def ? def : "";
    char line[LINE_MAX_LEN], *v, *name;
    int in_section = 0;
    FILE *f = fopen(file_name(path), "r");
    if (f) {
        while (fgets(line, sizeof line, f)) {
            char copy[LINE_MAX_LEN];
            strcpy(copy, line);
            if ((name = section_of(copy))) {
                in_section = strcasecmp(name, section) == 0;
            } else if (in_section && key_of(line, key, &v)) {
                value = v;
                break;
            }
        }
    }
    int len = size > 0 ? (int)strlen(value) : 0;
    if (size > 0) {
        if (len > size - 1)
            len = size - 1;
        memmove(ret, value, len);
        ret[len] = '\0';
    }
    if (f)
        fclose(f);
    return len;
}

long WritePrivateProfileString(const char *section, const char *key, const char *val, const char *path)
{
    static char lines[MAX_LINES][LINE_MAX_LEN];
    char copy[LINE_MAX_LEN], *v, *name;
    int count = 0, in_section = 0, section_end = -1, replaced = 0;
    FILE *f = fopen(file_name(path), "r");
    if (f) {
        while (count < MAX_LINES && fgets(lines[count], LINE_MAX_LEN, f)) {
            lines[count][strcspn(lines[count], "\r\n")] = '\0';
            strcpy(copy, lines[count]);
            if ((name = section_of(copy))) {
                in_section = strcasecmp(name, section) == 0;
                if (in_section)
                    section_end = count + 1;
            } else if (in_section) {
                strcpy(copy, lines[count]);
                if (!replaced && key_of(copy, key, &v)) {
                    snprintf(lines[count], LINE_MAX_LEN, "%s=%s", key, val);
                    replaced = 1;
                }
                if (*trim(copy))
                    section_end = count + 1;
            }
            count++;
        }
        fclose(f);
    }
    if (!(f = fopen(file_name(path), "w")))
        return 0;
    for (int i = 0; i < count; i++) {
        if (!replaced && i == section_end)
            fprintf(f, "%s=%s\n", key, val);
        fprintf(f, "%s\n", lines[i]);
    }
    if (!replaced && section_end == count)
        fprintf(f, "%s=%s\n", key, val);
    if (!replaced && section_end < 0)
        fprintf(f, "[%s]\n%s=%s\n", section, key, val);
    fclose(f);
    return 1;
}
