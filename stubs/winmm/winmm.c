/*
 * Stand-in for winmm.dll, Windows' wave-out sound API, which Linux lacks. NAudio's WaveOut calls
 * it (mapped here by NAudio.dll.config); every call succeeds and plays nothing, so a form that
 * plays a sound goes on with its job.
 */
#include <stdint.h>

typedef uint32_t MMRESULT;

static uintptr_t next_handle = 1;

uint32_t waveOutGetNumDevs(void) { return 1; }
MMRESULT waveOutGetDevCaps(uintptr_t device, void *caps, uint32_t size) { return 0; }
MMRESULT waveOutOpen(void **handle, uintptr_t device, const void *format, uintptr_t callback,
                     uintptr_t instance, uint32_t flags)
{
    if (handle) *handle = (void *)next_handle++;
    return 0;
}
MMRESULT waveOutClose(void *handle) { return 0; }
MMRESULT waveOutPrepareHeader(void *handle, void *header, uint32_t size) { return 0; }
MMRESULT waveOutUnprepareHeader(void *handle, void *header, uint32_t size) { return 0; }
MMRESULT waveOutWrite(void *handle, void *header, uint32_t size) { return 0; }
MMRESULT waveOutPause(void *handle) { return 0; }
MMRESULT waveOutRestart(void *handle) { return 0; }
MMRESULT waveOutReset(void *handle) { return 0; }
MMRESULT waveOutBreakLoop(void *handle) { return 0; }
MMRESULT waveOutSetVolume(void *handle, uint32_t volume) { return 0; }
MMRESULT waveOutGetVolume(void *handle, uint32_t *volume)
{
    if (volume) *volume = 0xFFFFFFFFu;
    return 0;
}
MMRESULT waveOutGetPosition(void *handle, void *time, uint32_t size) { return 0; }
