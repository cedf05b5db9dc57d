/*
 * Plain stand-in for the few Windows calls the project makes (winmm, uxtheme, shell32, comctl32,
 * kernel32, ole32); Windows is not to be had on this host. The calling assemblies' .dll.config
 * files map those DLLs here. Only the entry points the code calls, with the types its
 * declarations give them (handles travel as 32-bit ints in the Visual Basic ones).
 */
#include <stdlib.h>
#include <string.h>
#include <unistd.h>
#include <sys/stat.h>

/* winmm: no sound device here. A missing file fails as PlaySound does; an empty path (stop) or
 * a readable file succeeds without sound. */
int PlaySoundA(const char *sound, void *module, unsigned flags)
{
	return sound == NULL || sound[0] == 0 || access(sound, R_OK) == 0;
}

/* uxtheme: no visual styles on this host, so callers draw their own look. */
int IsAppThemed(void)
{
	return 0;
}

/* shell32 SHGetFileInfoA, with SHFILEINFO as the Visual Basic caller lays it out. */
typedef struct {
	int icon;
	int iconIndex;
	int attributes;
	char displayName[260];
	char typeName[80];
} FileInfo;

#define SYSTEM_IMAGE_LIST 1
#define FILE_ICON 1
#define FOLDER_ICON 2

int SHGetFileInfoA(const char *path, int attributes, FileInfo *info, int size, int flags)
{
	struct stat st;
	const char *name, *ext;
	if (path == NULL || stat(path, &st) != 0)
		return 0;
	name = strrchr(path, '/');
	name = name != NULL && name[1] != 0 ? name + 1 : path;
	memset(info, 0, sizeof(FileInfo));
	strncpy(info->displayName, name, sizeof(info->displayName) - 1);
	ext = strrchr(name, '.');
	if (S_ISDIR(st.st_mode))
		strcpy(info->typeName, "File folder");
	else if (ext == NULL || ext == name || strlen(ext) > 60)
		strcpy(info->typeName, "File");
	else {
		char *c;
		strcpy(info->typeName, ext + 1);
		for (c = info->typeName; *c; c++)
			if (*c >= 'a' && *c <= 'z')
				*c -= 'a' - 'A';
		strcat(info->typeName, " File");
	}
	info->iconIndex = S_ISDIR(st.st_mode) ? FOLDER_ICON : FILE_ICON;
	return SYSTEM_IMAGE_LIST;
}

/* comctl32: the system image list here holds blank icons, so drawing one leaves the target as
 * it is. */
int ImageList_Draw(int imageList, int index, int hdc, int x, int y, int style)
{
	return imageList == SYSTEM_IMAGE_LIST && (index == FILE_ICON || index == FOLDER_ICON);
}

/* shell32 ShellExecuteEx, with SHELLEXECUTEINFO as the Visual Basic caller lays it out. No shell
 * here: the verb (a properties sheet) shows nothing; a missing file fails as the shell does. */
typedef struct {
	int size, mask, window;
	const char *verb, *file, *parameters, *directory;
	int show, instance, idList;
	const char *className;
	int classKey, hotKey, icon, process;
} ExecuteInfo;

int ShellExecuteEx(ExecuteInfo *info)
{
	int found = info->file != NULL && access(info->file, F_OK) == 0;
	info->instance = found ? 42 : 2;
	info->process = 0;
	return found;
}

/* kernel32 */
int lstrcatA(char *to, const char *from)
{
	return (int)(long)strcat(to, from);
}

/* shell32 SHBrowseForFolder: no dialog here, so the folder "picked" is the current directory.
 * The item list handed out is a small id (the callers keep it in a 32-bit int), freed by
 * CoTaskMemFree. */
#define MAX_LISTS 16
static char *lists[MAX_LISTS];

int SHBrowseForFolder(void *browseInfo)
{
	int id;
	for (id = 1; id <= MAX_LISTS; id++)
		if (lists[id - 1] == NULL) {
			lists[id - 1] = getcwd(NULL, 0);
			return lists[id - 1] != NULL ? id : 0;
		}
	return 0;
}

int SHGetPathFromIDList(int id, char *path)
{
	if (id < 1 || id > MAX_LISTS || lists[id - 1] == NULL || strlen(lists[id - 1]) >= 260)
		return 0;
	strcpy(path, lists[id - 1]);
	return 1;
}

/* ole32 */
void CoTaskMemFree(int id)
{
	if (id >= 1 && id <= MAX_LISTS) {
		free(lists[id - 1]);
		lists[id - 1] = NULL;
	}
}
