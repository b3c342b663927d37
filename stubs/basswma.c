/* Stand-in for basswma.dll (BASS's WMA encoder): hands the 16-bit PCM to Debian's ffmpeg, which
   writes a real WMA (wmav2) file. */
#include <signal.h>
#include <stdio.h>
#include <unistd.h>
#include <sys/wait.h>

#define MAX_ENCODERS 4

static struct { pid_t pid; int fd; } encoders[MAX_ENCODERS];

int BASS_WMA_EncodeOpenFile(int freq, int chans, int flags, int bitrate, const char *file)
{
    char rate[16], channels[16], kbps[16];
    int pipefd[2], h;
    for (h = 0; h < MAX_ENCODERS && encoders[h].pid; h++) ;
    if (h == MAX_ENCODERS || pipe(pipefd) != 0) return 0;
    snprintf(rate, sizeof rate, "%d", freq);
    snprintf(channels, sizeof channels, "%d", chans);
    snprintf(kbps, sizeof kbps, "%d", bitrate);
    pid_t pid = fork();
    if (pid < 0) return 0;
    if (pid == 0) {
        dup2(pipefd[0], 0);
        close(pipefd[0]);
        close(pipefd[1]);
        execlp("ffmpeg", "ffmpeg", "-nostdin", "-loglevel", "error", "-y", "-f", "s16le", "-ar", rate, "-ac", channels,
               "-i", "pipe:0", "-c:a", "wmav2", "-b:a", kbps, "-f", "asf", file, (char *)NULL);
        _exit(127);
    }
    close(pipefd[0]);
    signal(SIGPIPE, SIG_IGN);
    encoders[h].pid = pid;
    encoders[h].fd = pipefd[1];
    return h + 1;
}

int BASS_WMA_EncodeWrite(int handle, const void *buffer, int length)
{
    if (handle < 1 || handle > MAX_ENCODERS || !encoders[handle - 1].pid) return 0;
    const char *p = buffer;
    while (length > 0) {
        ssize_t n = write(encoders[handle - 1].fd, p, length);
        if (n <= 0) return 0;
        p += n;
        length -= n;
    }
    return 1;
}

/* Waits for ffmpeg to finish the file; 1 when it did. */
int BASS_WMA_EncodeClose(int handle)
{
    int status;
    if (handle < 1 || handle > MAX_ENCODERS || !encoders[handle - 1].pid) return 0;
    close(encoders[handle - 1].fd);
    waitpid(encoders[handle - 1].pid, &status, 0);
    encoders[handle - 1].pid = 0;
    return WIFEXITED(status) && WEXITSTATUS(status) == 0;
}
