/*
 * Stand-in for the raw-job calls of the Windows spooler API (winspool.drv) under Mono:
 * OpenPrinterA, StartDocPrinterA, StartPagePrinter, WritePrinter, EndPagePrinter,
 * EndDocPrinter and ClosePrinter. The bytes of a document are collected in a temporary file
 * and handed to CUPS at EndDocPrinter as one raw job: lp -d <printer> -o raw -t <document>.
 * OpenPrinterA asks CUPS whether the queue exists (lpstat -p <printer>).
 * BarcodeTemplate.Core.dll.config maps winspool.drv to this library (libwinspool.so).
 * Failures return FALSE (0) with errno set to the Windows error code, which
 * Marshal.GetLastWin32Error reads: 1801 invalid printer name, 63 print cancelled.
 */
#include <errno.h>
#include <fcntl.h>
#include <stdio.h>
#include <stdlib.h>
#include <string.h>
#include <sys/types.h>
#include <sys/wait.h>
#include <unistd.h>

typedef struct {
    char *doc_name;
    char *output_file;
    char *datatype;
} DOC_INFO_1A;

typedef struct {
    char *printer;
    char *document;
    FILE *job;
} spool_handle;

#define ERROR_PRINT_CANCELLED 63
#define ERROR_INVALID_PRINTER_NAME 1801

static int next_job_id = 1;

/* Runs a CUPS command with input_fd (or /dev/null) as its standard input and its output
   discarded; no shell, so printer and document names are passed as they are. */
static int run(char *const args[], int input_fd)
{
    int status = 0;
    pid_t pid = fork();
    if (pid == 0) {
        int null_fd = open("/dev/null", O_RDWR);
        dup2(input_fd >= 0 ? input_fd : null_fd, STDIN_FILENO);
        dup2(null_fd, STDOUT_FILENO);
        execvp(args[0], args);
        _exit(127);
    }
    if (pid < 0 || waitpid(pid, &status, 0) < 0) return 0;
    return WIFEXITED(status) && WEXITSTATUS(status) == 0;
}

int OpenPrinterA(const char *name, void **handle, void *defaults)
{
    spool_handle *h;
    (void)defaults;
    if (name == NULL || *name == '\0' || handle == NULL) { errno = ERROR_INVALID_PRINTER_NAME; return 0; }
    {
        char *args[] = { "lpstat", "-p", (char *)name, NULL };
        if (!run(args, -1)) { errno = ERROR_INVALID_PRINTER_NAME; return 0; }
    }
    h = calloc(1, sizeof(spool_handle));
    if (h == NULL) return 0;
    h->printer = strdup(name);
    *handle = h;
    return 1;
}

int StartDocPrinterA(void *handle, int level, DOC_INFO_1A *info)
{
    spool_handle *h = handle;
    if (h == NULL || level != 1 || h->job != NULL) { errno = EINVAL; return 0; }
    h->job = tmpfile();
    if (h->job == NULL) return 0;
    free(h->document);
    h->document = strdup(info != NULL && info->doc_name != NULL ? info->doc_name : "Raw job");
    return next_job_id++;
}

int StartPagePrinter(void *handle)
{
    spool_handle *h = handle;
    if (h == NULL || h->job == NULL) { errno = EINVAL; return 0; }
    return 1;
}

int WritePrinter(void *handle, const void *bytes, unsigned int count, unsigned int *written)
{
    spool_handle *h = handle;
    size_t done;
    if (written != NULL) *written = 0;
    if (h == NULL || h->job == NULL) { errno = EINVAL; return 0; }
    done = fwrite(bytes, 1, count, h->job);
    if (written != NULL) *written = (unsigned int)done;
    return done == count;
}

int EndPagePrinter(void *handle)
{
    return StartPagePrinter(handle);
}

int EndDocPrinter(void *handle)
{
    spool_handle *h = handle;
    int ok;
    if (h == NULL || h->job == NULL) { errno = EINVAL; return 0; }
    fflush(h->job);
    rewind(h->job);
    {
        char *args[] = { "lp", "-d", h->printer, "-o", "raw", "-t", h->document, NULL };
        ok = run(args, fileno(h->job));
    }
    fclose(h->job);
    h->job = NULL;
    if (!ok) errno = ERROR_PRINT_CANCELLED;
    return ok;
}

int ClosePrinter(void *handle)
{
    spool_handle *h = handle;
    if (h == NULL) { errno = EINVAL; return 0; }
    if (h->job != NULL) fclose(h->job);
    free(h->printer);
    free(h->document);
    free(h);
    return 1;
}
