/*
 * Stand-in for Beep of kernel32.dll, the Windows host's speaker tone that 001_BioMetricsV2 calls
 * through DllImport (NativeMethods.BeepAPI) when the reader takes a finger with beeps on. This
 * platform has no kernel32. This plain stand-in sounds nothing: like the host's Beep it holds the
 * caller for the tone's length (dwDuration milliseconds) and answers non-zero for done.
 *
 * Built as libkernel32.so; BioMetricsV2.dll.config beside it maps the import of "kernel32.dll" Beep to it.
 */
#include <time.h>

int Beep(int dwFreq, int dwDuration)
{
    struct timespec wait;
    (void)dwFreq;
    if (dwDuration > 0) {
        wait.tv_sec = dwDuration / 1000;
        wait.tv_nsec = (long)(dwDuration % 1000) * 1000000L;
        nanosleep(&wait, NULL);
    }
    return 1;
}
