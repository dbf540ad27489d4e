/* Stand-in for Windows' Kernel32, which can't be had here: only GetPrivateProfileString and
   WritePrivateProfileString, which the script reaches through Declare. They read and write one
   key of one section in an INI file; a backslash in the path is read as /. Built to libKernel32.so. */
#define _GNU_SOURCE
#include <stdio.h>
#include <stdlib.h>
#include <string.h>
#include <strings.h>

/* Opens the INI file, its path's backslashes read as slashes. */
static FILE *open_ini(const char *file, const char *mode)
{
    char path[4096];
    size_t i;

    for (i = 0; file[i] && i < sizeof path - 1; i++)
        path[i] = file[i] == '\\' ? '/' : file[i];
    path[i] = 0;
    return fopen(path, mode);
}

/* Cuts the blanks and line ends from both ends of text. */
static char *trim(char *text)
{
    char *end;

    while (*text == ' ' || *text == '\t')
        text++;
    end = text + strlen(text);
    while (end > text && strchr(" \t\r\n", end[-1]))
        end--;
    *end = 0;
    return text;
}

/* Reads one line of the file into name and value: 1 for a [section], 2 for a key=value, 0 else. */
static int parse(const char *line, char *name, char **value)
{
    static char copy[4096];
    char *text, *mark;

    snprintf(copy, sizeof copy, "%s", line);
    text = trim(copy);
    if (*text == '[' && (mark = strchr(text, ']'))) {
        *mark = 0;
        strcpy(name, trim(text + 1));
        return 1;
    }
    if (*text == ';' || !(mark = strchr(text, '=')))
        return 0;
    *mark = 0;
    strcpy(name, trim(text));
    *value = trim(mark + 1);
    return 2;
}

int GetPrivateProfileString(const char *section, const char *key, const char *def,
                            char *returned, int size, const char *file)
{
    char name[4096], *value, *line = NULL;
    const char *found = def ? def : "";
    size_t cap = 0;
    int in = 0, kind;
    FILE *ini = open_ini(file, "r");

    while (ini && getline(&line, &cap, ini) > 0) {
        kind = parse(line, name, &value);
        if (kind == 1)
            in = !strcasecmp(name, section);
        else if (kind == 2 && in && !strcasecmp(name, key)) {
            found = value;
            break;
        }
    }
    snprintf(returned, size, "%s", found);
    if (ini)
        fclose(ini);
    free(line);
    return (int)strlen(returned);
}

int WritePrivateProfileString(const char *section, const char *key, const char *value, const char *file)
{
    char name[4096], *ignored, *line = NULL, *text = NULL;
    size_t cap = 0, length = 0;
    int in = 0, done = 0, kind;
    FILE *ini = open_ini(file, "r"), *out = open_memstream(&text, &length);

    while (ini && getline(&line, &cap, ini) > 0) {
        kind = parse(line, name, &ignored);
        if (kind == 1) {
            if (in && !done)
                done = fprintf(out, "%s=%s\n", key, value);
            in = !strcasecmp(name, section);
        } else if (kind == 2 && in && !done && !strcasecmp(name, key)) {
            done = fprintf(out, "%s=%s\n", key, value);
            continue;
        }
        fputs(line, out);
        if (line[strlen(line) - 1] != '\n')
            fputc('\n', out);
    }
    if (!done && !in)
        fprintf(out, "[%s]\n", section);
    if (!done)
        fprintf(out, "%s=%s\n", key, value);
    fclose(out);
    if (ini)
        fclose(ini);
    ini = open_ini(file, "w");
    if (ini) {
        fwrite(text, 1, length, ini);
        fclose(ini);
    }
    free(line);
    free(text);
    return ini != NULL;
}
