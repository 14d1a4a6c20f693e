/* Stand-in for the two USER32.DLL calls of frmWebUpdate's constructor (Windows' window manager is not
   here). Mono's X11 Windows Forms draws its own title bar, so there is no system menu to change: the
   window's handle stands for its menu, and removing an item from it succeeds without effect. */
#include <stdint.h>

intptr_t GetSystemMenu(intptr_t hWnd, int bRevert)
{
    return bRevert ? 0 : hWnd;
}

int RemoveMenu(intptr_t hMenu, int nPosition, int wFlags)
{
    return hMenu != 0;
}
