Imports AppFrame.valtetiaOpenGL

' The turns of the toolbox's sky plot (frmPTBox): its eye and compass points are turned about X by
' the tilt and about Y by the bearing (east is +X, south +Z, up +Y).
Public Class SkyPlotTests

   <Fact>
   Public Sub QuarterTurnsAboutXAndYLookUpAndFaceEast()
      Dim l_Eye As New Vector
      l_Eye.Z = 5
      Dim l_Up = RotateX(90, l_Eye)
      Assert.Equal(0, l_Up.X, 9)
      Assert.Equal(-5, l_Up.Y, 9)
      Assert.Equal(0, l_Up.Z, 9)
      Dim l_West = RotateY(90, l_Eye)
      Assert.Equal(-5, l_West.X, 9)
      Assert.Equal(0, l_West.Y, 9)
      Assert.Equal(0, l_West.Z, 9)
      Assert.Equal(5, l_Eye.Z)
   End Sub

End Class
