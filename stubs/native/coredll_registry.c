/* Stand-in for the registry and named-event functions of Windows CE's coredll.dll.
 * It keeps what it is told (keys, DWORD values, named events) for the life of the process
 * and writes one line per call to standard error. Strings arrive as UTF-8 (no CharSet set). */
#include <stdint.h>
#include <stdio.h>
#include <stdlib.h>
#include <string.h>

#define MAX_ITEMS 64

typedef struct { char path[512]; char name[128]; int32_t value; int used; } RegValue;
typedef struct { char path[512]; int open; } RegKey;
typedef struct { char name[128]; int manual; int state; int open; } NamedEvent;

static RegKey keys[MAX_ITEMS];
static RegValue values[MAX_ITEMS];
static NamedEvent events[MAX_ITEMS];

/* Handles are 1-based indexes with a tag in the high bits, so that 0 stays "no handle". */
#define KEY_TAG 0x10000
#define EVENT_TAG 0x20000

static const char *root_name(uintptr_t hkey)
{
    switch ((uint32_t)hkey) { /* predefined keys may arrive sign-extended: compare 32 bits */
    case 0x80000000u: return "HKEY_CLASSES_ROOT";
    case 0x80000001u: return "HKEY_CURRENT_USER";
    case 0x80000002u: return "HKEY_LOCAL_MACHINE";
    case 0x80000003u: return "HKEY_USERS";
    default: return NULL;
    }
}

static RegKey *key_of(void *h)
{
    uintptr_t i = (uintptr_t)h - KEY_TAG;
    return (i >= 1 && i <= MAX_ITEMS && keys[i - 1].open) ? &keys[i - 1] : NULL;
}

int RegCreateKeyEx(void *hKey, const char *subKey, int reserved, const char *cls, int options,
                   int sam, void *security, void **result, int *disposition)
{
    const char *root = root_name((uintptr_t)hKey);
    int rc = 6; /* ERROR_INVALID_HANDLE */
    if (root) {
        rc = 8; /* ERROR_NOT_ENOUGH_MEMORY */
        for (int i = 0; i < MAX_ITEMS; i++)
            if (!keys[i].open) {
                snprintf(keys[i].path, sizeof keys[i].path, "%s\\%s", root, subKey ? subKey : "");
                keys[i].open = 1;
                *result = (void *)(uintptr_t)(KEY_TAG + i + 1);
                if (disposition) *disposition = 1; /* REG_CREATED_NEW_KEY */
                rc = 0;
                break;
            }
    }
    fprintf(stderr, "coredll: RegCreateKeyEx(%s, \"%s\") = %d\n", root ? root : "?",
            subKey ? subKey : "", rc);
    return rc;
}

int RegSetValueEx(void *hKey, const char *name, int reserved, int type, int32_t *data, int cbData)
{
    RegKey *key = key_of(hKey);
    int rc = 6;
    if (key) {
        RegValue *slot = NULL;
        for (int i = 0; i < MAX_ITEMS && !slot; i++)
            if (values[i].used && !strcmp(values[i].path, key->path) && !strcmp(values[i].name, name))
                slot = &values[i];
        for (int i = 0; i < MAX_ITEMS && !slot; i++)
            if (!values[i].used) slot = &values[i];
        rc = 8;
        if (slot) {
            snprintf(slot->path, sizeof slot->path, "%s", key->path);
            snprintf(slot->name, sizeof slot->name, "%s", name);
            slot->value = *data;
            slot->used = 1;
            rc = 0;
        }
    }
    fprintf(stderr, "coredll: RegSetValueEx(%s, \"%s\", type %d, %d) = %d\n",
            key ? key->path : "?", name, type, *data, rc);
    return rc;
}

int RegCloseKey(void *hKey)
{
    RegKey *key = key_of(hKey);
    fprintf(stderr, "coredll: RegCloseKey(%s) = %d\n", key ? key->path : "?", key ? 0 : 6);
    if (!key) return 6;
    key->open = 0;
    return 0;
}

void *CreateEvent(void *security, int manualReset, int initialState, const char *name)
{
    int found = -1, freeSlot = -1;
    for (int i = 0; i < MAX_ITEMS; i++) {
        if (events[i].open && name && !strcmp(events[i].name, name)) found = i;
        if (!events[i].open && freeSlot < 0) freeSlot = i;
    }
    if (found < 0 && freeSlot >= 0) {
        found = freeSlot;
        snprintf(events[found].name, sizeof events[found].name, "%s", name ? name : "");
        events[found].manual = manualReset;
        events[found].state = initialState;
    }
    if (found >= 0) events[found].open++;
    fprintf(stderr, "coredll: CreateEvent(\"%s\", manual %d, initial %d)\n", name ? name : "",
            manualReset, initialState);
    return found < 0 ? NULL : (void *)(uintptr_t)(EVENT_TAG + found + 1);
}

/* Sets a named event made by CreateEvent; returns 1 on success (used by KernelLib's stand-in). */
int coredll_set_event(void *h)
{
    uintptr_t i = (uintptr_t)h - EVENT_TAG;
    if (i < 1 || i > MAX_ITEMS || !events[i - 1].open) return 0;
    events[i - 1].state = 1;
    fprintf(stderr, "coredll: event \"%s\" set\n", events[i - 1].name);
    return 1;
}

void *CloseHandle(void *h)
{
    uintptr_t i = (uintptr_t)h - EVENT_TAG;
    int ok = i >= 1 && i <= MAX_ITEMS && events[i - 1].open;
    if (ok) events[i - 1].open--;
    fprintf(stderr, "coredll: CloseHandle(\"%s\") = %d\n", ok ? events[i - 1].name : "?", ok);
    return (void *)(intptr_t)ok;
}
