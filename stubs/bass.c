/* Stand-in for bass.dll (the BASS audio library): the two calls the program makes at run time.
   The program plays through MIDI; BASS only has to be there for the WMA export to stay enabled. */
int BASS_Init(int device, int freq, int flags, int win, int clsid) { return 1; }

int BASS_Free(void) { return 1; }
