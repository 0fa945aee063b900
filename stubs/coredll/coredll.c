/* Stand-in for coredll.dll, the Windows CE system DLL of the handheld, which this machine lacks.
 * It holds only the functions that ObriLix declares. Crypto hands its work to libcrypto (MD5, and
 * RC2-CBC from the legacy provider); the registry calls read the files in which Mono keeps
 * Microsoft.Win32.Registry. Backlight, sound, radio power, taskbar and input panel are the device:
 * their calls keep the state they set and write one line each saying what the device does, on
 * stderr or into the file that the environment variable COREDLL_LOG names.
 * Build: gcc -shared -fPIC -o libcoredll.so coredll.c -lcrypto */
#include <ctype.h>
#include <iconv.h>
#include <stdarg.h>
#include <stdint.h>
#include <stdio.h>
#include <stdlib.h>
#include <string.h>
#include <sys/stat.h>
#include <openssl/evp.h>
#include <openssl/provider.h>

#define ERROR_FILE_NOT_FOUND 2
#define ERROR_INVALID_PARAMETER 87
#define ERROR_MORE_DATA 234
#define NTE_BAD_DATA 0x80090005u
#define NTE_BAD_ALGID 0x80090008u
#define CALG_MD5 0x8003
#define CALG_RC2 0x6602

static __thread unsigned last_error;

static void say(const char *fmt, ...)
{
    const char *name = getenv("COREDLL_LOG");
    FILE *f = name && *name ? fopen(name, "a") : stderr;
    va_list ap;
    if (!f)
        return;
    va_start(ap, fmt);
    fputs("coredll: ", f);
    vfprintf(f, fmt, ap);
    fputc('\n', f);
    va_end(ap);
    if (f != stderr)
        fclose(f);
}

unsigned GetLastError(void) { return last_error; }

static int fail(unsigned code)
{
    last_error = code;
    return 0;
}

int FormatMessage(int flags, const char *source, unsigned id, int lang, char *buf, int size, char **args)
{
    const char *text = id == NTE_BAD_DATA ? "Bad Data."
                     : id == NTE_BAD_ALGID ? "Invalid algorithm specified."
                     : id == ERROR_MORE_DATA ? "More data is available."
                     : "Unknown error.";
    snprintf(buf, size, "%s", text);
    return (int)strlen(buf);
}

/* ---- CryptoAPI ---- */

typedef struct { unsigned char bytes[16]; } rc2_key;

int CryptAcquireContext(void **prov, const char *container, const char *provider, int type, int flags)
{
    static int loaded;
    if (!loaded)
        loaded = OSSL_PROVIDER_load(NULL, "legacy") && OSSL_PROVIDER_load(NULL, "default");
    *prov = (void *)1;
    return loaded;
}

int CryptReleaseContext(void *prov, int flags) { return 1; }

int CryptCreateHash(void *prov, int algid, void *key, int flags, EVP_MD_CTX **hash)
{
    if (algid != CALG_MD5)
        return fail(NTE_BAD_ALGID);
    *hash = EVP_MD_CTX_new();
    return EVP_DigestInit_ex(*hash, EVP_md5(), NULL);
}

int CryptHashData(EVP_MD_CTX *hash, const unsigned char *data, int len, int flags)
{
    return EVP_DigestUpdate(hash, data, len);
}

int CryptDestroyHash(EVP_MD_CTX *hash)
{
    EVP_MD_CTX_free(hash);
    return 1;
}

/* The session key is the MD5 digest of what was hashed so far. */
int CryptDeriveKey(void *prov, int algid, EVP_MD_CTX *hash, int flags, rc2_key **key)
{
    EVP_MD_CTX *copy = EVP_MD_CTX_new();
    int ok;
    if (algid != CALG_RC2) {
        EVP_MD_CTX_free(copy);
        return fail(NTE_BAD_ALGID);
    }
    *key = malloc(sizeof(rc2_key));
    ok = EVP_MD_CTX_copy_ex(copy, hash) && EVP_DigestFinal_ex(copy, (*key)->bytes, NULL);
    EVP_MD_CTX_free(copy);
    return ok;
}

