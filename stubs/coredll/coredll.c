/*
 * Stand-in for Windows CE's coredll, the host library that this machine lacks. It holds only the
 * calls that the program makes: the registry calls of RegistryModule and FrmMain's CreateProcess
 * and CloseHandle.
 * Built as libCoredll.so and libCoreDll.so, the names Mono looks for for "Coredll" and "CoreDll.dll".
 *
 * Registry: keys and values live in a text file that lasts between runs, the file that the
 * environment variable COREDLL_REGISTRY names, else registry.txt in the current folder. A line is
 * either a key's path alone, or a key's path, a tab, a value's name, a tab and its text (REG_SZ);
 * a REG_DWORD value's line holds its number in decimal, then a tab and REG_DWORD.
 * The Declares pass their strings under the ANSI charset, so names and data arrive as char*.
 */
#include <stdio.h>
#include <stdlib.h>
#include <string.h>
#include <strings.h>
#include <unistd.h>
#include <stdint.h>
#include <sys/wait.h>

#define ERROR_SUCCESS 0
#define ERROR_FILE_NOT_FOUND 2
#define ERROR_INVALID_HANDLE 6
#define ERROR_INVALID_PARAMETER 87
#define ERROR_MORE_DATA 234
#define REG_SZ 1
#define REG_DWORD 4
#define MAX_KEYS 64
#define LINE_MAX_LEN 1024
#define FILE_LINE_LEN (3 * LINE_MAX_LEN + 3)

typedef struct {
	char key[LINE_MAX_LEN];
	char name[LINE_MAX_LEN]; /* empty for a key's own line */
	char data[LINE_MAX_LEN];
	int type; /* REG_SZ or REG_DWORD */
} Entry;

static char *open_keys[MAX_KEYS]; /* handle h is open_keys[h - 1] */

static const char *registry_file(void)
{
	const char *f = getenv("COREDLL_REGISTRY");
	return (f && *f) ? f : "registry.txt";
}

/* Adds an entry with an empty value text; returns the moved array. */
static Entry *append(Entry *entries, int *count, const char *key, const char *name)
{
	Entry *e;
	entries = realloc(entries, (*count + 1) * sizeof(Entry));
	e = &entries[(*count)++];
	memset(e, 0, sizeof *e);
	snprintf(e->key, LINE_MAX_LEN, "%.1023s", key);
	snprintf(e->name, LINE_MAX_LEN, "%.1023s", name);
	e->type = REG_SZ;
	return entries;
}

/* Reads the whole registry; the caller frees the entries. */
static Entry *load(int *count)
{
	FILE *fp = fopen(registry_file(), "r");
	Entry *entries = NULL;
	char line[FILE_LINE_LEN];
	*count = 0;
	if (!fp)
		return NULL;
	while (fgets(line, sizeof line, fp)) {
		char *name, *data, *type;
		line[strcspn(line, "\r\n")] = 0;
		if (!*line)
			continue;
		name = strchr(line, '\t');
		data = name ? strchr(name + 1, '\t') : NULL;
		type = data ? strchr(data + 1, '\t') : NULL;
		if (name)
			*name++ = 0;
		if (data)
			*data++ = 0;
		if (type)
			*type++ = 0;
		entries = append(entries, count, line, name ? name : "");
		snprintf(entries[*count - 1].data, LINE_MAX_LEN, "%.1023s", data ? data : "");
		if (type && !strcmp(type, "REG_DWORD"))
			entries[*count - 1].type = REG_DWORD;
	}
	fclose(fp);
	return entries;
}

static int save(Entry *entries, int count)
{
	FILE *fp = fopen(registry_file(), "w");
	int i;
	if (!fp)
		return 0;
	for (i = 0; i < count; i++) {
		if (*entries[i].name)
			fprintf(fp, "%s\t%s\t%s%s\n", entries[i].key, entries[i].name, entries[i].data,
				entries[i].type == REG_DWORD ? "\tREG_DWORD" : "");
		else
			fprintf(fp, "%s\n", entries[i].key);
	}
	return fclose(fp) == 0;
}

