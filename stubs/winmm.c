/*
 * Stand-in for PlaySound from Windows' winmm.dll, for running under Mono on Linux.
 * There is no sound device here, so it plays nothing and reports success (1).
 *
 * Build:  gcc -shared -fPIC -o libwinmm.so stubs/winmm.c
 *
 * Mono finds libwinmm.so when it is placed in the folder of the assembly that
 * declares the call (Declare ... Lib "winmm.dll").
 */

int PlaySound(const void *data, void *hmod, int flags)
{
    (void)data;
    (void)hmod;
    (void)flags;
    return 1;
}
