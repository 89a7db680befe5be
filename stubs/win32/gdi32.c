/* Stand-in for Windows' gdi32.dll under Mono: the pixel format calls of valtetiaOpenGL, with no
   renderer behind them; each answers success. */
int ChoosePixelFormat(int hDC, const void *ppfd)
{
    return 1;
}

int SetPixelFormat(int hDC, int iPixelFormat, const void *ppfd)
{
    return 1;
}

int SwapBuffers(int hDC)
{
    return 1;
}
