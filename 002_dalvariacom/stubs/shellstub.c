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
#define BROWSER_WINDOW 1 /* the handle that the browser window's callback is given */

typedef intptr_t (*BrowseCallbackProc)(intptr_t hwnd, int32_t msg, intptr_t lParam, intptr_t lpData);

/* BROWSEINFO as the VB structure declares it: Integer fields are 32-bit, handles, the strings
 * (UTF-8 here) and the callback pointer-sized. */
typedef struct {
	intptr_t hwndOwner;
	intptr_t pidlRoot;
	char *pszDisplayName;
	char *lpszTitle;
	int32_t ulFlags;
	BrowseCallbackProc lpfn;
	intptr_t lParam;
	int32_t iImage;
} BROWSEINFO;

/* The item list handed back is the chosen path itself, in memory that CoTaskMemFree frees; NULL
 * is a cancel. */
char *SHBrowseForFolder(BROWSEINFO *bi)
{
	char line[4096];

	if (bi->lpfn)
		bi->lpfn(BROWSER_WINDOW, BFFM_INITIALIZED, 0, bi->lParam);
	printf("%s\n> ", bi->lpszTitle ? bi->lpszTitle : "");
	fflush(stdout);
	if (!fgets(line, sizeof line, stdin))
		return NULL;
	line[strcspn(line, "\r\n")] = 0;
	if (!line[0])
		return NULL;
	return strdup(line);
}

/* Writes the chosen path into the caller's MAX_PATH buffer; 1 when it is an existing folder. */
int32_t SHGetPathFromIDList(const char *pidl, char *path)
{
	struct stat st;

	snprintf(path, MAX_PATH, "%s", pidl);
	return stat(path, &st) == 0 && S_ISDIR(st.st_mode);
}

int32_t SetWindowText(int32_t hwnd, const char *text)
{
	printf("[window %d title] %s\n", hwnd, text);
	fflush(stdout);
	return 1;
}

void CoTaskMemFree(void *pv)
{
	free(pv);
}
