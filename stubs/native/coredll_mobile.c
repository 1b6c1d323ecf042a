/* Stand-in for the coredll.dll functions of the handheld program (platform type, battery, named
 * mutex, message text): answers from this Linux machine and writes one line per call
 * to standard error. Strings arrive as UTF-8 (the callers marshal them as ANSI), except where a
 * function says otherwise. */
#include <errno.h>
#include <fcntl.h>
#include <stdint.h>
#include <stdio.h>
#include <string.h>
#include <sys/file.h>
#include <unistd.h>

#define SPI_GETPLATFORMTYPE 257
#define ERROR_ALREADY_EXISTS 183

/* The platform type comes back in UTF-16, as the W function gives it. */
int SystemParametersInfoW(int action, int param, uint16_t *buf, int winini)
{
    /* A desktop window under X, not a Pocket PC: the forms keep their menu at the top. */
    static const char platform[] = "Linux";
    int ok = 0;
    if (action == SPI_GETPLATFORMTYPE && buf && param > 0) {
        int i;
        for (i = 0; platform[i] && i < param - 1; i++) buf[i] = (uint16_t)platform[i];
        buf[i] = 0;
        ok = 1;
    }
    fprintf(stderr, "coredll: SystemParametersInfoW(%d) = %d%s%s\n", action, ok, ok ? " " : "", ok ? platform : "");
    return ok;
}

typedef struct {
    uint8_t ACLineStatus, BatteryFlag, BatteryLifePercent, Reserved1;
    int32_t BatteryLifeTime, BatteryFullLifeTime;
    uint8_t Reserved2, BackupBatteryFlag, BackupBatteryLifePercent, Reserved3;
    int32_t BackupBatteryLifeTime, BackupBatteryFullLifeTime;
} SYSTEM_POWER_STATUS_EX;

/* Reads the first battery that /sys reports; without one the line is on and the level unknown (255).
 * The main screen asks every 100 ms, so only the first call is logged. */
int GetSystemPowerStatusEx(SYSTEM_POWER_STATUS_EX *st, int update)
{
    int percent = 255;
    FILE *f = fopen("/sys/class/power_supply/BAT0/capacity", "r");
    if (f) {
        if (fscanf(f, "%d", &percent) != 1) percent = 255;
        fclose(f);
    }
    memset(st, 0, sizeof *st);
    st->ACLineStatus = percent == 255 ? 1 : 255;
    st->BatteryFlag = percent == 255 ? 128 : 0;
    st->BatteryLifePercent = (uint8_t)percent;
    st->BatteryLifeTime = st->BatteryFullLifeTime = -1;
    st->BackupBatteryFlag = 128;
    st->BackupBatteryLifePercent = 255;
    st->BackupBatteryLifeTime = st->BackupBatteryFullLifeTime = -1;
    static int logged;
    if (!logged++) fprintf(stderr, "coredll: GetSystemPowerStatusEx = 1, %d%%\n", percent);
    return 1;
}

/* A named mutex is a locked file in /tmp, so a second process asking for the same name gets
 * ERROR_ALREADY_EXISTS as its last error. */
void *CreateMutexW(void *attrs, int owner, const char *name)
{
    char path[512];
    snprintf(path, sizeof path, "/tmp/coredll-mutex-%s", name ? name : "");
    for (char *p = path + 17; *p; p++) if (*p == '/') *p = '_';
    int fd = open(path, O_CREAT | O_RDWR, 0666);
    if (fd < 0) {
        fprintf(stderr, "coredll: CreateMutexW(\"%s\") = 0\n", name);
        return NULL;
    }
    int exists = flock(fd, LOCK_EX | LOCK_NB) != 0;
    fprintf(stderr, "coredll: CreateMutexW(\"%s\") = %d%s\n", name, fd + 1, exists ? ", already exists" : "");
    errno = exists ? ERROR_ALREADY_EXISTS : 0;
    return (void *)(intptr_t)(fd + 1);
}

int ReleaseMutex(void *h)
{
    int fd = (int)(intptr_t)h - 1;
    int ok = fd >= 0 && flock(fd, LOCK_UN) == 0;
    fprintf(stderr, "coredll: ReleaseMutex(%d) = %d\n", fd + 1, ok);
    return ok;
}

/* There is no system message table here: 0 lets the caller use its own text. */
int FormatMessageW(int flags, void *src, int id, int lang, char *buf, int size, void *args)
{
    fprintf(stderr, "coredll: FormatMessageW(%d) = 0\n", id);
    return 0;
}
