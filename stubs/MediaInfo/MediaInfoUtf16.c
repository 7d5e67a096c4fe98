/*
 * Stand-in for MediaInfo.DLL. MediaInfoReader declares the library with UTF-16 strings
 * (Declare Unicode), while Debian's libmediainfo takes and gives 4-byte wchar_t strings. Each
 * function that the program calls is handed on to libmediainfo, converting the strings both ways:
 * the text given back is UTF-16, as MediaInfoReader reads it.
 */
#include <dlfcn.h>
#include <stddef.h>
#include <stdint.h>
#include <stdlib.h>
#include <wchar.h>

static void *library;

static void *function(const char *name)
{
    if (library == NULL)
        library = dlopen("libmediainfo.so.0", RTLD_NOW);
    return library == NULL ? NULL : dlsym(library, name);
}

/*
 * The strings that MediaInfoReader passes (VBByRefStr) reach this library as UTF-8 under Mono;
 * this decodes them to wchar_t. The caller frees the result.
 */
static wchar_t *widen(const unsigned char *text)
{
    size_t length = 0, index = 0;
    while (text[length] != 0)
        length++;
    wchar_t *wide = malloc((length + 1) * sizeof(wchar_t));
    for (size_t position = 0; position < length;) {
        uint32_t unit = text[position++];
        int more = unit >= 0xF0 ? 3 : unit >= 0xE0 ? 2 : unit >= 0xC0 ? 1 : 0;
        if (more > 0)
            unit &= 0x3F >> more;
        while (more-- > 0 && position < length)
            unit = (unit << 6) | (text[position++] & 0x3F);
        wide[index++] = (wchar_t)unit;
    }
    wide[index] = 0;
    return wide;
}

/* wchar_t to UTF-16, kept for the caller until the next call on the same thread. */
static const uint16_t *narrow(const wchar_t *wide)
{
    static __thread uint16_t *result;
    size_t length = wcslen(wide), index = 0;
    free(result);
    result = malloc((2 * length + 1) * sizeof(uint16_t));
    for (size_t position = 0; position < length; position++) {
        uint32_t unit = (uint32_t)wide[position];
        if (unit >= 0x10000) {
            unit -= 0x10000;
            result[index++] = (uint16_t)(0xD800 + (unit >> 10));
            result[index++] = (uint16_t)(0xDC00 + (unit & 0x3FF));
        } else {
            result[index++] = (uint16_t)unit;
        }
    }
    result[index] = 0;
    return result;
}

void *MediaInfo_New(void)
{
    void *(*call)(void) = function("MediaInfo_New");
    return call == NULL ? NULL : call();
}

void MediaInfo_Delete(void *handle)
{
    void (*call)(void *) = function("MediaInfo_Delete");
    if (call != NULL && handle != NULL)
        call(handle);
}

size_t MediaInfo_Open(void *handle, const unsigned char *file)
{
    size_t (*call)(void *, const wchar_t *) = function("MediaInfo_Open");
    if (call == NULL || handle == NULL)
        return 0;
    wchar_t *wide = widen(file);
    size_t result = call(handle, wide);
    free(wide);
    return result;
}

void MediaInfo_Close(void *handle)
{
    void (*call)(void *) = function("MediaInfo_Close");
    if (call != NULL && handle != NULL)
        call(handle);
}

const uint16_t *MediaInfo_Get(void *handle, size_t streamKind, size_t streamNumber, const unsigned char *parameter, size_t kindOfInfo, size_t kindOfSearch)
{
    const wchar_t *(*call)(void *, size_t, size_t, const wchar_t *, size_t, size_t) = function("MediaInfo_Get");
    if (call == NULL || handle == NULL)
        return narrow(L"");
    wchar_t *wide = widen(parameter);
    const uint16_t *result = narrow(call(handle, streamKind, streamNumber, wide, kindOfInfo, kindOfSearch));
    free(wide);
    return result;
}
