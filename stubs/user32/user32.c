/* Stand-in for user32.dll's SendMessageA, which does not exist here: the viewer sends
   LVM_SETICONSPACING, and Mono's ListView lays out its icons itself, so the message is
   accepted and nothing else is done. */
int SendMessageA(int hwnd, int msg, int wParam, int lParam)
{
    return 0;
}
