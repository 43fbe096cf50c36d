/* Stand-in for the one kernel32.dll function the program calls, WritePrivateProfileStringA
 * (built as libkernel32.so, placed next to the program). It really writes the INI file:
 * "[section]" headers and "key=value" lines, names matched without regard to case; a missing
 * file, section or key is created; a NULL key removes the section, a NULL value removes the key.
 * Backslashes in the file name are taken as folder separators. Returns 1 on success, 0 on error. */
#include <stdio.h>
#include <stdlib.h>
#include <string.h>
#include <strings.h>

static int is_section(const char *line, const char *section)
{
    size_t n = strlen(section);
    while (*line == ' ' || *line == '\t') line++;
    return line[0] == '[' && strncasecmp(line + 1, section, n) == 0 && line[n + 1] == ']';
}

static int is_key(const char *line, const char *key)
{
    size_t n = strlen(key);
    while (*line == ' ' || *line == '\t') line++;
    if (strncasecmp(line, key, n) != 0) return 0;
    line += n;
    while (*line == ' ' || *line == '\t') line++;
    return *line == '=';
}

int WritePrivateProfileStringA(const char *section, const char *key, const char *value, const char *file_name)
{
    char path[4096], *text = NULL, *line, *next;
    long size = 0;
    int in_section = 0, found_section = 0, written = 0;
    FILE *f;

    if (section == NULL || file_name == NULL || strlen(file_name) >= sizeof path) return 0;
    strcpy(path, file_name);
    for (char *p = path; *p; p++) if (*p == '\\') *p = '/';

    f = fopen(path, "rb");
    if (f != NULL) {
        fseek(f, 0, SEEK_END);
        size = ftell(f);
        fseek(f, 0, SEEK_SET);
    }
    text = calloc(size + 1, 1);
    if (text == NULL || (f != NULL && fread(text, 1, size, f) != (size_t)size)) {
        if (f != NULL) fclose(f);
        free(text);
        return 0;
    }
    if (f != NULL) fclose(f);

    f = fopen(path, "wb");
    if (f == NULL) { free(text); return 0; }
    for (line = text; size > 0 && *line; line = next) {
        next = strchr(line, '\n');
        if (next != NULL) *next++ = '\0'; else next = line + strlen(line);
        size_t len = strlen(line);
        if (len > 0 && line[len - 1] == '\r') line[len - 1] = '\0';
        if (line[strspn(line, " \t")] == '[') {
            if (in_section && !written && key != NULL && value != NULL) {
                fprintf(f, "%s=%s\r\n", key, value);
                written = 1;
            }
            in_section = is_section(line, section);
            found_section |= in_section;
            if (in_section && key == NULL) continue;
        } else if (in_section) {
            if (key == NULL) continue;
            if (is_key(line, key)) {
                if (value != NULL && !written) fprintf(f, "%s=%s\r\n", key, value);
                written = 1;
                continue;
            }
        }
        fprintf(f, "%s\r\n", line);
    }
    if (key != NULL && value != NULL && !written) {
        if (!found_section) fprintf(f, "[%s]\r\n", section);
        fprintf(f, "%s=%s\r\n", key, value);
    }
    free(text);
    return fclose(f) == 0 ? 1 : 0;
}
