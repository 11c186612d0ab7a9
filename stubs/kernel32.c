/* Stand-in for the one member of Windows' kernel32.dll that the jobs call, GetPrivateProfileString,
 * for hosts without Windows. optimization.dll.config maps kernel32.dll to this library under Mono,
 * which passes the strings as UTF-8 and copies the buffer back into the caller's String. */
#define _GNU_SOURCE
#include <ctype.h>
#include <stdio.h>
#include <stdlib.h>
#include <string.h>
#include <strings.h>

/* Drops the blanks around s in place and returns its first kept character. */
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

/* Copies the value of key in [section] of the INI file into buffer, else lpDefault, cut to
 * size - 1 characters and ended by a NUL. Names match without regard to case. Returns the number
 * of characters copied. The file name may use backslashes, as Windows paths do. */
int GetPrivateProfileString(const char *section, const char *key, const char *lpDefault,
                            char *buffer, int size, const char *fileName)
{
    const char *value = lpDefault ? lpDefault : "";
    char *path = strdup(fileName), *p, *line = NULL, *found = NULL;
    size_t cap = 0;
    int inSection = 0, len;
    FILE *f;

    for (p = path; *p; p++)
        if (*p == '\\')
            *p = '/';
    f = fopen(path, "r");
    free(path);
    while (f && !found && getline(&line, &cap, f) != -1) {
        char *text = trim(line), *eq;
        if (*text == '[') {
            char *close = strchr(text, ']');
            if (close)
                *close = '\0';
            inSection = strcasecmp(trim(text + 1), section) == 0;
        } else if (inSection && (eq = strchr(text, '=')) != NULL) {
            *eq = '\0';
            if (strcasecmp(trim(text), key) == 0)
                found = strdup(trim(eq + 1));
        }
    }
    if (f)
        fclose(f);
    free(line);
    if (found)
        value = found;
    len = 0;
    if (size > 0) {
        len = (int)strlen(value);
        if (len > size - 1)
            len = size - 1;
        memcpy(buffer, value, len);
        buffer[len] = '\0';
    }
    free(found);
    return len;
}
