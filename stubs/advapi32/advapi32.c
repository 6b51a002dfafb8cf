/*
 * Stand-in for advapi32.dll, the Windows registry functions that register the .shkx file type.
 * It keeps each key's default value as a line "HKEY\key=value" in a text file, named by the
 * environment variable ADVAPI32_REGISTRY or else ~/.advapi32_registry, so that what the program
 * registers can be read back. Built as libadvapi32.so, which Mono loads for Lib "advapi32.dll".
 */
#include <stdio.h>
#include <stdlib.h>
#include <string.h>
#include <strings.h>

#define MAX_LINES 256
#define ERROR_SUCCESS 0
#define ERROR_FILE_NOT_FOUND 2
#define ERROR_ACCESS_DENIED 5
#define ERROR_INVALID_PARAMETER 87
#define REG_SZ 1

static char lines[MAX_LINES][512];
static int count;

static const char *file_name(void) {
    static char path[512];
    const char *env = getenv("ADVAPI32_REGISTRY");
    if (env && *env) return env;
    snprintf(path, sizeof path, "%s/.advapi32_registry", getenv("HOME") ? getenv("HOME") : ".");
    return path;
}

static void load(void) {
    FILE *f = fopen(file_name(), "r");
    count = 0;
    if (!f) return;
    while (count < MAX_LINES && fgets(lines[count], sizeof lines[0], f)) {
        lines[count][strcspn(lines[count], "\n")] = 0;
        count++;
    }
    fclose(f);
}

static void save(void) {
    FILE *f = fopen(file_name(), "w");
    if (!f) return;
    for (int i = 0; i < count; i++) fprintf(f, "%s\n", lines[i]);
    fclose(f);
}

/* "hkey\subkey" as the start of a line, compared without case as the registry does. */
static void key_name(char *out, size_t size, int hkey, const char *sub) {
    snprintf(out, size, "%08X\\%s", (unsigned)hkey, sub ? sub : "");
}

/* As the real function, it takes only REG_SZ. */
int RegSetValueA(int hkey, const char *sub, int type, const char *data, int cb) {
    char key[300];
    (void)cb;
    if (type != REG_SZ) return ERROR_INVALID_PARAMETER;
    key_name(key, sizeof key, hkey, sub);
    load();
    size_t n = strlen(key);
    int i;
    for (i = 0; i < count; i++)
        if (strncasecmp(lines[i], key, n) == 0 && lines[i][n] == '=') break;
    if (i == count && count < MAX_LINES) count++;
    snprintf(lines[i], sizeof lines[0], "%s=%s", key, data ? data : "");
    save();
    return ERROR_SUCCESS;
}

/* As the real function, it refuses a key that has subkeys. */
int RegDeleteKeyA(int hkey, const char *sub) {
    char key[300];
    key_name(key, sizeof key, hkey, sub);
    load();
    size_t n = strlen(key);
    int kept = 0;
    for (int i = 0; i < count; i++)
        if (strncasecmp(lines[i], key, n) == 0 && lines[i][n] == '\\') return ERROR_ACCESS_DENIED;
    for (int i = 0; i < count; i++)
        if (strncasecmp(lines[i], key, n) != 0 || lines[i][n] != '=')
            memmove(lines[kept++], lines[i], sizeof lines[0]);
    if (kept == count) return ERROR_FILE_NOT_FOUND;
    count = kept;
    save();
    return ERROR_SUCCESS;
}
