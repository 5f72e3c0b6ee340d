/*
 * Stand-in for the Windows DLLs user32, kernel32 and dnsapi, answering the declarations of
 * 011_SyteTra (WinAPI.vb; HotKeys in AdditionalClasses.vb) under Mono on Linux.
 * SyteTra.dll.config maps those DLL names to this library (libwinapi.so beside SyteTra.dll).
 *
 * There is no Windows window manager here: the window calls change nothing and return FALSE,
 * the answer Windows gives for a call it did not carry out, and no global hotkey can be
 * registered. GetCurrentThreadId gives the thread ID of the system. DnsQuery_W is not
 * answered (Dns.GetSrvRecords only calls it on Windows), so there is never a record list
 * for DnsRecordListFree to free.
 */
#define _GNU_SOURCE
#include <unistd.h>
#include <sys/syscall.h>

/* user32 */
int SetForegroundWindow(void *hWnd) { (void)hWnd; return 0; }
int ShowWindow(void *hWnd, int nCmdShow) { (void)hWnd; (void)nCmdShow; return 0; }
int SetWindowPos(int hWnd, int hWndInsertAfter, int X, int Y, int cx, int cy, int uFlags)
{
    (void)hWnd; (void)hWndInsertAfter; (void)X; (void)Y; (void)cx; (void)cy; (void)uFlags;
    return 0;
}
int RegisterHotKey(int hWnd, int id, int fsModifiers, int vk)
{
    (void)hWnd; (void)id; (void)fsModifiers; (void)vk;
    return 0;
}
int UnregisterHotKey(int hWnd, int id) { (void)hWnd; (void)id; return 0; }

/* kernel32 */
int GetCurrentThreadId(void) { return (int)syscall(SYS_gettid); }

/* dnsapi */
void DnsRecordListFree(void *pRecordList, int FreeType) { (void)pRecordList; (void)FreeType; }
