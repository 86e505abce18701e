/* Stand-in for FTDI's D2XX driver with one device behind it: only the FT_ calls that the worker
   makes, built as libftd2xx.so, which Mono loads in its place. It plays the device as the worker
   speaks to it (the frames that Module.VckExchange describes). The device is described by the
   data file that VCK_DEVICE names (key=value lines: serial, firmware_name, firmware_version,
   hardware_name, hardware_version, battery_charge, battery_voltage). It is plugged in while
   that file exists. A licence written to it and a firmware applied to it are written back to
   the file, and the last whole image it received to the same path with .img added. A restart
   and an applied firmware drop it off for two seconds. A write takes the time that the baud
   rate gives. */
#include <pthread.h>
#include <stdint.h>
#include <stdio.h>
#include <stdlib.h>
#include <string.h>
#include <time.h>
#include <unistd.h>

#define FT_OK 0
#define FT_INVALID_HANDLE 1
#define FT_DEVICE_NOT_FOUND 2
#define FT_IO_ERROR 4
#define REFUSED 0xEE
#define NAME 32
#define MAX_KEYS 32
#define MAX_IMAGE (4 << 20)
#define DROP_SECONDS 2

static int device, opened, drop_pending, image_whole;
static unsigned baud = 9600, read_timeout;
static time_t off_until;
static unsigned char in[4 + 65536 + 1], out[4 + 65536 + 1], image[MAX_IMAGE];
static size_t in_len, out_len, out_pos, image_len;
static pthread_mutex_t lock = PTHREAD_MUTEX_INITIALIZER;
static char keys[MAX_KEYS][64], values[MAX_KEYS][256];
static int count;

static const char *path(void) { const char *p = getenv("VCK_DEVICE"); return p ? p : "device.conf"; }
static int plugged(void) { return access(path(), F_OK) == 0 && time(NULL) >= off_until; }

static int load(void)
{
    FILE *f = fopen(path(), "r");
    char line[400];
    count = 0;
    if (!f) return 0;
    while (count < MAX_KEYS && fgets(line, sizeof line, f)) {
        char *eq = strchr(line, '=');
        if (line[0] == '#' || !eq) continue;
        *eq = 0;
        line[strcspn(line, "\r\n")] = 0;
        eq[1 + strcspn(eq + 1, "\r\n")] = 0;
        snprintf(keys[count], sizeof keys[0], "%s", line);
        snprintf(values[count++], sizeof values[0], "%s", eq + 1);
    }
    fclose(f);
    return 1;
}

static const char *get(const char *key)
{
    for (int i = 0; i < count; i++) if (strcmp(keys[i], key) == 0) return values[i];
    return "";
}

static void set(const char *key, const char *value)
{
    int i = 0;
    while (i < count && strcmp(keys[i], key) != 0) i++;
    if (i == MAX_KEYS) return;
    if (i == count) snprintf(keys[count++], sizeof keys[0], "%s", key);
    snprintf(values[i], sizeof values[0], "%s", value);
}

static void save(void)
{
    FILE *f = fopen(path(), "w");
    if (!f) return;
    for (int i = 0; i < count; i++) fprintf(f, "%s=%s\n", keys[i], values[i]);
    fclose(f);
}

static void put16(unsigned char *p, unsigned v) { p[0] = v & 0xFF; p[1] = (v >> 8) & 0xFF; }
static uint32_t get32(const unsigned char *p) { return p[0] | p[1] << 8 | p[2] << 16 | (uint32_t)p[3] << 24; }

static void answer(unsigned char command, const unsigned char *data, size_t length)
{
    unsigned char sum = 0;
    out[0] = 0x5A; out[1] = command; put16(out + 2, (unsigned)length);
    if (length) memcpy(out + 4, data, length);
    for (size_t i = 0; i < 4 + length; i++) sum += out[i];
    out[4 + length] = sum;
    out_len = 5 + length;
    out_pos = 0;
}

static int licence(const unsigned char *d, size_t n)
{
    char text[64];
    if (n != 6 + NAME || !load()) return 0;
    set("licence_type", d[0] == 1 ? "Permanente" : "Temporal");
    snprintf(text, sizeof text, "%u", d[1]); set("licence_channels", text);
    if ((d[2] << 8 | d[3]) == 0) snprintf(text, sizeof text, "none");
    else snprintf(text, sizeof text, "%04u-%02u-%02u", d[2] << 8 | d[3], d[4], d[5]);
    set("licence_expiry", text);
    snprintf(text, sizeof text, "%.*s", NAME, (const char *)d + 6); set("licence_model", text);
    save();
    return 1;
}

static int block(const unsigned char *d, size_t n)
{
    if (n < 4) return 0;
    uint32_t at = get32(d);
    if (at + (n - 4) > MAX_IMAGE) return 0;
    if (at == 0) image_len = 0, image_whole = 0;
    memcpy(image + at, d + 4, n - 4);
    if (at + n - 4 > image_len) image_len = at + n - 4;
    return 1;
}

static int whole(const unsigned char *d, size_t n)
{
    uint32_t sum = 0;
    char name[1024];
    for (size_t i = 0; i < image_len; i++) sum += image[i];
    if (n != 8 || get32(d) != image_len || get32(d + 4) != sum) return 0;
    snprintf(name, sizeof name, "%s.img", path());
    FILE *f = fopen(name, "wb");
    if (f) { fwrite(image, 1, image_len, f); fclose(f); }
    return image_whole = 1;
}

