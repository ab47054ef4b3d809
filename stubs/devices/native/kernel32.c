/* Stand-in for kernel32's GlobalFree: the plug-in only frees handles it never allocated, so there
   is nothing to free; NULL is Windows' answer for success. */
int GlobalFree(int handle)
{
    return 0;
}
