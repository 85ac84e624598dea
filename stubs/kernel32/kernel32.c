/* Stand-in for the profile (INI file) calls of Windows' KERNEL32.DLL that NorraVik's Form6
   declares: GetPrivateProfileInt, GetPrivateProfileString and WritePrivateProfileString.
   Mono sends KERNEL32.DLL here through NorraVik.dll.config. Strings come as UTF-8; sections and
   keys are found case-insensitively, and a '\' in a file's path separates folders. */
#include <ctype.h>
#include <stdio.h>
#include <stdlib.h>
#include <string.h>
#include <strings.h>

static FILE *open_profile(const char *file, const char *mode)
{
    char *path = strdup(file);
    for (char *p = path; *p; p++)
        if (*p == '\\')
            *p = '/';
    FILE *f = fopen(path, mode);
    free(path);
    return f;
}

static char *trim(char *s)
{
    while (isspace((unsigned char)*s))
        s++;
    char *end = s + strlen(s);
    while (end > s && isspace((unsigned char)end[-1]))
        *--end = 0;
    return s;
}

/* For a "[section]" line: 1 when it names the section, 0 when it names another, -1 when the
   line is no section header. */
static int is_section(char *line, const char *section)
{
    char *s = trim(line), *end = strchr(s, ']');
    if (*s != '[' || !end)
        return -1;
    *end = 0;
    return strcasecmp(trim(s + 1), section) == 0;
}

/* For a "key=value" line: the value when the line holds the key, else NULL. */
static char *key_value(char *line, const char *key)
{
    char *eq = strchr(line, '=');
    if (!eq)
        return NULL;
    *eq = 0;
    return strcasecmp(trim(line), key) == 0 ? trim(eq + 1) : NULL;
}

/* Copies the key's value, cut to size, into out; 0 when the file, section or key is missing. */
static int find(const char *section, const char *key, const char *file, char *out, size_t size)
{
    FILE *f = open_profile(file, "r");
    char line[4096];
    int in_section = 0, found = 0;
    if (!f)
        return 0;
    while (!found && fgets(line, sizeof line, f)) {
        int header = is_section(line, section);
        char *value;
        if (header >= 0)
            in_section = header;
        else if (in_section && (value = key_value(line, key))) {
            snprintf(out, size, "%s", value);
            found = 1;
        }
    }
    fclose(f);
    return found;
}

unsigned int GetPrivateProfileString(const char *section, const char *key, const char *def,
                                     char *out, unsigned int size, const char *file)
{
    if (size == 0)
        return 0;
    if (!find(section, key, file, out, size))
        snprintf(out, size, "%s", def ? def : "");
    return (unsigned int)strlen(out);
}

/* The value's leading digits; the default when the key is missing. */
unsigned int GetPrivateProfileInt(const char *section, const char *key, int def, const char *file)
{
    char value[64];
    unsigned int n = 0;
    if (!find(section, key, file, value, sizeof value))
        return (unsigned int)def;
    for (char *p = value; isdigit((unsigned char)*p); p++)
        n = n * 10 + (unsigned int)(*p - '0');
    return n;
}

/* Sets the key, creating the file, section or key as needed; a null value deletes the key. */
int WritePrivateProfileString(const char *section, const char *key, const char *value, const char *file)
{
    FILE *f = open_profile(file, "r");
    char *text = NULL, line[4096], copy[4096];
    size_t length = 0;
    int in_section = 0, done = 0;
    FILE *out;
    if (!f && !value)
        return 1;
    out = open_memstream(&text, &length);
    while (f && fgets(line, sizeof line, f)) {
        int header;
        strcpy(copy, line);
        header = is_section(copy, section);
        if (header >= 0) {
            if (in_section && !done && value) {
                fprintf(out, "%s=%s\r\n", key, value);
                done = 1;
            }
            in_section = header;
        } else if (in_section && !done && key_value(copy, key)) {
            if (value)
                fprintf(out, "%s=%s\r\n", key, value);
            done = 1;
            continue;
        }
        fputs(line, out);
        if (line[strlen(line) - 1] != '\n')
            fputs("\r\n", out);
    }
    if (f)
        fclose(f);
    if (!done && value) {
        if (!in_section)
            fprintf(out, "[%s]\r\n", section);
        fprintf(out, "%s=%s\r\n", key, value);
    }
    fclose(out);
    f = open_profile(file, "w");
    if (f) {
        fwrite(text, 1, length, f);
        fclose(f);
    }
    free(text);
    return f != NULL;
}
