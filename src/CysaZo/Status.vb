' Ten status values, numbered by declaration order from Data_Entry as 0 to Others as 9, so
' reordering changes their numbers.
Imports System.Web.HttpContext

Namespace CysaZo
    Public Enum Status
        Data_Entry
        Waiting
        Back_Order
        Putaway
        Picking
        Picked
        Despatched
        Closed
        Deleted
        Others
    End Enum
End Namespace
