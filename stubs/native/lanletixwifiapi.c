/* Stand-in for the device's lanletixWiFiApi.dll: keeps the Wi-Fi adapter's name and enable state
 * and writes one line per call to standard error. */
#include <stdio.h>

static char adapter[128];
static int enabled;

int LANLETIXSetRFAdapterName(const char *name)
{
    snprintf(adapter, sizeof adapter, "%s", name ? name : "");
    fprintf(stderr, "lanletixWiFiApi: SetRFAdapterName(\"%s\") = 1\n", adapter);
    return 1;
}

int LANLETIXSetRFAdapterEnableState(int enable)
{
    int rc = adapter[0] != 0; /* the state goes to the named adapter: none named, nothing set */
    if (rc) enabled = enable;
    fprintf(stderr, "lanletixWiFiApi: SetRFAdapterEnableState(\"%s\", %d) = %d\n", adapter, enable, rc);
    return rc;
}
