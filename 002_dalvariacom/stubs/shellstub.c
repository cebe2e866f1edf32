/* Stand-in for the Windows DLLs that DsBrowseForFolderDialog calls and Linux lacks: shell32.dll
 * (SHBrowseForFolder, SHGetPathFromIDList), user32.dll (SetWindowText) and ole32.dll
 * (CoTaskMemFree). setup.sh builds it with gcc as libshell32.so, libuser32.so and libole32.so,
 * which Mono loads in their place from beside dalvariacom.dll.
 * The folder browser is the terminal: it shows the prompt and reads the chosen folder as one line
 * of standard input; an empty line or the end of input is a cancel. */
#include <stdint.h>
#include <stdio.h>
#include <stdlib.h>
#include <string.h>
#include <sys/stat.h>

#define BFFM_INITIALIZED 1
#define MAX_PATH 260
#define MAX_CHOICES 64
#define BROWSER_WINDOW 1 /* the handle that the browser window's callback is given */

typedef intptr_t (*BrowseCallbackProc)(intptr_t hwnd, int32_t msg, intptr_t lParam, intptr_t lpData);

/* BROWSEINFO as the VB structure declares it: Integer fields are 32-bit, the strings (UTF-8
 * here) and the callback pointer-sized. */
typedef struct {
	int32_t hwndOwner;
	int32_t pidlRoot;
	char *pszDisplayName;
	char *lpszTitle;
	int32_t ulFlags;
	BrowseCallbackProc lpfn;
	int32_t lParam;
	int32_t iImage;
} BROWSEINFO;

static char *choices[MAX_CHOICES]; /* the item id n names choices[n - 1] */

int32_t SHBrowseForFolder(BROWSEINFO *bi)
{
	char line[4096];
	int32_t id = 1;

	if (bi->lpfn)
		bi->lpfn(BROWSER_WINDOW, BFFM_INITIALIZED, 0, bi->lParam);
	printf("%s\n> ", bi->lpszTitle ? bi->lpszTitle : "");
	fflush(stdout);
	if (!fgets(line, sizeof line, stdin))
		return 0;
	line[strcspn(line, "\r\n")] = 0;
	if (!line[0])
		return 0;
	while (id <= MAX_CHOICES && choices[id - 1])
		id++;
	if (id > MAX_CHOICES)
		return 0;
	choices[id - 1] = strdup(line);
	return id;
}

/* Writes the chosen path into the caller's MAX_PATH buffer; 1 when it is an existing folder. */
int32_t SHGetPathFromIDList(int32_t id, char *path)
{
	struct stat st;

	if (id < 1 || id > MAX_CHOICES || !choices[id - 1])
		return 0;
	snprintf(path, MAX_PATH, "%s", choices[id - 1]);
	return stat(path, &st) == 0 && S_ISDIR(st.st_mode);
}

int32_t SetWindowText(int32_t hwnd, const char *text)
{
	printf("[window %d title] %s\n", hwnd, text);
	fflush(stdout);
	return 1;
}

void CoTaskMemFree(int32_t id)
{
	if (id >= 1 && id <= MAX_CHOICES) {
		free(choices[id - 1]);
		choices[id - 1] = NULL;
	}
}