/* The image starts with its firmware's name (32 bytes) and version (2 bytes). */
static int apply(void)
{
    char text[64];
    if (!image_whole || image_len < NAME + 2 || !load()) return 0;
    snprintf(text, sizeof text, "%.*s", NAME, (const char *)image); set("firmware_name", text);
    snprintf(text, sizeof text, "%u", image[NAME] | image[NAME + 1] << 8); set("firmware_version", text);
    save();
    image_whole = 0;
    return drop_pending = 1;
}

static void request(unsigned char command, const unsigned char *d, size_t n)
{
    unsigned char r[8 + 2 * NAME] = { 0 };
    int ok = 1;
    size_t length = 0;
    switch (command) {
    case 1:
        if (!(ok = load())) break;
        uint32_t serial = (uint32_t)atol(get("serial"));
        memcpy(r, &serial, 4);
        put16(r + 4, (unsigned)atoi(get("firmware_version")));
        put16(r + 6, (unsigned)atoi(get("hardware_version")));
        strncpy((char *)r + 8, get("firmware_name"), NAME);
        strncpy((char *)r + 8 + NAME, get("hardware_name"), NAME);
        length = sizeof r;
        break;
    case 2:
        if (!(ok = load())) break;
        r[0] = (unsigned char)atoi(get("battery_charge"));
        put16(r + 1, (unsigned)atoi(get("battery_voltage")));
        length = 3;
        break;
    case 3: drop_pending = 1; break;
    case 4: ok = licence(d, n); break;
    case 5: ok = block(d, n); break;
    case 6: ok = whole(d, n); break;
    case 7: ok = apply(); break;
    default: ok = 0;
    }
    answer(ok ? command : REFUSED, r, ok ? length : 0);
}

/* Takes in written bytes; each whole frame with a good checksum is answered. */
static void take(const unsigned char *d, size_t n)
{
    if (in_len + n > sizeof in) in_len = 0;
    memcpy(in + in_len, d, n);
    in_len += n;
    while (in_len >= 5) {
        size_t length = in[2] | in[3] << 8;
        unsigned char sum = 0;
        if (in[0] != 0xA5) { in_len = 0; return; }
        if (in_len < length + 5) return;
        for (size_t i = 0; i < length + 4; i++) sum += in[i];
        if (sum == in[length + 4]) request(in[1], in + 4, length);
        memmove(in, in + length + 5, in_len - length - 5);
        in_len -= length + 5;
    }
}

static int valid(void *handle) { return handle == &device && opened; }

unsigned FT_Open(int index, void **handle)
{
    pthread_mutex_lock(&lock);
    unsigned rc = FT_DEVICE_NOT_FOUND;
    if (index == 0 && plugged()) {
        opened = 1;
        in_len = out_len = out_pos = 0;
        *handle = &device;
        rc = FT_OK;
    }
    pthread_mutex_unlock(&lock);
    return rc;
}

unsigned FT_Close(void *handle)
{
    if (handle != &device) return FT_INVALID_HANDLE;
    pthread_mutex_lock(&lock);
    opened = 0;
    pthread_mutex_unlock(&lock);
    return FT_OK;
}

unsigned FT_SetBaudRate(void *handle, unsigned rate)
{
    if (!valid(handle)) return FT_INVALID_HANDLE;
    if (rate) baud = rate;
    return FT_OK;
}

unsigned FT_SetDataCharacteristics(void *handle, unsigned char bits, unsigned char stop, unsigned char parity)
{
    (void)bits; (void)stop; (void)parity;
    return valid(handle) ? FT_OK : FT_INVALID_HANDLE;
}

unsigned FT_SetTimeouts(void *handle, unsigned read_ms, unsigned write_ms)
{
    (void)write_ms;
    if (!valid(handle)) return FT_INVALID_HANDLE;
    read_timeout = read_ms;
    return FT_OK;
}

unsigned FT_SetLatencyTimer(void *handle, unsigned char ms) { (void)ms; return valid(handle) ? FT_OK : FT_INVALID_HANDLE; }
unsigned FT_SetUSBParameters(void *handle, unsigned in_size, unsigned out_size) { (void)in_size; (void)out_size; return valid(handle) ? FT_OK : FT_INVALID_HANDLE; }

unsigned FT_Write(void *handle, void *data, unsigned length, unsigned *written)
{
    *written = 0;
    pthread_mutex_lock(&lock);
    unsigned rc = !valid(handle) ? FT_INVALID_HANDLE : !plugged() ? FT_IO_ERROR : FT_OK;
    if (rc == FT_OK) {
        usleep((useconds_t)((uint64_t)length * 10 * 1000000 / baud));
        take(data, length);
        *written = length;
    }
    pthread_mutex_unlock(&lock);
    return rc;
}

unsigned FT_Read(void *handle, void *data, unsigned length, unsigned *read)
{
    *read = 0;
    pthread_mutex_lock(&lock);
    unsigned rc = !valid(handle) ? FT_INVALID_HANDLE : !plugged() ? FT_IO_ERROR : FT_OK;
    if (rc == FT_OK) {
        size_t n = out_len - out_pos < length ? out_len - out_pos : length;
        memcpy(data, out + out_pos, n);
        out_pos += n;
        *read = (unsigned)n;
        if (n < length) usleep((useconds_t)read_timeout * 1000);
        if (out_pos == out_len && drop_pending) {
            drop_pending = 0;
            opened = 0;
            off_until = time(NULL) + DROP_SECONDS;
        }
    }
    pthread_mutex_unlock(&lock);
    return rc;
}
