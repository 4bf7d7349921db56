/*
 * Stand-in for the Windows DLLs that MsgQ calls through P/Invoke on Mono: the file-mapping calls of
 * Kernel32 (CreateFileMapping, OpenFileMapping, MapViewOfFile, UnmapViewOfFile, CloseHandle) and
 * ShiftLR of Qpro32.dll. The build compiles it to libKernel32.so and copies that to libQpro32.so.
 *
 * A named mapping is a POSIX shared-memory object of the same name. Its first page is a header with
 * the count of open handles and the block's size; views start after it. The last CloseHandle of a
 * name removes the object, as Windows drops a mapping when its last handle closes. A handle is a
 * slot number from 1, never 0, and holds no descriptor: a view is mapped from the name and the
 * descriptor closed at once. Mono takes the last error from errno.
 */
#define _GNU_SOURCE
#include <errno.h>
#include <fcntl.h>
#include <pthread.h>
#include <stdint.h>
#include <stdlib.h>
#include <string.h>
#include <sys/mman.h>
#include <sys/stat.h>
#include <unistd.h>

#define ERROR_FILE_NOT_FOUND 2
#define ERROR_INVALID_HANDLE 6
#define ERROR_ALREADY_EXISTS 183
#define HEADER 4096

typedef struct { int32_t handles; int32_t size; } header;

static char (*names)[256];
static long slots;
static pthread_mutex_t lock = PTHREAD_MUTEX_INITIALIZER;

static void *map(int fd, size_t length)
{
    void *p = mmap(NULL, length, PROT_READ | PROT_WRITE, MAP_SHARED, fd, 0);
    return p == MAP_FAILED ? NULL : p;
}

static int shm_name(char *out, const char *name)
{
    if (name == NULL || strlen(name) > 250 || strchr(name, '/')) return -1;
    out[0] = '/';
    strcpy(out + 1, name);
    return 0;
}

/* Counts a handle on the object open at fd, gives it a slot and leaves err as the last error. */
static intptr_t open_handle(int fd, const char *shm, int err)
{
    header *h = map(fd, HEADER);
    long i;
    close(fd);
    if (h == NULL) return 0;
    __atomic_add_fetch(&h->handles, 1, __ATOMIC_SEQ_CST);
    munmap(h, HEADER);
    pthread_mutex_lock(&lock);
    for (i = 0; i < slots && names[i][0]; i++) ;
    if (i == slots) {
        char (*grown)[256] = realloc(names, (slots + 64) * sizeof *names);
        if (grown == NULL) { pthread_mutex_unlock(&lock); return 0; }
        memset(grown + slots, 0, 64 * sizeof *names);
        names = grown;
        slots += 64;
    }
    strcpy(names[i], shm);
    pthread_mutex_unlock(&lock);
    errno = err;
    return i + 1;
}

intptr_t CreateFileMapping(intptr_t file, void *attributes, int protect, int size_high, int size_low, const char *name)
{
    char shm[256];
    int fd;
    header *h;
    (void)file; (void)attributes; (void)protect; (void)size_high;
    if (shm_name(shm, name) < 0 || size_low <= 0) { errno = EINVAL; return 0; }
    fd = shm_open(shm, O_RDWR | O_CREAT | O_EXCL, 0600);
    if (fd >= 0) {
        if (ftruncate(fd, HEADER + size_low) < 0 || (h = map(fd, HEADER)) == NULL) {
            close(fd);
            shm_unlink(shm);
            return 0;
        }
        h->size = size_low;
        munmap(h, HEADER);
        return open_handle(fd, shm, 0);
    }
    if (errno != EEXIST || (fd = shm_open(shm, O_RDWR, 0)) < 0) return 0;
    return open_handle(fd, shm, ERROR_ALREADY_EXISTS);
}

intptr_t OpenFileMapping(int access, int inherit, const char *name)
{
    char shm[256];
    int fd;
    (void)access; (void)inherit;
    if (shm_name(shm, name) < 0 || (fd = shm_open(shm, O_RDWR, 0)) < 0) {
        errno = ERROR_FILE_NOT_FOUND;
        return 0;
    }
    return open_handle(fd, shm, 0);
}

/* Maps the whole block, whatever offset or length is asked for. */
void *MapViewOfFile(intptr_t handle, int access, int offset_high, int offset_low, size_t length)
{
    char shm[256] = "";
    struct stat st;
    char *base = NULL;
    int fd;
    (void)access; (void)offset_high; (void)offset_low; (void)length;
    pthread_mutex_lock(&lock);
    if (handle > 0 && handle <= slots) strcpy(shm, names[handle - 1]);
    pthread_mutex_unlock(&lock);
    if (!shm[0]) { errno = ERROR_INVALID_HANDLE; return NULL; }
    if ((fd = shm_open(shm, O_RDWR, 0)) < 0) return NULL;
    if (fstat(fd, &st) == 0) base = map(fd, st.st_size);
    close(fd);
    return base ? base + HEADER : NULL;
}

int UnmapViewOfFile(void *address)
{
    header *h;
    if (address == NULL) return 0;
    h = (header *)((char *)address - HEADER);
    return munmap(h, HEADER + h->size) == 0;
}

int CloseHandle(intptr_t handle)
{
    char shm[256] = "";
    header *h;
    int fd;
    pthread_mutex_lock(&lock);
    if (handle > 0 && handle <= slots) {
        strcpy(shm, names[handle - 1]);
        names[handle - 1][0] = 0;
    }
    pthread_mutex_unlock(&lock);
    if (!shm[0]) { errno = ERROR_INVALID_HANDLE; return 0; }
    if ((fd = shm_open(shm, O_RDWR, 0)) < 0) return 0;
    h = map(fd, HEADER);
    close(fd);
    if (h == NULL) return 0;
    if (__atomic_sub_fetch(&h->handles, 1, __ATOMIC_SEQ_CST) == 0) shm_unlink(shm);
    munmap(h, HEADER);
    return 1;
}

/* Windows closes the handles a process leaves open when it ends. */
__attribute__((destructor)) static void close_all(void)
{
    long i;
    if (pthread_mutex_trylock(&lock) != 0) return;
    pthread_mutex_unlock(&lock);
    for (i = 1; i <= slots; i++) CloseHandle(i);
}

/* Qpro32.dll: a logical right shift. */
int ShiftLR(int value, int bits)
{
    return (int)((uint32_t)value >> bits);
}
