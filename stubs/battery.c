/* Stand-in for Windows' SetupAPI (setupapi.dll) and for the battery class driver reached through
 * kernel32's CreateFileW, DeviceIoControl and CloseHandle: only the functions Low-Level Battery
 * Info declares, for running it under Mono on Linux. This one file is built twice, as
 * libsetupapi.so and libkernel32.so (stubs/build.sh). It serves the batteries of the text file
 * named by BATTERY_STUB_FILE (default: batteries.txt beside the library), one battery a line:
 *   DeviceName;Capabilities;Technology;Chemistry;DesignedCapacity;FullChargedCapacity;
 *   DefaultAlert1;DefaultAlert2;CriticalBias;CycleCount;PowerState;Capacity;Voltage;Rate
 * Lines that are blank or start with '#' are skipped. The file is read again on each call, and
 * the structures have Windows' layouts. A failure returns FALSE with the Win32 error code in
 * errno, which Mono hands to Marshal.GetLastWin32Error. */
#define _GNU_SOURCE
#include <dlfcn.h>
#include <errno.h>
#include <libgen.h>
#include <stdint.h>
#include <stdio.h>
#include <stdlib.h>
#include <string.h>

typedef struct { uint32_t Data1; uint16_t Data2, Data3; uint8_t Data4[8]; } GUID;
typedef struct { uint32_t cbSize; GUID InterfaceClassGuid; uint32_t Flags; uintptr_t Reserved; } SP_DEVICE_INTERFACE_DATA;
typedef struct { uint32_t cbSize; uint16_t DevicePath[1]; } SP_DEVICE_INTERFACE_DETAIL_DATA_W;
typedef struct { uint32_t BatteryTag; int32_t InformationLevel; int32_t AtRate; } BATTERY_QUERY_INFORMATION;
typedef struct { uint32_t BatteryTag, Timeout, PowerState, LowCapacity, HighCapacity; } BATTERY_WAIT_STATUS;
typedef struct {
    uint32_t Capabilities; uint8_t Technology, Reserved[3], Chemistry[4];
    uint32_t DesignedCapacity, FullChargedCapacity, DefaultAlert1, DefaultAlert2, CriticalBias, CycleCount;
} BATTERY_INFORMATION;
typedef struct { uint32_t PowerState, Capacity, Voltage; int32_t Rate; } BATTERY_STATUS;
typedef struct { char name[128]; BATTERY_INFORMATION info; BATTERY_STATUS status; } Battery;

#define ERROR_INVALID_FUNCTION 1
#define ERROR_FILE_NOT_FOUND 2
#define ERROR_TOO_MANY_OPEN_FILES 4
#define ERROR_INVALID_HANDLE 6
#define ERROR_INVALID_PARAMETER 87
#define ERROR_INSUFFICIENT_BUFFER 122
#define ERROR_NO_MORE_ITEMS 259
#define ERROR_INVALID_USER_BUFFER 1784
#define DIGCF_DEVICEINTERFACE 0x10
#define IOCTL_BATTERY_QUERY_TAG 0x294040
#define IOCTL_BATTERY_QUERY_INFORMATION 0x294044
#define IOCTL_BATTERY_QUERY_STATUS 0x29404C
#define INVALID_HANDLE_VALUE ((void *)(intptr_t)-1)
#define DEVICE_PATH "\\\\?\\acpi#pnp0c0a#%d#{72631e54-78a4-11d0-bcf7-00aa00b7b32a}"

static const GUID battery_class = {0x72631E54, 0x78A4, 0x11D0, {0xBC, 0xF7, 0x00, 0xAA, 0x00, 0xB7, 0xB3, 0x2A}};

/* Open device-info sets and files: kind 0 is a free slot, 1 a set (value: its battery count),
 * 2 a battery (value: its index). A handle is (slot + 1) * 4. */
static struct { int kind, value; } handles[64];

static int fail(int error) { errno = error; return 0; }

