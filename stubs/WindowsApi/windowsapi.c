/*
 * Stand-in for the Windows host libraries hid.dll, setupapi.dll and wtsapi32.dll, which
 * TelbebexHardware (004) calls through P/Invoke, and user32.dll and shell32.dll, which
 * TelbebexControls (002) calls; Linux lacks them all. WindowsApi.targets (beside it) builds it
 * into libwinapistub.so for both projects, and TelbebexHardware.dll.config and
 * TelbebexControls.dll.config make Mono load it in place of those DLLs.
 *
 * What it answers:
 *  - HID and SetupAPI: the HID interface class exists, but no HID device is present, so the
 *    device list that SetupDiGetClassDevs makes is always empty.
 *  - Terminal Services: the server has one session, the current one (numbered by the caller's
 *    Linux session id), and no process in any other session: WTSEnumerateProcesses lists none.
 *  - user32 and shell32: there is no window manager to tell and no shell: SetWindowPos
 *    succeeds (the form has set TopMost itself), SendMessage (the text box's cue banner) is
 *    not handled and answers 0, and SHGetFileInfo finds no icon for any path.
 *
 * Only the entry points reached without a device are here. Errors are set in errno, which Mono
 * hands on as the last Win32 error. kernel32 (CreateFile, ReadFile, WriteFile) is reached only
 * once a device is attached, and is not stood in for.
 */
#include <errno.h>
#include <stdint.h>
#include <stdlib.h>
#include <string.h>
#include <unistd.h>

#define WIN_FALSE 0
#define WIN_TRUE 1
#define ERROR_INVALID_HANDLE 6
#define ERROR_NOT_SUPPORTED 50
#define ERROR_INVALID_PARAMETER 87
#define ERROR_NO_MORE_ITEMS 259
#define INVALID_HANDLE_VALUE ((void *)(intptr_t)-1)
#define WTS_CURRENT_SESSION 0xFFFFFFFFu
#define WTS_SESSION_ID 4 /* WTS_INFO_CLASS.WTSSessionId */

typedef struct {
    uint32_t Data1;
    uint16_t Data2;
    uint16_t Data3;
    uint8_t Data4[8];
} GUID;

/* GUID_DEVINTERFACE_HID {4D1E55B2-F16F-11CF-88CB-001111000030} */
static const GUID hid_interface_guid = {
    0x4D1E55B2, 0xF16F, 0x11CF, {0x88, 0xCB, 0x00, 0x11, 0x11, 0x00, 0x00, 0x30}};

#define DEVICE_INFO_SET_MAGIC 0x44495354u

/* A device information set. It holds no device, since none is present. */
typedef struct {
    uint32_t magic;
} device_info_set;

static int is_device_info_set(const device_info_set *set)
{
    return set != NULL && set != INVALID_HANDLE_VALUE && set->magic == DEVICE_INFO_SET_MAGIC;
}

/* hid.dll */

void HidD_GetHidGuid(GUID *hid_guid)
{
    *hid_guid = hid_interface_guid;
}

/* setupapi.dll */

void *SetupDiGetClassDevs(const GUID *class_guid, const char *enumerator, void *hwnd_parent,
                          uint32_t flags)
{
    device_info_set *set;
    (void)enumerator;
    (void)hwnd_parent;
    (void)flags;
    if (class_guid == NULL) {
        errno = ERROR_INVALID_PARAMETER;
        return INVALID_HANDLE_VALUE;
    }
    set = calloc(1, sizeof(*set));
    if (set == NULL) {
        errno = ERROR_NOT_SUPPORTED;
        return INVALID_HANDLE_VALUE;
    }
    set->magic = DEVICE_INFO_SET_MAGIC;
    return set;
}

int32_t SetupDiEnumDeviceInterfaces(void *device_info_set_handle, void *device_info_data,
                                    const GUID *interface_class_guid, uint32_t member_index,
                                    void *device_interface_data)
{
    device_info_set *set = device_info_set_handle;
    (void)device_info_data;
    (void)interface_class_guid;
    (void)device_interface_data;
    if (!is_device_info_set(set)) {
        errno = ERROR_INVALID_HANDLE;
        return WIN_FALSE;
    }
    (void)member_index;
    /* Every index is past the end of the empty list. */
    errno = ERROR_NO_MORE_ITEMS;
    return WIN_FALSE;
}

int32_t SetupDiDestroyDeviceInfoList(void *device_info_set_handle)
{
    device_info_set *set = device_info_set_handle;
    if (!is_device_info_set(set)) {
        errno = ERROR_INVALID_HANDLE;
        return WIN_FALSE;
    }
    set->magic = 0;
    free(set);
    return WIN_TRUE;
}

/* wtsapi32.dll */

static int local_server;

void *WTSOpenServer(const char *server_name)
{
    (void)server_name;
    return &local_server;
}

void WTSCloseServer(void *server)
{
    (void)server;
}

int32_t WTSQuerySessionInformation(void *server, uint32_t session_id, int32_t info_class,
                                   void **buffer, uint32_t *bytes_returned)
{
    uint32_t current_session = (uint32_t)getsid(0);
    uint32_t *answer;
    *buffer = NULL;
    *bytes_returned = 0;
    if (server != &local_server && server != NULL) {
        errno = ERROR_INVALID_HANDLE;
        return WIN_FALSE;
    }
    if (session_id != WTS_CURRENT_SESSION && session_id != current_session) {
        errno = ERROR_INVALID_PARAMETER;
        return WIN_FALSE;
    }
    if (info_class != WTS_SESSION_ID) {
        errno = ERROR_NOT_SUPPORTED;
        return WIN_FALSE;
    }
    answer = malloc(sizeof(*answer));
    if (answer == NULL) {
        errno = ERROR_NOT_SUPPORTED;
        return WIN_FALSE;
    }
    *answer = current_session;
    *buffer = answer;
    *bytes_returned = sizeof(*answer);
    return WIN_TRUE;
}

int32_t WTSEnumerateProcesses(void *server, uint32_t reserved, uint32_t version,
                              void **process_info, uint32_t *count)
{
    *process_info = NULL;
    *count = 0;
    if (server != &local_server && server != NULL) {
        errno = ERROR_INVALID_HANDLE;
        return WIN_FALSE;
    }
    if (reserved != 0 || version != 1) {
        errno = ERROR_INVALID_PARAMETER;
        return WIN_FALSE;
    }
    return WIN_TRUE;
}

void WTSFreeMemory(void *memory)
{
    free(memory);
}

/* user32.dll */

int32_t SetWindowPos(void *hwnd, void *hwnd_insert_after, int32_t x, int32_t y, int32_t cx,
                     int32_t cy, uint32_t flags)
{
    (void)hwnd_insert_after;
    (void)x;
    (void)y;
    (void)cx;
    (void)cy;
    (void)flags;
    if (hwnd == NULL) {
        errno = ERROR_INVALID_HANDLE;
        return WIN_FALSE;
    }
    return WIN_TRUE;
}

intptr_t SendMessage(void *hwnd, uint32_t msg, intptr_t wparam, const char *lparam)
{
    (void)hwnd;
    (void)msg;
    (void)wparam;
    (void)lparam;
    return 0;
}

/* shell32.dll */

uintptr_t SHGetFileInfo(const char *path, uint32_t file_attributes, void *file_info,
                        uint32_t file_info_size, uint32_t flags)
{
    (void)path;
    (void)file_attributes;
    (void)flags;
    /* No icon, no index, no names: the whole SHFILEINFO stays empty. */
    if (file_info != NULL)
        memset(file_info, 0, file_info_size);
    return 0;
}