int CryptDestroyKey(rc2_key *key)
{
    free(key);
    return 1;
}

/* RC2-CBC with a zero IV and block padding, in place in data. */
static int rc2(const rc2_key *key, int encrypt, unsigned char *data, int *len)
{
    EVP_CIPHER *cipher = EVP_CIPHER_fetch(NULL, "RC2-CBC", NULL);
    EVP_CIPHER_CTX *ctx = EVP_CIPHER_CTX_new();
    unsigned char iv[8] = {0}, *out = malloc(*len + 8);
    int n = 0, tail = 0;
    int ok = cipher && EVP_CipherInit_ex(ctx, cipher, NULL, key->bytes, iv, encrypt)
             && EVP_CipherUpdate(ctx, out, &n, data, *len) && EVP_CipherFinal_ex(ctx, out + n, &tail);
    if (ok) {
        memcpy(data, out, n + tail);
        *len = n + tail;
    }
    free(out);
    EVP_CIPHER_CTX_free(ctx);
    EVP_CIPHER_free(cipher);
    return ok ? 1 : fail(NTE_BAD_DATA);
}

int CryptEncrypt(rc2_key *key, void *hash, int final, int flags, unsigned char *data, int *len, int buflen)
{
    int padded = (*len / 8 + 1) * 8;
    if (!data || buflen < padded) {
        *len = padded;
        return data ? fail(ERROR_MORE_DATA) : 1;
    }
    return rc2(key, 1, data, len);
}

int CryptDecrypt(rc2_key *key, void *hash, int final, int flags, unsigned char *data, int *len)
{
    return rc2(key, 0, data, len);
}

/* ---- Registry: the files in which Mono keeps Microsoft.Win32.Registry ---- */

static char *open_keys[64];

int RegOpenKeyEx(unsigned root, const char *subkey, int options, int sam, int *result)
{
    char path[4096];
    struct stat st;
    int n, i;
    if (root == 0x80000001u)
        n = snprintf(path, sizeof path, "%s/.mono/registry/CurrentUser/", getenv("HOME"));
    else if (root == 0x80000002u)
        n = snprintf(path, sizeof path, "/etc/mono/registry/LocalMachine/");
    else
        return ERROR_INVALID_PARAMETER;
    for (i = 0; subkey[i] && n < (int)sizeof path - 1; i++)
        path[n++] = subkey[i] == '\\' ? '/' : tolower((unsigned char)subkey[i]);
    path[n] = 0;
    if (stat(path, &st) != 0 || !S_ISDIR(st.st_mode))
        return ERROR_FILE_NOT_FOUND;
    for (i = 0; i < 64 && open_keys[i]; i++)
        ;
    if (i == 64)
        return ERROR_INVALID_PARAMETER;
    open_keys[i] = strdup(path);
    *result = i + 1;
    return 0;
}

int RegCloseKey(int key)
{
    if (key < 1 || key > 64 || !open_keys[key - 1])
        return ERROR_INVALID_PARAMETER;
    free(open_keys[key - 1]);
    open_keys[key - 1] = NULL;
    return 0;
}

/* Undoes the XML escapes of values.xml, in place. */
static void unescape(char *s)
{
    static const char *from[] = {"&lt;", "&gt;", "&quot;", "&apos;", "&amp;"}, to[] = "<>\"'&";
    char *out = s;
    int i;
    while (*s) {
        for (i = 0; i < 5 && strncmp(s, from[i], strlen(from[i])); i++)
            ;
        *out++ = i < 5 ? to[i] : *s;
        s += i < 5 ? strlen(from[i]) : 1;
    }
    *out = 0;
}

/* Ints come back as four little-endian bytes (REG_DWORD), other values as UTF-16LE text with its
 * terminating null character, as the device stores a REG_SZ. */
