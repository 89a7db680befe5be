/* Stand-in for Windows' glu32.dll under Mono: the quadric and view calls of valtetiaOpenGL, with
   no renderer behind them; gluNewQuadric answers with a quadric and the others draw nothing. */
int gluNewQuadric(void) { return 1; }
void gluDeleteQuadric(int state) {}
void gluCylinder(int qobj, double baseRadius, double topRadius, double height, int slices, int stacks) {}
void gluDisk(int qobj, double innerRadius, double outerRadius, int slices, int loops) {}
void gluSphere(int qobj, double radius, int slices, int stacks) {}
void gluLookAt(double eyeX, double eyeY, double eyeZ, double centreX, double centreY, double centreZ, double upX, double upY, double upZ) {}
void gluPerspective(double fovy, double aspect, double zNear, double zFar) {}
void gluQuadricDrawStyle(int qobj, int drawStyle) {}
void gluQuadricNormals(int qobj, int normals) {}
void gluQuadricTexture(int qobj, int textureCoords) {}