static int lookup(void *handle, int kind) {
    uintptr_t h = (uintptr_t)handle;
    int slot = (int)(h / 4) - 1;
    if (h % 4 || slot < 0 || slot >= 64 || handles[slot].kind != kind) return -1;
    return slot;
}

static void *new_handle(int kind, int value) {
    for (int slot = 0; slot < 64; slot++)
        if (!handles[slot].kind) {
            handles[slot].kind = kind;
            handles[slot].value = value;
            return (void *)(uintptr_t)((slot + 1) * 4);
        }
    return NULL;
}

/* Reads the index-th battery of the file; 0 when there is none. */
static int read_battery(int index, Battery *b) {
    char path[4096], line[512];
    const char *file = getenv("BATTERY_STUB_FILE");
    if (!file) {
        Dl_info self;
        dladdr((void *)read_battery, &self);
        snprintf(path, sizeof path, "%s", self.dli_fname);
        snprintf(line, sizeof line, "%s/batteries.txt", dirname(path));
        file = strcpy(path, line);
    }
    FILE *f = fopen(file, "r");
    int found = 0;
    while (f && !found && fgets(line, sizeof line, f)) {
        memset(b, 0, sizeof *b);
        if (line[0] == '#' || line[0] == '\n') continue;
        if (sscanf(line, "%127[^;];%u;%hhu;%4c;%u;%u;%u;%u;%u;%u;%u;%u;%u;%d", b->name, &b->info.Capabilities,
                   &b->info.Technology, (char *)b->info.Chemistry, &b->info.DesignedCapacity,
                   &b->info.FullChargedCapacity, &b->info.DefaultAlert1, &b->info.DefaultAlert2,
                   &b->info.CriticalBias, &b->info.CycleCount, &b->status.PowerState, &b->status.Capacity,
                   &b->status.Voltage, &b->status.Rate) == 14)
            found = index-- == 0;
    }
    if (f) fclose(f);
    return found;
}

void *SetupDiGetClassDevsW(const GUID *class_guid, const uint16_t *enumerator, void *parent, uint32_t flags) {
    Battery b;
    int count = 0;
    if (!memcmp(class_guid, &battery_class, sizeof(GUID)) && (flags & DIGCF_DEVICEINTERFACE))
        while (read_battery(count, &b)) count++;
    void *set = new_handle(1, count);
    if (!set) { errno = ERROR_TOO_MANY_OPEN_FILES; return INVALID_HANDLE_VALUE; }
    return set;
}

int SetupDiEnumDeviceInterfaces(void *set, void *device, const GUID *class_guid, uint32_t index, SP_DEVICE_INTERFACE_DATA *data) {
    int slot = lookup(set, 1);
    if (slot < 0) return fail(ERROR_INVALID_HANDLE);
    if (data->cbSize != sizeof *data) return fail(ERROR_INVALID_USER_BUFFER);
    if (memcmp(class_guid, &battery_class, sizeof(GUID)) || index >= (uint32_t)handles[slot].value)
        return fail(ERROR_NO_MORE_ITEMS);
    data->InterfaceClassGuid = battery_class;
    data->Flags = 1;
    data->Reserved = index;
    return 1;
}

int SetupDiGetDeviceInterfaceDetailW(void *set, SP_DEVICE_INTERFACE_DATA *data, SP_DEVICE_INTERFACE_DETAIL_DATA_W *detail,
                                     uint32_t size, uint32_t *required, void *device) {
    char path[128];
    if (lookup(set, 1) < 0) return fail(ERROR_INVALID_HANDLE);
    int length = snprintf(path, sizeof path, DEVICE_PATH, (int)data->Reserved);
    uint32_t needed = sizeof(uint32_t) + (length + 1) * sizeof(uint16_t);
    if (required) *required = needed;
    if (!detail || size < needed) return fail(ERROR_INSUFFICIENT_BUFFER);
    if (detail->cbSize != sizeof *detail) return fail(ERROR_INVALID_USER_BUFFER);
    for (int i = 0; i <= length; i++) detail->DevicePath[i] = (unsigned char)path[i];
    return 1;
}

