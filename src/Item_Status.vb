''' <summary>
''' The stock quantities of one item, as GetStockStatus reads them.
''' </summary>
Public Class Item_Status
    Public Qty_OnHand As Double
    Public Qty_Allocated As Double
    Public Qty_Available As Double
    Public Qty_Sales As Double
    Public Qty_OnOrder As Double
    Public Qty_Picked As Double
    Public Qty_Receipt As Double
    Public Qty_Reserved As Double
End Class
