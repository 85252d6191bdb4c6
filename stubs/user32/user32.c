/* Stand-in for Windows' user32.dll (SetParent, IsWindowVisible), which Mono does not have.
   The windows are Mono WinForms controls, so both calls are handed to the program that
   registered itself with RegisterWindowFunctions (the stand-in host in stubs/Host). */
typedef int (*SetParentFunction)(int child, int parent);
typedef int (*IsWindowVisibleFunction)(int window);

static SetParentFunction setParent;
static IsWindowVisibleFunction isWindowVisible;

void RegisterWindowFunctions(SetParentFunction setParentFunction, IsWindowVisibleFunction isWindowVisibleFunction)
{
    setParent = setParentFunction;
    isWindowVisible = isWindowVisibleFunction;
}

int SetParent(int child, int parent)
{
    return setParent ? setParent(child, parent) : 0;
}

int IsWindowVisible(int window)
{
    return isWindowVisible ? isWindowVisible(window) : 0;
}
