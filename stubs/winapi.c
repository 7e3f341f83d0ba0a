/* STAND-IN for the Windows DLL calls that the program makes on its job paths (Kernel32.dll
 * FlushFileBuffers; winmm.dll PlaySound, auxSetVolume, waveOutSetVolume). Built with gcc off
 * Windows into libwinapi.so beside the program and mapped in MultiLoopController.exe.config.
 * The flush is real (fsync of the file descriptor that Mono hands in as the handle); the sound
 * calls report success without a sound card. */
#include <unistd.h>

int FlushFileBuffers(int handle) { return fsync(handle) == 0; }
int PlaySound(const char *name, int module, int flags) { return 1; }
int auxSetVolume(int device, int volume) { return 0; }
int waveOutSetVolume(int device, int volume) { return 0; }
