#Region " IMPORTS "

Imports System.Drawing.Printing

Imports RegNum
Imports AstroTBox
Imports DataTree
Imports DataWords.DataWords
Imports DataPanel
Imports mvDataTree
Imports DataImage
Imports DataCombo
Imports ppMaths.Numbers
Imports Photography
Imports photocat.AF_Utilities

#End Region

Partial Public Class frmCtgMain
  Inherits AppFrame.AF_TemplateForm

#Region " FORM ELEMENTS "

#End Region


End Class
