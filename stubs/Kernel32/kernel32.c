/* Stand-in for kernel32's GetPrivateProfileStringA, the Windows settings-file reader that
 * DriveService declares with Lib "kernel32". Mono loads this library as libkernel32.so.
 * It reads the INI file for real: the value of Key in [Section], or Default when the file,
 * the section or the key is missing. The path may be written with backslashes. */
#include <ctype.h>
#include <stdio.h>
#include <string.h>

static char *trim(char *text)
{
    char *end;
    while (isspace((unsigned char)*text))
        text++;
    end = text + strlen(text);
    while (end > text && isspace((unsigned char)end[-1]))
        *--end = '\0';
    return text;
}

int GetPrivateProfileStringA(const char *section, const char *key, const char *def,
                             char *returned, int size, const char *fileName)
{
    char path[4096], line[1024];
    const char *value = def ? def : "";
    int inSection = 0, length;
    FILE *file;

    if (size <= 0)
        return 0;
    snprintf(path, sizeof path, "%s", fileName ? fileName : "");
    for (char *c = path; *c; c++)
        if (*c == '\\')
            *c = '/';
    file = fopen(path, "r");
    if (file) {
        while (fgets(line, sizeof line, file)) {
            char *text = trim(line), *equal;
            if (*text == '[') {
                char *close = strchr(text, ']');
                if (close)
                    *close = '\0';
                inSection = strcasecmp(trim(text + 1), section) == 0;
            } else if (inSection && (equal = strchr(text, '=')) != NULL) {
                *equal = '\0';
                if (strcasecmp(trim(text), key) == 0) {
                    value = trim(equal + 1);
                    break;
                }
            }
        }
    }
    snprintf(returned, (size_t)size, "%s", value);
    length = (int)strlen(returned);
    if (file)
        fclose(file);
    return length;
}
