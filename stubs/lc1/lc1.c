/*
 * Stand-in for the dongle maker's driver library "lc1" and the dongle it reads: a device that
 * cannot be had here. Only the three functions that cDongle calls.
 * The attached dongle is the file named by the environment variable LC1_DONGLE: 4 bytes of
 * developer number, most significant first, then the 8 serial bytes. No variable or no such file
 * means no dongle is attached. The file is read at each LC_open. A file with the developer number
 * but not all 8 serial bytes is a dongle that opens but whose hardware info cannot be read.
 */
#include <stdio.h>
#include <stdlib.h>
#include <string.h>

typedef struct {
    int developer_number;
    unsigned char serial_number[8];
    int set_date;
    int reservation;
} LC_hardware_info;

#define MAX_HANDLES 16

static LC_hardware_info opened[MAX_HANDLES];
static int in_use[MAX_HANDLES];
static int readable[MAX_HANDLES];

int LC_open(int vendor, int index, int *handle)
{
    const char *path = getenv("LC1_DONGLE");
    unsigned char data[12];
    FILE *f;
    size_t n;
    int developer, h;

    if (path == NULL || index != 0 || (f = fopen(path, "rb")) == NULL)
        return 1;
    n = fread(data, 1, sizeof data, f);
    fclose(f);
    if (n < 4)
        return 1;

    developer = (int)((unsigned)data[0] << 24 | (unsigned)data[1] << 16 | (unsigned)data[2] << 8 | data[3]);
    if (vendor != 0 && vendor != developer)
        return 2;

    for (h = 0; h < MAX_HANDLES && in_use[h]; h++)
        ;
    if (h == MAX_HANDLES)
        return 3;
    memset(&opened[h], 0, sizeof opened[h]);
    opened[h].developer_number = developer;
    memcpy(opened[h].serial_number, data + 4, 8);
    in_use[h] = 1;
    readable[h] = n == sizeof data;
    *handle = h + 1;
    return 0;
}

static int valid(int handle)
{
    return handle >= 1 && handle <= MAX_HANDLES && in_use[handle - 1];
}

int LC_get_hardware_info(int handle, LC_hardware_info *info)
{
    if (!valid(handle))
        return 4;
    if (!readable[handle - 1])
        return 5;
    *info = opened[handle - 1];
    return 0;
}

int LC_close(int handle)
{
    if (!valid(handle))
        return 4;
    in_use[handle - 1] = 0;
    return 0;
}
