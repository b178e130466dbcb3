/* Stand-in, for Linux and Mono, for the CH341 adapter's Windows DLL (CH341PT.DLL) and for the
 * thermometer on the adapter's modem lines. It is no driver and holds no real device: loaded with
 * LD_PRELOAD, it turns an open of its port name into a pseudo-terminal, and answers that
 * descriptor's TIOCMGET and TIOCMSET from a model of the two-wire bus: DTR is the clock, RTS the
 * data the program drives, CTS the data line as it is on the bus. On the bus: an EEPROM at
 * &HA0/&HA1, a temperature sensor at &H9E/&H9F and a humidity/temperature sensor that listens
 * for START, one clock, STOP and then a command byte.
 * Environment: CH341_PORT the port name (default COM3); CH341_INVERT set: all three lines
 * inverted; CH341_EEPROM the EEPROM's 256-byte file (none: every byte &HFF); CH341_TEMP the
 * temperature sensor's raw register (6400 = 25.0 C); CH341_SHT_TEMP and CH341_SHT_HUM the
 * humidity sensor's raw counts. */
#define _GNU_SOURCE
#include <dlfcn.h>
#include <fcntl.h>
#include <stdarg.h>
#include <stdio.h>
#include <stdlib.h>
#include <string.h>
#include <strings.h>
#include <sys/ioctl.h>
#include <unistd.h>

enum { IDLE, SHT_START, ADDR, WRITE, READ, SHT_CMD, SHT_SEND };

/* One receiver and transmitter on the bus. n counts the rising clock edges of the current byte,
 * the 9th being the acknowledge. */
struct dev { int state, n, byte, cur, low, clocks, eeprom, first, val, left; };

static struct dev chip, sht;        /* chip: the EEPROM or the temperature sensor, by address */
static unsigned char mem[256], ptr;
static int dev_fd = -1, dev_lines, scl, sda, kept[1024];

static const char *port(void)
{
    const char *p = getenv("CH341_PORT");
    return p && *p ? p : "COM3";
}

static int num(const char *name)
{
    const char *v = getenv(name);
    return v ? atoi(v) : 0;
}

static int inverted(void) { return getenv("CH341_INVERT") != NULL; }

/* CH341PT.DLL's call: is "\\.\COMn" the adapter's port? */
int CH341PtNameIsCH341(const char *name)
{
    if (strncmp(name, "\\\\.\\", 4) == 0)
        name += 4;
    return strcasecmp(name, port()) == 0;
}

static void eeprom_load(void)
{
    const char *f = getenv("CH341_EEPROM");
    FILE *fp = f ? fopen(f, "rb") : NULL;
    memset(mem, 0xFF, sizeof mem);
    if (fp) {
        if (fread(mem, 1, sizeof mem, fp)) {}
        fclose(fp);
    }
}

static void eeprom_save(void)
{
    const char *f = getenv("CH341_EEPROM");
    FILE *fp = f ? fopen(f, "wb") : NULL;
    if (fp) {
        fwrite(mem, 1, sizeof mem, fp);
        fclose(fp);
    }
}

static int sends(struct dev *d) { return d->state == READ || d->state == SHT_SEND; }

/* The next byte to put out, -1 when nothing is left. */
static int next(struct dev *d)
{
    if (d->eeprom)
        return mem[ptr++];
    return d->left > 0 ? (d->val >> (8 * --d->left)) & 0xFF : -1;
}

/* A byte received: 1 when it is acknowledged. */
static int take(struct dev *d, int b)
{
    switch (d->state) {
    case ADDR:
        if ((b & 0xFE) != 0xA0 && (b & 0xFE) != 0x9E)
            break;
        d->eeprom = (b & 0xFE) == 0xA0;
        d->state = b & 1 ? READ : WRITE;
        d->first = 1;
        d->val = num("CH341_TEMP");
        d->left = 2;
        return 1;
    case WRITE:
        if (d->eeprom && d->first)
            ptr = b;
        else if (d->eeprom) {
            mem[ptr++] = b;
            eeprom_save();
        }
        d->first = 0;
        return 1;
    case SHT_CMD:
        if (b != 3 && b != 5)
            break;
        d->val = num(b == 3 ? "CH341_SHT_TEMP" : "CH341_SHT_HUM");
        d->left = 2;
        d->state = SHT_SEND;
        return 1;
    }
    d->state = IDLE;
    return 0;
}