int RegQueryValueEx(int key, const char *name, int reserved, int *type, unsigned char *data, int *size)
{
    char file[4200], *xml, *p, *end, *text = NULL, *kind = NULL;
    unsigned char value[8192];
    int len = 0;
    long n;
    FILE *f;
    if (key < 1 || key > 64 || !open_keys[key - 1])
        return ERROR_INVALID_PARAMETER;
    snprintf(file, sizeof file, "%s/values.xml", open_keys[key - 1]);
    if (!(f = fopen(file, "rb")))
        return ERROR_FILE_NOT_FOUND;
    fseek(f, 0, SEEK_END);
    n = ftell(f);
    rewind(f);
    xml = calloc(n + 1, 1);
    fread(xml, 1, n, f);
    fclose(f);
    for (p = xml; !text && (p = strstr(p, "<value name=\"")); p = end + 1) {
        p += 13;
        end = strchr(p, '"');
        *end = 0;
        unescape(p);
        if (strcasecmp(p, name ? name : ""))
            continue;
        kind = strstr(end + 1, "type=\"") + 6;
        end = strchr(kind, '"');
        *end = 0;
        text = end[1] == '/' ? end : end + 2;
        if (text != end)
            *strstr(text, "</value>") = 0;
        else
            *text = 0;
        unescape(text);
    }
    if (!text) {
        free(xml);
        return ERROR_FILE_NOT_FOUND;
    }
    if (!strcmp(kind, "int")) {
        int32_t v = (int32_t)strtol(text, NULL, 10);
        memcpy(value, &v, 4);
        len = 4;
    } else {
        iconv_t cd = iconv_open("UTF-16LE", "UTF-8");
        char *in = text, *out = (char *)value;
        size_t inleft = strlen(text), outleft = sizeof value - 2;
        iconv(cd, &in, &inleft, &out, &outleft);
        iconv_close(cd);
        len = (int)(sizeof value - outleft);
        value[len - 2] = value[len - 1] = 0;
    }
    free(xml);
    if (type)
        *type = strcmp(kind, "int") ? 1 : 4;
    if (data && *size < len) {
        *size = len;
        return ERROR_MORE_DATA;
    }
    if (data)
        memcpy(data, value, len);
    *size = len;
    return 0;
}

/* ---- Power: the backlight requirement and each device's power state ---- */

static struct { intptr_t handle; char device[64]; int state; } requirements[16];
static struct { char device[256]; int state; } devices[16];

void *SetPowerRequirement(const char *device, int state, int flags, void *system_state, int state_flags)
{
    static intptr_t next;
    int i;
    for (i = 0; i < 16 && requirements[i].handle; i++)
        ;
    if (i == 16) {
        last_error = ERROR_INVALID_PARAMETER;
        return NULL;
    }
    requirements[i].handle = ++next;
    snprintf(requirements[i].device, sizeof requirements[i].device, "%s", device);
    requirements[i].state = state;
    say("SetPowerRequirement: %s held at D%d (handle %ld)", device, state, (long)next);
    return (void *)next;
}

int ReleasePowerRequirement(void *handle)
{
    int i;
    for (i = 0; i < 16 && requirements[i].handle != (intptr_t)handle; i++)
        ;
    if (i == 16 || !handle)
        return ERROR_INVALID_PARAMETER;
    say("ReleasePowerRequirement: %s no longer held at D%d (handle %ld)", requirements[i].device,
        requirements[i].state, (long)(intptr_t)handle);
    requirements[i].handle = 0;
    return 0;
}

static int set_power(const char *call, const char *device, int state)
{
    int i;
    for (i = 0; i < 16 && devices[i].device[0] && strcmp(devices[i].device, device); i++)
        ;
    if (i == 16)
        return ERROR_INVALID_PARAMETER;
    say("%s: %s from D%d to D%d", call, device, devices[i].device[0] ? devices[i].state : 0, state);
    snprintf(devices[i].device, sizeof devices[i].device, "%s", device);
    devices[i].state = state;
    return 0;
}

int DevicePowerNotify(const char *device, int state, int flags)
{
    return set_power("DevicePowerNotify", device, state);
}

int SetDevicePower(const char *device, int flags, int state)
{
    return set_power("SetDevicePower", device, state);
}

