/* Stand-in for the sound device behind Windows' WINMM.DLL: sndPlaySoundA plays nothing. It
 * writes the file name and flags it was asked to play to standard error and returns success.
 * Built as libWINMM.DLL.so, the name under which Mono looks for "WINMM.DLL". */
#include <stdio.h>

int sndPlaySoundA(const char *lpszSoundName, unsigned int uFlags)
{
    fprintf(stderr, "sndPlaySound %s %u\n", lpszSoundName ? lpszSoundName : "(null)", uFlags);
    fflush(stderr);
    return 1;
}
