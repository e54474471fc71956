/*
 * Stand-in for Windows' wininet.dll, of which the tray client calls only
 * InternetGetConnectedState. Built to libwininet.so beside the exe, where Mono finds it.
 *
 * The flags come from this machine: INTERNET_CONNECTION_MODEM (1) while the RAS stand-in
 * (stubs/bin/rasdial) holds a connection, that is while the folder named by RAS_STANDIN_STATE
 * holds a file; else INTERNET_CONNECTION_LAN (2) when the kernel has an IPv4 default route; else
 * no connection and FALSE. INTERNET_RAS_INSTALLED (16) is always set.
 */
#include <dirent.h>
#include <stdio.h>
#include <stdlib.h>
#include <string.h>

#define INTERNET_CONNECTION_MODEM 0x01
#define INTERNET_CONNECTION_LAN 0x02
#define INTERNET_RAS_INSTALLED 0x10
#define RTF_UP 0x0001

static int ras_connected(void)
{
    const char *state = getenv("RAS_STANDIN_STATE");
    DIR *dir;
    struct dirent *entry;
    int connected = 0;

    if (state == NULL || (dir = opendir(state)) == NULL)
        return 0;
    while (!connected && (entry = readdir(dir)) != NULL)
        connected = entry->d_name[0] != '.';
    closedir(dir);
    return connected;
}

static int has_default_route(void)
{
    FILE *routes = fopen("/proc/net/route", "r");
    char line[512], iface[64];
    unsigned long destination, gateway, flags;
    int found = 0;

    if (routes == NULL)
        return 0;
    while (!found && fgets(line, sizeof line, routes) != NULL)
        if (sscanf(line, "%63s %lx %lx %lx", iface, &destination, &gateway, &flags) == 4)
            found = destination == 0 && (flags & RTF_UP);
    fclose(routes);
    return found;
}

int InternetGetConnectedState(unsigned int *flags, unsigned int reserved)
{
    unsigned int state = INTERNET_RAS_INSTALLED;
    (void)reserved;

    if (ras_connected())
        state |= INTERNET_CONNECTION_MODEM;
    else if (has_default_route())
        state |= INTERNET_CONNECTION_LAN;
    if (flags != NULL)
        *flags = state;
    return (state & (INTERNET_CONNECTION_MODEM | INTERNET_CONNECTION_LAN)) != 0;
}
