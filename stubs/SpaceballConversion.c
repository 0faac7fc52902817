/* Stand-in for SpaceballConversion.dll, not that library. */
#define _GNU_SOURCE
#include <dirent.h>
#include <pthread.h>
#include <stdio.h>
#include <stdlib.h>
#include <string.h>

typedef struct { short vt, reserved[3]; void *value, *record; } VARIANT;
typedef struct {
	char *dir, *names;
	const char *file, *status;
	int count, fits, csv, stop;
	pthread_t thread;
} Handle;

static void put(VARIANT *v, const char *s) {
	unsigned n = strlen(s), *b = malloc(2 * n + 6);
	unsigned short *u = v->value = b + 1;
	for (unsigned i = 0; i <= n; i++) u[i] = (unsigned char)s[i];
	*b = 2 * n, v->vt = 8;
}

void *GetDirectoryInfo(const char *dir, VARIANT *configText) {
	struct dirent **e;
	int n = scandir(dir, &e, NULL, alphasort);
	if (n < 0) return NULL;
	char *text;
	size_t size;
	FILE *f = open_memstream(&text, &size);
	for (int i = 0; i < n; free(e[i++]))
		if (e[i]->d_type == DT_REG) fprintf(f, "%s\r\n", e[i]->d_name);
	fclose(f), free(e), put(configText, text), free(text);
	Handle *h = calloc(1, sizeof *h);
	h->dir = strdup(dir), h->file = h->status = "";
	return h;
}

int SetConfigString(Handle *h, VARIANT configText) {
	unsigned short *u = configText.value;
	unsigned n = ((unsigned *)u)[-1] / 2;
	char *o = h->names = realloc(h->names, n + 1), *line = o;
	h->count = 0, h->file = "";
	for (unsigned i = 0; i <= n; i++)
		if (i < n && u[i] != '\r' && u[i] != '\n') *o++ = u[i];
		else if (o > line) *o++ = 0, line = o, h->count++;
	return h->count;
}

int SetOutputType(Handle *h, int fits, int csv) { return (h->fits = fits != 0) | (h->csv = csv != 0); }

static const char *convert(Handle *h, const char *name) {
	char path[4200];
	int end = snprintf(path, 4190, "%s/%s", h->dir, name);
	FILE *f = fopen(path, "rb");
	if (!f) return "cannot read";
	fseek(f, 0, SEEK_END);
	long n = ftell(f);
	unsigned char *data = calloc(n + 2880, 1);
	rewind(f), n = fread(data, 1, n, f), fclose(f);
	if (h->csv) {
		fputs("index,value\n", f = fopen(strcat(path, ".csv"), "wb"));
		for (long i = 0; i < n; i++) fprintf(f, "%ld,%d\n", i, data[i]);
		fclose(f), path[end] = 0;
	}
	if (h->fits) {
		fprintf(f = fopen(strcat(path, ".fits"), "wb"), "SIMPLE  = %20s%50sBITPIX  = %20d%50sNAXIS   = %20d%50s"
		        "NAXIS1  = %20ld%50sEND%2557s", "T", "", 8, "", 1, "", n, "", "");
		fwrite(data, 1, (n + 2879) / 2880 * 2880, f), fclose(f);
	}
	return free(data), "converted";
}

void ProcessDirectory(Handle *h) {
	char *name = h->names;
	for (int i = 0; i < h->count; i++, name += strlen(name) + 1) {
		if (h->stop) {
			h->file = name, h->status = "stopped";
			return;
		}
		const char *status = convert(h, name);
		h->file = name, h->status = status;
	}
}

static void *run(void *h) { return ProcessDirectory(h), NULL; }

void ProcessStop(Handle *h) {
	h->stop = 1;
	if (h->thread) pthread_join(h->thread, NULL);
	h->thread = 0;
}

void *ProcessDirectoryStart(Handle *h) {
	ProcessStop(h);
	h->stop = 0;
	if (pthread_create(&h->thread, NULL, run, h)) h->thread = 0;
	return (void *)h->thread;
}

void *GetProcessStatus(Handle *h, VARIANT *filename, VARIANT *lastStatus) {
	if (h->thread && !pthread_tryjoin_np(h->thread, NULL)) h->thread = 0;
	put(filename, h->file), put(lastStatus, h->status);
	return (void *)h->thread;
}

void DeleteHandle(Handle *h) { ProcessStop(h), free(h->dir), free(h->names), free(h); }