/* Index of the entry for key and value name ("" for the key itself), or -1. */
static int find(Entry *entries, int count, const char *key, const char *name)
{
	int i;
	for (i = 0; i < count; i++)
		if (!strcasecmp(entries[i].key, key) && !strcasecmp(entries[i].name, name))
			return i;
	return -1;
}

/* The path of a root or of an open handle, or NULL for anything else. */
static const char *key_path(int hkey)
{
	switch ((unsigned int)hkey) {
	case 0x80000000u: return "HKEY_CLASSES_ROOT";
	case 0x80000001u: return "HKEY_CURRENT_USER";
	case 0x80000002u: return "HKEY_LOCAL_MACHINE";
	case 0x80000003u: return "HKEY_USERS";
	}
	if (hkey >= 1 && hkey <= MAX_KEYS)
		return open_keys[hkey - 1];
	return NULL;
}

static int open_handle(const char *path, int *phkResult)
{
	int i;
	for (i = 0; i < MAX_KEYS; i++) {
		if (!open_keys[i]) {
			open_keys[i] = strdup(path);
			*phkResult = i + 1;
			return ERROR_SUCCESS;
		}
	}
	return ERROR_INVALID_PARAMETER;
}

static void join(char *out, const char *parent, const char *sub)
{
	if (sub && *sub)
		snprintf(out, LINE_MAX_LEN, "%s\\%s", parent, sub);
	else
		snprintf(out, LINE_MAX_LEN, "%s", parent);
}

int RegOpenKeyExW(int hkey, const char *lpSubKey, int ulOptions, int samDesired, int *phkResult)
{
	const char *parent = key_path(hkey);
	char path[LINE_MAX_LEN];
	int count, found;
	Entry *entries;
	if (!parent)
		return ERROR_INVALID_HANDLE;
	join(path, parent, lpSubKey);
	entries = load(&count);
	found = find(entries, count, path, "") >= 0 || !strchr(path, '\\');
	free(entries);
	if (!found)
		return ERROR_FILE_NOT_FOUND;
	return open_handle(path, phkResult);
}

int RegCreateKeyExW(int hkey, const char *lpSubKey, int Reserved, int lpClass, int dwOptions,
		    int samDesired, int lpSecurityAttributes, int *phkResult, int lpdwDisposition)
{
	const char *parent = key_path(hkey);
	char path[LINE_MAX_LEN];
	char *sep;
	int count, saved;
	Entry *entries;
	if (!parent)
		return ERROR_INVALID_HANDLE;
	join(path, parent, lpSubKey);
	entries = load(&count);
	/* Each parent below the root gets its own line, then the key itself. */
	for (sep = strchr(path, '\\'); sep; sep = strchr(sep + 1, '\\')) {
		char *next = strchr(sep + 1, '\\');
		if (next)
			*next = 0;
		if (find(entries, count, path, "") < 0)
			entries = append(entries, &count, path, "");
		if (next)
			*next = '\\';
	}
	saved = save(entries, count);
	free(entries);
	if (!saved)
		return ERROR_INVALID_PARAMETER;
	return open_handle(path, phkResult);
}

int RegCloseKey(int hkey)
{
	if (hkey < 1 || hkey > MAX_KEYS || !open_keys[hkey - 1])
		return ERROR_INVALID_HANDLE;
	free(open_keys[hkey - 1]);
	open_keys[hkey - 1] = NULL;
	return ERROR_SUCCESS;
}

/* A REG_SZ value is the string at lpData; a REG_DWORD value is the 4 bytes at lpData, and cbData
 * must be 4. */
