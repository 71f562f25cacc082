/* Stand-in for the Windows calls that the receiver declares from KERNEL32 (the ini file calls
   GetPrivateProfileStringA, WritePrivateProfileStringA, GetPrivateProfileSectionNamesA) and
   SHELL32 (ShellExecuteA), which do not load here. run.sh builds it into libKERNEL32.so and
   libSHELL32.so. Section and key names compare without case; `\` in file names becomes `/`. */
#include <ctype.h>
#include <stdio.h>
#include <stdlib.h>
#include <string.h>
#include <strings.h>
#include <sys/wait.h>
#include <unistd.h>

typedef struct { const char *b, *e, *nb, *ne, *vb, *ve; int kind; } line; /* kind: 1 [section], 2 key=value */

static char *unix_path(const char *p)
{
	char *s = strdup(p ? p : ""), *c;
	for (c = s; *c; c++)
		if (*c == '\\') *c = '/';
	return s;
}

static void trim(const char **b, const char **e)
{
	while (*b < *e && isspace((unsigned char)**b)) (*b)++;
	while (*e > *b && isspace((unsigned char)(*e)[-1])) (*e)--;
}

static int same(const char *b, const char *e, const char *name)
{
	return strlen(name) == (size_t)(e - b) && strncasecmp(b, name, e - b) == 0;
}

/* Reads the whole file ("" where there is none) and splits it into lines. */
static char *load(const char *file, line **lines, int *count, int *exists)
{
	char *path = unix_path(file), *text;
	FILE *f = fopen(path, "rb");
	long size = 0;
	const char *p, *q;
	free(path);
	*exists = f != NULL;
	if (f) { fseek(f, 0, SEEK_END); size = ftell(f); rewind(f); }
	text = calloc(size + 1, 1);
	if (f) { size = fread(text, 1, size, f); fclose(f); }
	*lines = NULL;
	*count = 0;
	for (p = text; *p; p = *q ? q + 1 : q) {
		line l = { p, NULL, NULL, NULL, NULL, NULL, 0 };
		const char *b = p, *e, *eq;
		q = strchr(p, '\n');
		if (!q) q = p + strlen(p);
		l.e = e = q;
		trim(&b, &e);
		eq = memchr(b, '=', e - b);
		if (b < e && *b == '[' && (l.ne = memchr(b, ']', e - b))) { l.nb = b + 1; l.kind = 1; }
		else if (eq) {
			l.nb = b; l.ne = eq; l.vb = eq + 1; l.ve = e; l.kind = 2;
			trim(&l.nb, &l.ne);
			trim(&l.vb, &l.ve);
		}
		*lines = realloc(*lines, (*count + 1) * sizeof(line));
		(*lines)[(*count)++] = l;
	}
	return text;
}

/* Adds a name and its \0 to a list that ends in one more \0, cut to the buffer. */
static void add(char *buf, unsigned size, unsigned *len, const char *s, const char *e)
{
	while (s < e && *len + 2 < size) buf[(*len)++] = *s++;
	if (*len + 1 < size) buf[(*len)++] = 0;
}

static unsigned names(int kind, const char *app, char *buf, unsigned size, const char *file)
{
	line *l;
	int n, i, exists, in = 0;
	unsigned len = 0;
	char *text = load(file, &l, &n, &exists);
	for (i = 0; i < n; i++) {
		if (l[i].kind == 1) in = app && same(l[i].nb, l[i].ne, app);
		if (l[i].kind == kind && (kind == 1 || in)) add(buf, size, &len, l[i].nb, l[i].ne);
	}
	if (size) buf[len < size ? len : size - 1] = 0;
	free(l);
	free(text);
	return len;
}

unsigned GetPrivateProfileStringA(const char *app, const char *key, const char *def, char *buf, unsigned size, const char *file)
{
	line *l;
	int n, i, exists, in = 0;
	const char *v = def ? def : "", *ve = v + strlen(v);
	unsigned len;
	char *text;
	if (!key) return names(2, app, buf, size, file);
	if (!size) return 0;
	text = load(file, &l, &n, &exists);
	for (i = 0; i < n; i++) {
		if (l[i].kind == 1) in = app && same(l[i].nb, l[i].ne, app);
		else if (in && l[i].kind == 2 && same(l[i].nb, l[i].ne, key)) { v = l[i].vb; ve = l[i].ve; break; }
	}
	len = ve - v < size - 1 ? ve - v : size - 1;
	memcpy(buf, v, len);
	buf[len] = 0;
	free(l);
	free(text);
	return len;
}

unsigned GetPrivateProfileSectionNamesA(char *buf, unsigned size, const char *file)
{
	return names(1, NULL, buf, size, file);
}

/* Sets key=value in [app]; a null value deletes the key, a null key the whole section. */
int WritePrivateProfileStringA(const char *app, const char *key, const char *value, const char *file)
{
	line *l;
	int n, i, exists, in = 0, done = !key || !value;
	char *text, *path;
	FILE *f = NULL;
	if (!app) return 0;
	text = load(file, &l, &n, &exists);
	path = unix_path(file);
	if (exists || !done) f = fopen(path, "wb");
	free(path);
	if (f) {
		for (i = 0; i < n; i++) {
			if (l[i].kind == 1) {
				if (in && !done) { fprintf(f, "%s=%s\n", key, value); done = 1; }
				in = same(l[i].nb, l[i].ne, app);
				if (in && !key) continue;
			} else if (in && !key) continue;
			else if (in && l[i].kind == 2 && same(l[i].nb, l[i].ne, key)) {
				if (!done) fprintf(f, "%s=%s\n", key, value);
				done = 1;
				continue;
			}
			fprintf(f, "%.*s\n", (int)(l[i].e - l[i].b), l[i].b);
		}
		if (!done && !in) fprintf(f, "[%s]\n", app);
		if (!done) fprintf(f, "%s=%s\n", key, value);
	}
	free(l);
	free(text);
	if (!exists && done) return 1; /* nothing to delete */
	return f && fclose(f) == 0;
}

/* Starts file with its parameters in the folder dir and does not wait for it: above 32 when it
   started, 2 when the file does not exist. A bare program name is looked up on PATH. */
int ShellExecuteA(void *hwnd, const char *op, const char *file, const char *params, const char *dir, int show)
{
	char *f = unix_path(file), *args = unix_path(params), *d = unix_path(dir), *c, *q, *cmd;
	const char *path = getenv("PATH");
	int found;
	pid_t pid;
	for (c = q = f; *c; c++)
		if (*c != '"') *q++ = *c;
	*q = 0;
	found = *f && access(f, F_OK) == 0;
	while (!found && *f && !strchr(f, '/') && path && *path) {
		size_t n = strcspn(path, ":");
		char *full = malloc(n + strlen(f) + 2);
		sprintf(full, "%.*s/%s", (int)n, path, f);
		found = access(full, X_OK) == 0;
		free(full);
		path += n + (path[n] == ':');
	}
	if (!found) { free(f); free(args); free(d); return 2; }
	cmd = malloc(strlen(args) + 16);
	sprintf(cmd, "exec \"$0\" %s", args);
	pid = fork();
	if (pid == 0) {
		if (fork() == 0) {
			if (*d && chdir(d) != 0) _exit(127);
			execl("/bin/sh", "sh", "-c", cmd, f, (char *)NULL);
		}
		_exit(127);
	}
	if (pid > 0) waitpid(pid, NULL, 0);
	free(f); free(args); free(d); free(cmd);
	return pid > 0 ? 33 : 0;
}
