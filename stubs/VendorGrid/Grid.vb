' Stand-in for the vendor's grid wrapper SkiData.Windows.Forms.Grid (a DevExpress GridControl
' with a default image alignment), which can't be had here: the DevExpress stand-in's GridControl
' with the member frmCriteria sets.

Public Class Grid
    Inherits DevExpress.XtraGrid.GridControl

    Public Enum ImageAlignment
        near
    End Enum

    ''' <summary>Where the images of the cells stand (kept; the cells here show text).</summary>
    Public Property DefaultImageAlignment() As ImageAlignment
End Class