int RegSetValueExW(int hkey, const char *lpValueName, int Reserved, int dwType, const char *lpData, int cbData)
{
	const char *path = key_path(hkey);
	int count, i, saved;
	Entry *entries;
	if (!path)
		return ERROR_INVALID_HANDLE;
	if ((dwType != REG_SZ && (dwType != REG_DWORD || cbData != 4)) || !lpData)
		return ERROR_INVALID_PARAMETER;
	entries = load(&count);
	i = find(entries, count, path, lpValueName);
	if (i < 0) {
		entries = append(entries, &count, path, lpValueName);
		i = count - 1;
	}
	if (dwType == REG_DWORD)
		snprintf(entries[i].data, LINE_MAX_LEN, "%d", *(const int *)lpData);
	else
		snprintf(entries[i].data, LINE_MAX_LEN, "%s", lpData);
	entries[i].type = dwType;
	saved = save(entries, count);
	free(entries);
	return saved ? ERROR_SUCCESS : ERROR_INVALID_PARAMETER;
}

/*
 * With a null lpData, gives the type and the size in bytes of the wide string with its null, as
 * the real call does. With a buffer, copies the string and its null, at most *lpcbData bytes.
 * A REG_DWORD value is 4 bytes, and a buffer smaller than that gets ERROR_MORE_DATA.
 */
int RegQueryValueExW(int hkey, const char *lpValueName, int lpReserved, int *lpType, char *lpData, int *lpcbData)
{
	const char *path = key_path(hkey);
	int count, i, size, value, rc = ERROR_SUCCESS;
	Entry *entries;
	if (!path)
		return ERROR_INVALID_HANDLE;
	if (!lpValueName || !*lpValueName)
		return ERROR_FILE_NOT_FOUND;
	entries = load(&count);
	i = find(entries, count, path, lpValueName);
	if (i < 0) {
		free(entries);
		return ERROR_FILE_NOT_FOUND;
	}
	size = (int)strlen(entries[i].data) + 1;
	if (lpType)
		*lpType = entries[i].type;
	if (entries[i].type == REG_DWORD) {
		value = atoi(entries[i].data);
		if (lpData && lpcbData && *lpcbData < 4)
			rc = ERROR_MORE_DATA;
		else if (lpData && lpcbData)
			memcpy(lpData, &value, 4);
		if (lpcbData)
			*lpcbData = 4;
	} else if (lpData && lpcbData) {
		if (size > *lpcbData)
			size = *lpcbData;
		memcpy(lpData, entries[i].data, size);
		*lpcbData = size;
	} else if (lpcbData) {
		*lpcbData = size * 2;
	}
	free(entries);
	return rc;
}

/* PROCESS_INFORMATION, laid out as FrmMain.ProcessInfo. */
typedef struct {
	void *hProcess;
	void *hThread;
	int dwProcessId;
	int dwThreadId;
} PROCESS_INFORMATION;

/*
 * Starts imageName with cmdLine as its one argument and returns at once. Device paths are taken
 * below the current folder, and a bare name is looked for in the device's \Windows folder, here
 * the folder Windows/ in the current folder. Returns 0 when the program can't be started.
 */
int CreateProcess(const char *imageName, const char *cmdLine, void *lpProcessAttributes,
		  void *lpThreadAttributes, int bInheritHandles, int dwCreationFlags, void *lpEnvironment,
		  void *lpszCurrentDir, unsigned char *si, PROCESS_INFORMATION *pi)
{
	char path[LINE_MAX_LEN];
	char *p;
	pid_t pid;
	if (!imageName || !*imageName)
		return 0;
	if (strpbrk(imageName, "\\/"))
		snprintf(path, sizeof path, "./%s", imageName);
	else
		snprintf(path, sizeof path, "Windows/%s", imageName);
	for (p = path; *p; p++)
		if (*p == '\\')
			*p = '/';
	if (access(path, X_OK) != 0)
		return 0;
	pid = fork();
	if (pid < 0)
		return 0;
	if (pid == 0) {
		execl(path, path, cmdLine, (char *)NULL);
		_exit(127);
	}
	if (pi) {
		memset(pi, 0, sizeof *pi);
		pi->dwProcessId = (int)pid;
		pi->hProcess = pi->hThread = (void *)(intptr_t)pid;
	}
	return 1;
}

/* Closes a handle that CreateProcess gave; the child is collected here if it has ended. */
int CloseHandle(void *h)
{
	if (!h)
		return 0;
	waitpid((pid_t)(intptr_t)h, NULL, WNOHANG);
	return 1;
}