static int free_handle(void *handle, int kind) {
    int slot = lookup(handle, kind);
    if (slot < 0) return fail(ERROR_INVALID_HANDLE);
    handles[slot].kind = 0;
    return 1;
}

int SetupDiDestroyDeviceInfoList(void *set) { return free_handle(set, 1); }

void *CreateFileW(const uint16_t *name, uint32_t access, uint32_t share, void *security, uint32_t creation,
                  uint32_t flags, void *template_file) {
    char path[128], expected[128];
    Battery b;
    int i = 0, index = -1;
    for (; name[i] && i < 127; i++) path[i] = name[i] < 128 ? (char)name[i] : '?';
    path[i] = 0;
    if (sscanf(path, "\\\\?\\acpi#pnp0c0a#%d#", &index) == 1)
        snprintf(expected, sizeof expected, DEVICE_PATH, index);
    if (index < 0 || strcasecmp(path, expected) || !read_battery(index, &b)) {
        errno = ERROR_FILE_NOT_FOUND;
        return INVALID_HANDLE_VALUE;
    }
    void *handle = new_handle(2, index);
    if (!handle) { errno = ERROR_TOO_MANY_OPEN_FILES; return INVALID_HANDLE_VALUE; }
    return handle;
}

/* The battery's tag is its index plus one; a tag that is no longer the battery's fails. */
int DeviceIoControl(void *device, uint32_t code, void *in, uint32_t in_size, void *out, uint32_t out_size,
                    uint32_t *returned, void *overlapped) {
    Battery b;
    int slot = lookup(device, 2);
    if (slot < 0) return fail(ERROR_INVALID_HANDLE);
    int index = handles[slot].value;
    uint32_t tag = index + 1, written;
    if (code == IOCTL_BATTERY_QUERY_TAG) {
        if (in_size < sizeof(uint32_t)) return fail(ERROR_INVALID_PARAMETER);
        if (out_size < sizeof tag) return fail(ERROR_INSUFFICIENT_BUFFER);
        if (!read_battery(index, &b)) return fail(ERROR_FILE_NOT_FOUND);
        memcpy(out, &tag, written = sizeof tag);
    } else if (code == IOCTL_BATTERY_QUERY_INFORMATION) {
        BATTERY_QUERY_INFORMATION query;
        if (in_size < sizeof query) return fail(ERROR_INVALID_PARAMETER);
        memcpy(&query, in, sizeof query);
        if (query.BatteryTag != tag || !read_battery(index, &b)) return fail(ERROR_FILE_NOT_FOUND);
        if (query.InformationLevel == 0) {
            if (out_size < sizeof b.info) return fail(ERROR_INSUFFICIENT_BUFFER);
            memcpy(out, &b.info, written = sizeof b.info);
        } else if (query.InformationLevel == 4) {
            size_t length = strlen(b.name);
            written = (length + 1) * sizeof(uint16_t);
            if (out_size < written) return fail(ERROR_INSUFFICIENT_BUFFER);
            for (size_t i = 0; i <= length; i++) ((uint16_t *)out)[i] = (unsigned char)b.name[i];
        } else {
            return fail(ERROR_INVALID_FUNCTION);
        }
    } else if (code == IOCTL_BATTERY_QUERY_STATUS) {
        BATTERY_WAIT_STATUS wait;
        if (in_size < sizeof wait) return fail(ERROR_INVALID_PARAMETER);
        memcpy(&wait, in, sizeof wait);
        if (wait.BatteryTag != tag || !read_battery(index, &b)) return fail(ERROR_FILE_NOT_FOUND);
        if (out_size < sizeof b.status) return fail(ERROR_INSUFFICIENT_BUFFER);
        memcpy(out, &b.status, written = sizeof b.status);
    } else {
        return fail(ERROR_INVALID_FUNCTION);
    }
    if (returned) *returned = written;
    return 1;
}

int CloseHandle(void *handle) { return free_handle(handle, 2); }
