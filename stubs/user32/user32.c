/* Stand-in for the Win32 display API of user32.dll (EnumDisplayDevicesA, EnumDisplaySettingsA,
   ChangeDisplaySettingsExA) and for kernel32's OutputDebugStringA, built into libuser32.so.
   The displays are devices, so they live in a plain text file named by USER32_DISPLAYS (see
   displays.txt): one display a line, fields separated by '|':
     device name|adapter|monitor|state flags|x|y|width|height|bits per pixel|Hz|modes
   with state flags as in DISPLAY_DEVICE (1 attached to the desktop, 4 primary, 8 mirroring driver)
   and modes as WIDTHxHEIGHTxBPP@HZ separated by spaces. ChangeDisplaySettingsExA stages the fields
   that dmFields names; a call without CDS_NORESET applies what is staged and writes the file. The
   attached display that CDS_SET_PRIMARY last named then becomes primary. */
#include <stdio.h>
#include <stdlib.h>
#include <string.h>

typedef struct {
    int cb;
    char DeviceName[32], DeviceString[128];
    unsigned StateFlags;
    char DeviceID[128], DeviceKey[128];
} DISPLAY_DEVICEA;

typedef struct {
    char dmDeviceName[32];
    unsigned short dmSpecVersion, dmDriverVersion, dmSize, dmDriverExtra;
    unsigned dmFields;
    int x, y;
    unsigned dmDisplayOrientation, dmDisplayFixedOutput;
    short dmColor, dmDuplex, dmYResolution, dmTTOption, dmCollate;
    char dmFormName[32];
    unsigned short dmLogPixels;
    unsigned dmBitsPerPel, dmPelsWidth, dmPelsHeight, dmDisplayFlags, dmDisplayFrequency;
    unsigned rest[8];
} DEVMODEA;

enum { ATTACHED = 1, PRIMARY = 4 };
enum { DM_POSITION = 0x20, DM_BITSPERPEL = 0x40000, DM_PELSWIDTH = 0x80000, DM_PELSHEIGHT = 0x100000,
       DM_DISPLAYFREQUENCY = 0x400000 };
enum { CDS_SET_PRIMARY = 0x10, CDS_NORESET = 0x10000000 };
enum { SUCCESSFUL = 0, BADMODE = -2, BADPARAM = -5 };

#define MAX_DISPLAYS 16
#define MAX_MODES 64
typedef struct { int w, h, bpp, hz; } mode;
typedef struct {
    char name[32], adapter[128], monitor[128];
    unsigned flags;
    int x, y;
    mode current, modes[MAX_MODES];
    int nmodes;
} display;

static display displays[MAX_DISPLAYS];
static int ndisplays;

/* Changes staged by CDS_NORESET calls, by device name, until a call applies them. */
static struct { char name[32]; unsigned fields; int x, y; mode m; } staged[MAX_DISPLAYS];
static int nstaged;
static char primary[32];

static const char *path(void) { return getenv("USER32_DISPLAYS") ? getenv("USER32_DISPLAYS") : "displays.txt"; }

static void load(void)
{
    char line[4096];
    FILE *f = fopen(path(), "r");
    ndisplays = 0;
    if (!f) return;
    while (ndisplays < MAX_DISPLAYS && fgets(line, sizeof line, f)) {
        display *d = &displays[ndisplays];
        char *field[11], *rest = line, *m;
        int n = 0;
        if (line[0] == '#' || line[0] == '\n') continue;
        while (n < 11 && (field[n] = strsep(&rest, "|\n"))) n++;
        if (n < 11) continue;
        memset(d, 0, sizeof *d);
        snprintf(d->name, sizeof d->name, "%s", field[0]);
        snprintf(d->adapter, sizeof d->adapter, "%s", field[1]);
        snprintf(d->monitor, sizeof d->monitor, "%s", field[2]);
        d->flags = strtoul(field[3], 0, 0);
        d->x = atoi(field[4]), d->y = atoi(field[5]);
        d->current = (mode){atoi(field[6]), atoi(field[7]), atoi(field[8]), atoi(field[9])};
        for (rest = field[10]; d->nmodes < MAX_MODES && (m = strsep(&rest, " ")); )
            if (sscanf(m, "%dx%dx%d@%d", &d->modes[d->nmodes].w, &d->modes[d->nmodes].h,
                       &d->modes[d->nmodes].bpp, &d->modes[d->nmodes].hz) == 4)
                d->nmodes++;
        ndisplays++;
    }
    fclose(f);
}

static void save(void)
{
    FILE *f = fopen(path(), "w");
    if (!f) return;
    for (int i = 0; i < ndisplays; i++) {
        display *d = &displays[i];
        fprintf(f, "%s|%s|%s|%u|%d|%d|%d|%d|%d|%d|", d->name, d->adapter, d->monitor, d->flags, d->x, d->y,
                d->current.w, d->current.h, d->current.bpp, d->current.hz);
        for (int j = 0; j < d->nmodes; j++)
            fprintf(f, "%s%dx%dx%d@%d", j ? " " : "", d->modes[j].w, d->modes[j].h, d->modes[j].bpp, d->modes[j].hz);
        fputc('\n', f);
    }
    fclose(f);
}

static display *find(const char *name)
{
    for (int i = 0; name && i < ndisplays; i++)
        if (!strcmp(displays[i].name, name)) return &displays[i];
    return 0;
}

