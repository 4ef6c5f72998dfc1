/* Stand-in for keybd_event in coredll.dll, the handheld OS's own library, which this machine lacks.
 * Keybd_Event.FakeKey calls it to keep the screen awake; here each call only writes one line to
 * stderr, so that a run shows the key presses. Built as libcoredll.so beside AlroVik.exe. */
#include <stdio.h>

void *keybd_event(unsigned char virtualKeyCode, unsigned char scanCode, int flags, void *extraInfo)
{
	fprintf(stderr, "keybd_event: key 0x%02X, flags 0x%X\n", virtualKeyCode, flags);
	return NULL;
}
