/* Stand-in for Windows' opengl32.dll under Mono: the wgl and gl calls of valtetiaOpenGL, with
   no renderer behind them; the wgl calls answer success and the gl calls draw nothing. */
int wglCreateContext(int hDC) { return 1; }
int wglDeleteContext(int hGLRC) { return 1; }
int wglMakeCurrent(int hDC, int hGLRC) { return 1; }

void glBegin(int mode) {}
void glCallList(int list) {}
void glClear(int mask) {}
void glClearColor(float red, float green, float blue, float alpha) {}
void glClearIndex(float c) {}
void glClearDepth(double depth) {}
void glClipPlane(int plane, const double *equation) {}
void glColor3f(float red, float green, float blue) {}
void glEnable(int capability) {}
void glEnd(void) {}
void glEndList(void) {}
void glFlush(void) {}
void glIndexi(int c) {}
void glLightfv(int light, int pname, const float *params) {}
void glLoadIdentity(void) {}
void glMaterialfv(int face, int pname, const float *params) {}
void glMatrixMode(int mode) {}
void glNewList(int list, int mode) {}
void glOrtho(double left, double right, double bottom, double top, double zNear, double zFar) {}
void glPopMatrix(void) {}
void glPushMatrix(void) {}
void glRotated(double angle, double x, double y, double z) {}
void glShadeModel(int mode) {}
void glTranslated(double x, double y, double z) {}
void glVertex3d(double x, double y, double z) {}
