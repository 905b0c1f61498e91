/* Stand-in for the two Windows calls the program declares (kernel32 Sleep, WINMM sndPlaySoundA),
   mapped to this library by the dllmap of Matchingvb.exe.config. No sound device here: the name of
   each sound that would play is added as a line to sounds_played.txt in the current folder. */
#include <stdio.h>
#include <unistd.h>

void Sleep(unsigned int milliseconds)
{
    usleep((useconds_t)milliseconds * 1000);
}

int sndPlaySoundA(const char *sound_name, unsigned int flags)
{
    FILE *f = fopen("sounds_played.txt", "a");
    if (f == NULL)
        return 0;
    fprintf(f, "%s\n", sound_name ? sound_name : "");
    fclose(f);
    return 1;
}
