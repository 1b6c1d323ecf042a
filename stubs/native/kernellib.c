/* Stand-in for the device's KernelLib.dll: sets a named event of the coredll stand-in
 * and writes one line per call to standard error. */
#include <stdio.h>

int coredll_set_event(void *h);

int LANLETIXSetEvent(void *h)
{
    int rc = coredll_set_event(h);
    fprintf(stderr, "KernelLib: LANLETIXSetEvent = %d\n", rc);
    return rc;
}
