' Partial search form derived from a template form, holding a print document.
Partial Public Class frmSearch
    Inherits AppFrame.AF_TemplateForm

#Region " Print Properties "
    ''' <summary>
    ''' WithEvents lets Handles clauses receive this document's print events.
    ''' </summary>
    Private WithEvents me_PrinterDoc As System.Drawing.Printing.PrintDocument
#End Region

#Region " Windows Form Designer generated code "
#End Region

End Class
