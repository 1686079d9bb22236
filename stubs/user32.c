/* Stand-in for Windows' user32, which is not to be had here: the two functions that iListen2
   declares. Mono answers a Declare for "user32" from its own support library, which has no
   SetWindowLongA, so it loads this libuser32.so from the program's folder instead. Each window's
   values are kept in memory; nothing changes on screen. */
#define SLOTS 256

static struct { int hwnd, index, value; } slots[SLOTS];
static int used;

static int *slot(int hwnd, int index)
{
    for (int i = 0; i < used; i++)
        if (slots[i].hwnd == hwnd && slots[i].index == index)
            return &slots[i].value;
    if (used == SLOTS)
        return 0;
    slots[used].hwnd = hwnd;
    slots[used].index = index;
    slots[used].value = 0;
    return &slots[used++].value;
}

int GetWindowLongA(int hwnd, int index)
{
    int *value = slot(hwnd, index);
    return value ? *value : 0;
}

int SetWindowLongA(int hwnd, int index, int new_value)
{
    int *value = slot(hwnd, index);
    int old = 0;
    if (value) {
        old = *value;
        *value = new_value;
    }
    return old;
}