static void rising(struct dev *d, int bit)
{
    if (d->state == SHT_START)
        d->clocks++;
    if (d->state < ADDR)
        return;
    if (d->n < 8)
        d->byte = d->byte << 1 | bit;
    d->n++;
}

/* A transmitter changes its output only here: it releases the line for the 9th clock, and
 * after it puts out its next byte, most significant bit first. */
static void falling(struct dev *d)
{
    if (d->state < ADDR)
        return;
    if (d->n == 8) {
        d->low = sends(d) ? 0 : take(d, d->byte);
        return;
    }
    if (d->n == 9) {
        d->n = d->byte = d->low = 0;
        if (sends(d))
            d->cur = next(d);
    }
    if (sends(d) && d->cur >= 0)
        d->low = !(d->cur >> (7 - d->n) & 1);
}

static int bus(void) { return sda && !chip.low && !sht.low; }

static void set_lines(int lines)
{
    int inv = inverted(), before = bus(), clock = !!(lines & TIOCM_DTR) ^ inv;
    dev_lines = lines & (TIOCM_DTR | TIOCM_RTS);
    sda = !!(lines & TIOCM_RTS) ^ inv;
    if (scl && bus() != before) {
        if (bus()) {                                      /* STOP */
            chip.state = IDLE;
            chip.low = 0;
            sht.state = sht.state == SHT_START && sht.clocks == 1 ? SHT_CMD : IDLE;
            sht.n = sht.byte = sht.low = 0;
        } else {                                          /* START */
            chip = (struct dev){ .state = ADDR };
            sht = (struct dev){ .state = SHT_START };
        }
    }
    if (clock != scl) {
        scl = clock;
        if (scl) {
            int bit = bus();
            rising(&chip, bit);
            rising(&sht, bit);
        } else {
            falling(&chip);
            falling(&sht);
        }
    }
}

int open(const char *path, int flags, ...)
{
    mode_t mode = 0;
    if (flags & (O_CREAT | O_TMPFILE)) {
        va_list ap;
        va_start(ap, flags);
        mode = va_arg(ap, mode_t);
        va_end(ap);
    }
    if (strcasecmp(path, port()) != 0)
        return ((int (*)(const char *, int, ...))dlsym(RTLD_NEXT, "open"))(path, flags, mode);
    dev_fd = posix_openpt(O_RDWR | O_NOCTTY);
    chip = sht = (struct dev){ .state = IDLE };
    dev_lines = 0;
    scl = sda = inverted();
    eeprom_load();
    return dev_fd;
}

int close(int fd)
{
    if (fd == dev_fd)
        dev_fd = -1;
    if (fd >= 0 && fd < 1024)
        kept[fd] = 0;
    return ((int (*)(int))dlsym(RTLD_NEXT, "close"))(fd);
}

int ioctl(int fd, unsigned long req, ...)
{
    va_list ap;
    va_start(ap, req);
    int *arg = va_arg(ap, int *);
    va_end(ap);
    int modem = req == TIOCMGET || req == TIOCMSET;
    if (modem && fd == dev_fd) {
        if (req == TIOCMSET)
            set_lines(*arg);
        else
            *arg = dev_lines | (bus() ^ inverted() ? TIOCM_CTS : 0);
        return 0;
    }
    int r = ((int (*)(int, unsigned long, void *))dlsym(RTLD_NEXT, "ioctl"))(fd, req, arg);
    if (r == -1 && modem && fd >= 0 && fd < 1024 && isatty(fd)) {
        if (req == TIOCMSET)                              /* a pty keeps the lines' state here */
            kept[fd] = *arg;
        else
            *arg = kept[fd];
        return 0;
    }
    return r;
}