/* ---- Sound ---- */

#define SND_ASYNC 0x1
#define SND_MEMORY 0x4

static uint32_t le(const unsigned char *p, int n)
{
    return n == 2 ? p[0] | p[1] << 8 : p[0] | p[1] << 8 | p[2] << 16 | (uint32_t)p[3] << 24;
}

/* Reads the RIFF/WAVE header of a file name or of a WAV image in memory. */
int PlaySound(const char *sound, void *module, int flags)
{
    unsigned char head[4096];
    const unsigned char *wav = (const unsigned char *)sound, *fmt = NULL;
    const char *from = flags & SND_MEMORY ? "memory" : sound;
    uint32_t limit, off, data = 0;
    if (!(flags & SND_MEMORY)) {
        FILE *f = fopen(sound, "rb");
        limit = f ? (uint32_t)fread(head, 1, sizeof head, f) : 0;
        if (f)
            fclose(f);
        wav = head;
    } else
        limit = 12;
    if (limit < 12 || memcmp(wav, "RIFF", 4) || memcmp(wav + 8, "WAVE", 4)) {
        say("PlaySound: %s is no WAVE, nothing played", from);
        return 0;
    }
    if (flags & SND_MEMORY)
        limit = le(wav + 4, 4) + 8;
    for (off = 12; off + 8 <= limit && !(fmt && data); off += 8 + le(wav + off + 4, 4) + (le(wav + off + 4, 4) & 1)) {
        if (!memcmp(wav + off, "fmt ", 4))
            fmt = wav + off + 8;
        else if (!memcmp(wav + off, "data", 4))
            data = le(wav + off + 4, 4);
    }
    if (!fmt || !le(fmt + 8, 4)) {
        say("PlaySound: %s is no WAVE, nothing played", from);
        return 0;
    }
    say("PlaySound: %s, %u Hz, %u channel(s), %u bit, %.2f s, %s", from, le(fmt + 4, 4), le(fmt + 2, 2),
        le(fmt + 14, 2), (double)data / le(fmt + 8, 4), flags & SND_ASYNC ? "async" : "sync");
    return 1;
}

/* ---- Taskbar, windows and the soft input panel ---- */

#define TASKBAR ((void *)0x1000)
#define CAPTURE_WINDOW ((void *)0x2000)

static int taskbar_shown = 1, taskbar_enabled = 1, sip_on;

void *FindWindow(const char *class_name, const char *window_name)
{
    int found = class_name && !strcmp(class_name, "HHTaskBar");
    say("FindWindow: %s %s", class_name ? class_name : "(any)", found ? "found" : "not found");
    return found ? TASKBAR : NULL;
}

void *GetCapture(void) { return CAPTURE_WINDOW; }

void *ShowWindow(void *window, int command)
{
    int was = window == TASKBAR ? taskbar_shown : 1;
    if (window == TASKBAR)
        taskbar_shown = command != 0;
    say("ShowWindow: %s %s", window == TASKBAR ? "taskbar" : "window", command ? "shown" : "hidden");
    return (void *)(intptr_t)was;
}

int EnableWindow(void *window, int enabled)
{
    int was_disabled = window == TASKBAR ? !taskbar_enabled : 0;
    if (window == TASKBAR)
        taskbar_enabled = enabled != 0;
    say("EnableWindow: %s %s", window == TASKBAR ? "taskbar" : "window", enabled ? "enabled" : "disabled");
    return was_disabled;
}

int SetWindowPos(void *window, int after, int x, int y, int cx, int cy, int flags)
{
    say("SetWindowPos: window %p at %d,%d size %dx%d", window, x, y, cx, cy);
    return 1;
}

void SipShowIM(int flags)
{
    sip_on = flags & 1;
    say("SipShowIM: input panel %s", sip_on ? "on" : "off");
}

/* SIPINFO: cbSize, fdwFlags, two RECTs, dwImDataSize, pvImData. */
int SipGetInfo(int32_t *info)
{
    info[1] = sip_on;
    return 1;
}