/* Puts a staged change onto its display: width and height 0 detach it, any other size attaches it. */
static void merge(display *d, int s)
{
    if (staged[s].fields & DM_POSITION) d->x = staged[s].x, d->y = staged[s].y;
    if ((staged[s].fields & (DM_PELSWIDTH | DM_PELSHEIGHT)) && staged[s].m.w == 0 && staged[s].m.h == 0) {
        d->flags &= ~(ATTACHED | PRIMARY);
        return;
    }
    if (staged[s].fields & DM_PELSWIDTH) d->current.w = staged[s].m.w, d->flags |= ATTACHED;
    if (staged[s].fields & DM_PELSHEIGHT) d->current.h = staged[s].m.h;
    if (staged[s].fields & DM_BITSPERPEL) d->current.bpp = staged[s].m.bpp;
    if (staged[s].fields & DM_DISPLAYFREQUENCY) d->current.hz = staged[s].m.hz;
}

static int staged_index(const char *name)
{
    for (int s = 0; s < nstaged; s++)
        if (!strcmp(staged[s].name, name)) return s;
    return -1;
}

int EnumDisplayDevicesA(const char *device, unsigned index, DISPLAY_DEVICEA *dd, unsigned flags)
{
    display *d;
    load();
    if (!device) {
        if (index >= (unsigned)ndisplays) return 0;
        d = &displays[index];
        snprintf(dd->DeviceName, sizeof dd->DeviceName, "%s", d->name);
        snprintf(dd->DeviceString, sizeof dd->DeviceString, "%s", d->adapter);
        dd->StateFlags = d->flags;
    } else {
        if (index != 0 || !(d = find(device))) return 0;
        snprintf(dd->DeviceName, sizeof dd->DeviceName, "%s\\Monitor0", d->name);
        snprintf(dd->DeviceString, sizeof dd->DeviceString, "%s", d->monitor);
        dd->StateFlags = d->flags & ATTACHED ? 3 : 0;
    }
    snprintf(dd->DeviceID, sizeof dd->DeviceID, "STANDIN\\DISPLAY%td", d - displays + 1);
    snprintf(dd->DeviceKey, sizeof dd->DeviceKey, "\\Registry\\Machine\\System\\Video\\%td", d - displays + 1);
    return 1;
}

/* ENUM_CURRENT_SETTINGS (-1), ENUM_REGISTRY_SETTINGS (-2: current with the staged changes), mode n. */
int EnumDisplaySettingsA(const char *device, int index, DEVMODEA *dm)
{
    display *d, copy;
    mode m;
    int s;
    load();
    if (!(d = find(device))) return 0;
    if (index == -2 && (s = staged_index(device)) >= 0) copy = *d, merge(&copy, s), d = &copy;
    if (index < 0) {
        m = d->current;
        dm->x = d->x, dm->y = d->y;
        dm->dmFields = DM_POSITION | DM_BITSPERPEL | DM_PELSWIDTH | DM_PELSHEIGHT | DM_DISPLAYFREQUENCY;
    } else if (index < d->nmodes) {
        m = d->modes[index];
        dm->dmFields = DM_BITSPERPEL | DM_PELSWIDTH | DM_PELSHEIGHT | DM_DISPLAYFREQUENCY;
    } else {
        return 0;
    }
    snprintf(dm->dmDeviceName, sizeof dm->dmDeviceName, "%s", d->adapter);
    dm->dmPelsWidth = m.w, dm->dmPelsHeight = m.h, dm->dmBitsPerPel = m.bpp, dm->dmDisplayFrequency = m.hz;
    return 1;
}

int ChangeDisplaySettingsExA(const char *device, DEVMODEA *dm, void *hwnd, unsigned flags, void *param)
{
    display *d;
    int s;
    load();
    if (device && dm && dm->dmFields) {
        if (!(d = find(device))) return BADPARAM;
        if ((s = staged_index(device)) < 0) {
            if (nstaged == MAX_DISPLAYS) return BADPARAM;
            s = nstaged++;
            memset(&staged[s], 0, sizeof staged[s]);
            snprintf(staged[s].name, sizeof staged[s].name, "%s", device);
        }
        display wanted = *d;
        int was = staged[s].fields;
        staged[s].fields |= dm->dmFields;
        if (dm->dmFields & DM_POSITION) staged[s].x = dm->x, staged[s].y = dm->y;
        if (dm->dmFields & DM_PELSWIDTH) staged[s].m.w = dm->dmPelsWidth;
        if (dm->dmFields & DM_PELSHEIGHT) staged[s].m.h = dm->dmPelsHeight;
        if (dm->dmFields & DM_BITSPERPEL) staged[s].m.bpp = dm->dmBitsPerPel;
        if (dm->dmFields & DM_DISPLAYFREQUENCY) staged[s].m.hz = dm->dmDisplayFrequency;
        merge(&wanted, s);
        int known = !(wanted.flags & ATTACHED) || !(dm->dmFields & (DM_PELSWIDTH | DM_PELSHEIGHT | DM_BITSPERPEL | DM_DISPLAYFREQUENCY));
        for (int j = 0; !known && j < wanted.nmodes; j++)
            known = !memcmp(&wanted.modes[j], &wanted.current, sizeof(mode));
        if (!known) {
            staged[s].fields = was;
            return BADMODE;
        }
    } else if (device && !find(device)) {
        return BADPARAM;
    }
    if (device && (flags & CDS_SET_PRIMARY)) snprintf(primary, sizeof primary, "%s", device);
    if (flags & CDS_NORESET) return SUCCESSFUL;
    for (s = 0; s < nstaged; s++)
        if ((d = find(staged[s].name))) merge(d, s);
    nstaged = 0;
    for (int i = 0; i < ndisplays; i++)
        if ((displays[i].flags & ATTACHED) && !strcmp(displays[i].name, primary)) {
            for (int j = 0; j < ndisplays; j++) displays[j].flags &= ~PRIMARY;
            displays[i].flags |= PRIMARY;
            break;
        }
    primary[0] = 0;
    save();
    return SUCCESSFUL;
}

void OutputDebugStringA(const char *text)
{
    fputs(text, stderr);
}
