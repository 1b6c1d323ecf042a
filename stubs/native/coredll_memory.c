/* Stand-in for the local memory functions of Windows CE's coredll.dll: blocks come from the C
 * heap. One line per call goes to standard error. */
#include <stdint.h>
#include <stdio.h>
#include <stdlib.h>

#define LMEM_ZEROINIT 0x40

void *LocalAlloc(uint32_t flags, uint32_t bytes)
{
    void *p = (flags & LMEM_ZEROINIT) ? calloc(bytes ? bytes : 1, 1) : malloc(bytes ? bytes : 1);
    fprintf(stderr, "coredll: LocalAlloc(%#x, %u) = %p\n", flags, bytes, p);
    return p;
}

void *LocalFree(void *p)
{
    fprintf(stderr, "coredll: LocalFree(%p) = 0\n", p);
    free(p);
    return NULL;
}
