' Carries one product's attributes between a web page and the database, and runs the stored
' procedures that list locations, update unit-of-measure measures, set a preferred location,
' update a product and delete it. A caller first sets the _Selected properties, which only store
' strings in private fields, then calls one method. Each method copies those fields into a
' positional sp_Parms array, runs the procedure through DBQuery on a connection it opens itself,
' and closes the reader and connection in Finally. ItemUOM2LevelUpdate, ItemCodeUpdate and
' ItemCodeDelete keep the procedure's sqlstatus and sqlmsg for SQLstatus_Selected and
' SQLmsg_Selected, while PreferredLocationUpdate keeps only the status. Errors raised inside each
' Try are shown through Msgbox instead of being thrown.
Imports Microsoft.VisualBasic
Imports System
Imports System.Data
Imports System.Data.Odbc
Imports System.Web.UI
Imports System.Web.UI.WebControls

''' <summary>
''' An instance keeps its field values between calls, so it serves one product at a time; a later
''' call reuses any value that was not set again.
''' </summary>
Public Class modProductClass
    ''' <summary>
    ''' Class-level Dim fields are Private. Every string field starts as Nothing until its property
    ''' is set, and the methods pass these fields to sp_Parms as they are.
    ''' </summary>
    Dim cls_Client, cls_Customer, cls_Supplier, cls_Order, cls_Reference As String
    Dim cls_Line, cls_Item, cls_Date As String
    Dim cls_Zone, cls_LineStatus, cls_Grade, cls_Status As String
    Dim cls_Location, cls_CustItemNo As String
    Dim cls_Grid As Control
    Dim cls_ProductClass, cls_ItemDescription, cls_PalletCfg As String
    Dim cls_ProdGrp, cls_Category, cls_SubCategory, cls_SubCategory1, cls_SubCategory2 As String
    Dim cls_SubCategory3, cls_SubCategory4, cls_SubCategory5 As String
    Dim cls_Tolerance, cls_Reorder, cls_MaxStock, cls_Sample, cls_PreAlert, cls_NumSerial As String
    Dim cls_ShelfLife, cls_Zone_Flag As String
    Dim cls_StackFactor, cls_NestingFactor As String
    Dim cls_DualUOM_Flag, cls_Bonded_Flag, cls_Batch_Flag, cls_Lot_Flag, cls_Expiry_Flag, cls_Prod_Flag As String
    Dim cls_Size_Flag, cls_Color_Flag, cls_Class_Flag, cls_Weight_Flag, cls_Dimensions_Flag, cls_Serial_Flag As String
    Dim cls_Supplier_Flag, cls_Owner_Flag, cls_CountryOrigin_Flag, cls_NonStandardPack_Flag As String
    Dim cls_Alternate, cls_Substitute, cls_BillingUOM, cls_BillingGrp, cls_BillUnit, cls_StorageGrp As String
    Dim cls_PickSeq, cls_CurrencyType, cls_FOB, cls_Landed, cls_ExWork, cls_Retail, cls_Dealer, cls_Export As String
    Dim cls_ABCclass, cls_ABCvalue, cls_CCfrequency, cls_ImageFile As String
    Dim cls_DGflag, cls_UNcode, cls_HazChemCode, cls_IMOclass, cls_Remarks, cls_PickTolerance As String
    Dim cls_QuarantineDay, cls_Brand, cls_PickUnit As String
    Dim cls_ItemHeight, cls_ItemDepth, cls_ItemWidth As String
    Dim cls_ItemWeight As String
    Dim cls_StorageUnit, cls_PalletHeight, cls_PalletDepth, cls_PalletWidth, cls_PalletWeight, cls_ItemQty As String
    Dim cls_SQLmsg As String
    ''' <summary>
    ''' A new instance holds 0 here, so SQLstatus_Selected reads 0 before any update has run.
    ''' </summary>
    Dim cls_SQLstatus As Long

#Region "Product Code Field Properties"

    ''' <summary>
    ''' Holds the message from the last procedure that returned one. Only ItemUOM2LevelUpdate,
    ''' ItemCodeDelete and ItemCodeUpdate write it, empty until the procedure answers.
    ''' PreferredLocationUpdate shows its own message and leaves this value unchanged.
    ''' </summary>
    Public Property SQLmsg_Selected As String
        Get
            SQLmsg_Selected = cls_SQLmsg
        End Get
        Set(value As String)
            cls_SQLmsg = value
        End Set
    End Property
    ''' <summary>
    ''' Each update method sets this to -1 before its call, so a call that fails or whose procedure
    ''' returns no row reads -1 here.
    ''' </summary>
    Public Property SQLstatus_Selected As Long
        Get
            SQLstatus_Selected = cls_SQLstatus
        End Get
        Set(value As Long)
            cls_SQLstatus = value
        End Set
    End Property


    ''' <summary>
    ''' Every property below reads and writes one backing field with no check or conversion,
    ''' returning its value by assigning to the property name.
    ''' </summary>
    Public Property Client_Selected As String
        Get
            Client_Selected = cls_Client
        End Get
        Set(value As String)
            cls_Client = value
        End Set
    End Property

    ''' <summary>
    ''' Customer, Supplier, Order and Reference are stored only; none of the methods below reads
    ''' them.
    ''' </summary>
    Public Property Customer_Selected As String
        Get
            Customer_Selected = cls_Customer
        End Get
        Set(value As String)
            cls_Customer = value
        End Set
    End Property

    Public Property Supplier_Selected As String
        Get
            Supplier_Selected = cls_Supplier
        End Get
        Set(value As String)
            cls_Supplier = value
        End Set
    End Property

    ''' <summary>
    ''' Client and Item identify the product for every method below except Loadlocation, which takes
    ''' its own client and item arguments.
    ''' </summary>
    Public Property Item_Selected As String
        Get
            Item_Selected = cls_Item
        End Get
        Set(value As String)
            cls_Item = value
        End Set
    End Property

    Public Property Status_Selected As String
        Get
            Status_Selected = cls_Status
        End Get
        Set(value As String)
            cls_Status = value
        End Set
    End Property

    ''' <summary>
    ''' ItemCodeUpdate sends Grade and Status as strings of size 50.
    ''' </summary>
    Public Property Grade_Selected As String
        Get
            Grade_Selected = cls_Grade
        End Get
        Set(value As String)
            cls_Grade = value
        End Set
    End Property
    ''' <summary>
    ''' ItemCodeUpdate is the only method below that reads ProductClass, ItemDescription, ProdGrp,
    ''' ReOrder, MaxStock, Grade, Status, Retail, ImageFile and Brand.
    ''' </summary>
    Public Property ProductClass_Selected As String
        Get
            ProductClass_Selected = cls_ProductClass
        End Get
        Set(value As String)
            cls_ProductClass = value
        End Set
    End Property

    Public Property Order_Selected As String
        Get
            Order_Selected = cls_Order
        End Get
        Set(value As String)
            cls_Order = value
        End Set
    End Property

    Public Property Reference_Selected As String
        Get
            Reference_Selected = cls_Reference
        End Get
        Set(value As String)
            cls_Reference = value
        End Set
    End Property

    ''' <summary>
    ''' ItemCodeUpdate sends MaxStock and ReOrder as Numeric with size 20. They are held as text,
    ''' and nothing in this class checks that they hold numbers.
    ''' </summary>
    Public Property MaxStock_Selected As String
        Get
            MaxStock_Selected = cls_MaxStock
        End Get
        Set(value As String)
            cls_MaxStock = value
        End Set
    End Property

    Public Property ReOrder_Selected As String
        Get
            ReOrder_Selected = cls_Reorder
        End Get
        Set(value As String)
            cls_Reorder = value
        End Set
    End Property

    Public Property BillingUOM_Selected As String
        Get
            BillingUOM_Selected = cls_BillingUOM
        End Get
        Set(value As String)
            cls_BillingUOM = value
        End Set
    End Property

    Public Property QuarantineDay_Selected As String
        Get
            QuarantineDay_Selected = cls_QuarantineDay
        End Get
        Set(value As String)
            cls_QuarantineDay = value
        End Set
    End Property

    Public Property Brand_Selected As String
        Get
            Brand_Selected = cls_Brand
        End Get
        Set(value As String)
            cls_Brand = value
        End Set
    End Property

    Public Property ProdGrp_Selected As String
        Get
            ProdGrp_Selected = cls_ProdGrp
        End Get
        Set(value As String)
            cls_ProdGrp = value
        End Set
    End Property

    Public Property ABCclass_Selected As String
        Get
            ABCclass_Selected = cls_ABCclass
        End Get
        Set(value As String)
            cls_ABCclass = value
        End Set
    End Property

    Public Property ABCvalue_Selected As String
        Get
            ABCvalue_Selected = cls_ABCvalue
        End Get
        Set(value As String)
            cls_ABCvalue = value
        End Set
    End Property

    Public Property CCfrequency_Selected As String
        Get
            CCfrequency_Selected = cls_CCfrequency
        End Get
        Set(value As String)
            cls_CCfrequency = value
        End Set
    End Property

    Public Property ImageFile_Selected As String
        Get
            ImageFile_Selected = cls_ImageFile
        End Get
        Set(value As String)
            cls_ImageFile = value
        End Set
    End Property

    Public Property DGflag_Selected As String
        Get
            DGflag_Selected = cls_DGflag
        End Get
        Set(value As String)
            cls_DGflag = value
        End Set
    End Property

    Public Property UNcode_Selected As String
        Get
            UNcode_Selected = cls_UNcode
        End Get
        Set(value As String)
            cls_UNcode = value
        End Set
    End Property

    Public Property HazChemCode_Selected As String
        Get
            HazChemCode_Selected = cls_HazChemCode
        End Get
        Set(value As String)
            cls_HazChemCode = value
        End Set
    End Property

    Public Property IMOclass_Selected As String
        Get
            IMOclass_Selected = cls_IMOclass
        End Get
        Set(value As String)
            cls_IMOclass = value
        End Set
    End Property

    Public Property PickTolerance_Selected As String
        Get
            PickTolerance_Selected = cls_PickTolerance
        End Get
        Set(value As String)
            cls_PickTolerance = value
        End Set
    End Property

    Public Property Remarks_Selected As String
        Get
            Remarks_Selected = cls_Remarks
        End Get
        Set(value As String)
            cls_Remarks = value
        End Set
    End Property

    ''' <summary>
    ''' ItemCodeUpdate sends the description with size 80, the only parameter in this class wider
    ''' than 50.
    ''' </summary>
    Public Property ItemDescription_Selected As String
        Get
            ItemDescription_Selected = cls_ItemDescription
        End Get
        Set(value As String)
            cls_ItemDescription = value
        End Set
    End Property

    Public Property Location_Selected As String
        Get
            Location_Selected = cls_Location
        End Get
        Set(value As String)
            cls_Location = value
        End Set
    End Property

    Public Property Zone_Flag_Selected As String
        Get
            Zone_Flag_Selected = cls_Zone_Flag
        End Get
        Set(value As String)
            cls_Zone_Flag = value
        End Set
    End Property

    Public Property CustItemNo_Selected As String
        Get
            CustItemNo_Selected = cls_CustItemNo
        End Get
        Set(value As String)
            cls_CustItemNo = value
        End Set
    End Property

    ''' <summary>
    ''' ItemCodeUpdate sends Retail as Numeric with size 15. Export, Dealer, Landed, ExWork and FOB
    ''' are stored only and not sent by the methods below.
    ''' </summary>
    Public Property Retail_Selected As String
        Get
            Retail_Selected = cls_Retail
        End Get
        Set(value As String)
            cls_Retail = value
        End Set
    End Property

    Public Property Export_Selected As String
        Get
            Export_Selected = cls_Export
        End Get
        Set(value As String)
            cls_Export = value
        End Set
    End Property

    Public Property Dealer_Selected As String
        Get
            Dealer_Selected = cls_Dealer
        End Get
        Set(value As String)
            cls_Dealer = value
        End Set
    End Property

    Public Property Landed_Selected As String
        Get
            Landed_Selected = cls_Landed
        End Get
        Set(value As String)
            cls_Landed = value
        End Set
    End Property

    Public Property ExWork_Selected As String
        Get
            ExWork_Selected = cls_ExWork
        End Get
        Set(value As String)
            cls_ExWork = value
        End Set
    End Property

    Public Property FOB_Selected As String
        Get
            FOB_Selected = cls_FOB
        End Get
        Set(value As String)
            cls_FOB = value
        End Set
    End Property

    ''' <summary>
    ''' ItemUOM2LevelUpdate sends the pick unit third, after client and item and before the four
    ''' measures and the quantity.
    ''' </summary>
    Public Property PickUnit_Selected As String
        Get
            PickUnit_Selected = cls_PickUnit
        End Get
        Set(value As String)
            cls_PickUnit = value
        End Set
    End Property

    ''' <summary>
    ''' ItemUOM2LevelUpdate sends height, depth, width, weight and quantity in that order as Numeric
    ''' with size 15. They are held as text, and nothing here checks that they are numbers.
    ''' </summary>
    Public Property ItemHeight_Selected As String
        Get
            ItemHeight_Selected = cls_ItemHeight
        End Get
        Set(value As String)
            cls_ItemHeight = value
        End Set
    End Property

    Public Property ItemDepth_Selected As String
        Get
            ItemDepth_Selected = cls_ItemDepth
        End Get
        Set(value As String)
            cls_ItemDepth = value
        End Set
    End Property

    Public Property ItemWidth_Selected As String
        Get
            ItemWidth_Selected = cls_ItemWidth
        End Get
        Set(value As String)
            cls_ItemWidth = value
        End Set
    End Property

    Public Property ItemWeight_Selected As String
        Get
            ItemWeight_Selected = cls_ItemWeight
        End Get
        Set(value As String)
            cls_ItemWeight = value
        End Set
    End Property

    ''' <summary>
    ''' StorageUnit and the pallet measures are stored only; none of the methods below sends them.
    ''' </summary>
    Public Property StorageUnit_Selected As String
        Get
            StorageUnit_Selected = cls_StorageUnit
        End Get
        Set(value As String)
            cls_StorageUnit = value
        End Set
    End Property

    Public Property PalletHeight_Selected As String
        Get
            PalletHeight_Selected = cls_PalletHeight
        End Get
        Set(value As String)
            cls_PalletHeight = value
        End Set
    End Property

    Public Property PalletDepth_Selected As String
        Get
            PalletDepth_Selected = cls_PalletDepth
        End Get
        Set(value As String)
            cls_PalletDepth = value
        End Set
    End Property

    Public Property PalletWidth_Selected As String
        Get
            PalletWidth_Selected = cls_PalletWidth
        End Get
        Set(value As String)
            cls_PalletWidth = value
        End Set
    End Property

    Public Property ItemQty_Selected As String
        Get
            ItemQty_Selected = cls_ItemQty
        End Get
        Set(value As String)
            cls_ItemQty = value
        End Set
    End Property

    Public Property StorageGrp_Selected As String
        Get
            StorageGrp_Selected = cls_StorageGrp
        End Get
        Set(value As String)
            cls_StorageGrp = value
        End Set
    End Property

    Public Property PickSeq_Selected As String
        Get
            PickSeq_Selected = cls_PickSeq
        End Get
        Set(value As String)
            cls_PickSeq = value
        End Set
    End Property

    Public Property CurrencyType_Selected As String
        Get
            CurrencyType_Selected = cls_CurrencyType
        End Get
        Set(value As String)
            cls_CurrencyType = value
        End Set
    End Property

    Public Property BillUnit_Selected As String
        Get
            BillUnit_Selected = cls_BillUnit
        End Get
        Set(value As String)
            cls_BillUnit = value
        End Set
    End Property
    Public Property BillingGrp_Selected As String
        Get
            BillingGrp_Selected = cls_BillingGrp
        End Get
        Set(value As String)
            cls_BillingGrp = value
        End Set
    End Property

    Public Property Substitute_Selected As String
        Get
            Substitute_Selected = cls_Substitute
        End Get
        Set(value As String)
            cls_Substitute = value
        End Set
    End Property

    Public Property Alternate_Selected As String
        Get
            Alternate_Selected = cls_Alternate
        End Get
        Set(value As String)
            cls_Alternate = value
        End Set
    End Property

    ''' <summary>
    ''' None of the _Flag properties is read by the methods below.
    ''' </summary>
    Public Property DualUOM_Flag_Selected As String
        Get
            DualUOM_Flag_Selected = cls_DualUOM_Flag
        End Get
        Set(value As String)
            cls_DualUOM_Flag = value
        End Set
    End Property

    Public Property Bonded_Flag_Selected As String
        Get
            Bonded_Flag_Selected = cls_Bonded_Flag
        End Get
        Set(value As String)
            cls_Bonded_Flag = value
        End Set
    End Property

    Public Property Batch_Flag_Selected As String
        Get
            Batch_Flag_Selected = cls_Batch_Flag
        End Get
        Set(value As String)
            cls_Batch_Flag = value
        End Set
    End Property

    Public Property Lot_Flag_Selected As String
        Get
            Lot_Flag_Selected = cls_Lot_Flag
        End Get
        Set(value As String)
            cls_Lot_Flag = value
        End Set
    End Property

    Public Property Expiry_Flag_Selected As String
        Get
            Expiry_Flag_Selected = cls_Expiry_Flag
        End Get
        Set(value As String)
            cls_Expiry_Flag = value
        End Set
    End Property

    Public Property Prod_Flag_Selected As String
        Get
            Prod_Flag_Selected = cls_Prod_Flag
        End Get
        Set(value As String)
            cls_Prod_Flag = value
        End Set
    End Property

    Public Property Size_Flag_Selected As String
        Get
            Size_Flag_Selected = cls_Size_Flag
        End Get
        Set(value As String)
            cls_Size_Flag = value
        End Set
    End Property

    Public Property Color_Flag_Selected As String
        Get
            Color_Flag_Selected = cls_Color_Flag
        End Get
        Set(value As String)
            cls_Color_Flag = value
        End Set
    End Property

    Public Property Class_Flag_Selected As String
        Get
            Class_Flag_Selected = cls_Class_Flag
        End Get
        Set(value As String)
            cls_Class_Flag = value
        End Set
    End Property

    Public Property Weight_Flag_Selected As String
        Get
            Weight_Flag_Selected = cls_Weight_Flag
        End Get
        Set(value As String)
            cls_Weight_Flag = value
        End Set
    End Property

    Public Property Zone_Selected As String
        Get
            Zone_Selected = cls_Zone
        End Get
        Set(value As String)
            cls_Zone = value
        End Set
    End Property

    Public Property Dimensions_Flag_Selected As String
        Get
            Dimensions_Flag_Selected = cls_Dimensions_Flag
        End Get
        Set(value As String)
            cls_Dimensions_Flag = value
        End Set
    End Property

    Public Property Serial_Flag_Selected As String
        Get
            Serial_Flag_Selected = cls_Serial_Flag
        End Get
        Set(value As String)
            cls_Serial_Flag = value
        End Set
    End Property


    ''' <summary>
    ''' Unlike its neighbours, this property's name keeps the cls_ prefix, so callers must use it as
    ''' spelled.
    ''' </summary>
    Public Property cls_Supplier_Flag_Selected As String
        Get
            cls_Supplier_Flag_Selected = cls_Supplier_Flag
        End Get
        Set(value As String)
            cls_Supplier_Flag = value
        End Set
    End Property


    Public Property Owner_Flag_Selected As String
        Get
            Owner_Flag_Selected = cls_Owner_Flag
        End Get
        Set(value As String)
            cls_Owner_Flag = value
        End Set
    End Property

    Public Property CountryOrigin_Flag_Selected As String
        Get
            CountryOrigin_Flag_Selected = cls_CountryOrigin_Flag
        End Get
        Set(value As String)
            cls_CountryOrigin_Flag = value
        End Set
    End Property

    Public Property NonStandardPack_Flag_Selected As String
        Get
            NonStandardPack_Flag_Selected = cls_NonStandardPack_Flag
        End Get
        Set(value As String)
            cls_NonStandardPack_Flag = value
        End Set
    End Property

    Public Property PalletCfg_Selected As String
        Get
            PalletCfg_Selected = cls_PalletCfg
        End Get
        Set(value As String)
            cls_PalletCfg = value
        End Set
    End Property

    ''' <summary>
    ''' The category and subcategory fields are stored only; none of the methods below sends them.
    ''' </summary>
    Public Property Category_Selected As String
        Get
            Category_Selected = cls_Category
        End Get
        Set(value As String)
            cls_Category = value
        End Set
    End Property

    Public Property SubCategory_Selected As String
        Get
            SubCategory_Selected = cls_SubCategory
        End Get
        Set(value As String)
            cls_SubCategory = value
        End Set
    End Property

    Public Property SubCategory1_Selected As String
        Get
            SubCategory1_Selected = cls_SubCategory1
        End Get
        Set(value As String)
            cls_SubCategory1 = value
        End Set
    End Property

    Public Property SubCategory2_Selected As String
        Get
            SubCategory2_Selected = cls_SubCategory2
        End Get
        Set(value As String)
            cls_SubCategory2 = value
        End Set
    End Property

    Public Property SubCategory3_Selected As String
        Get
            SubCategory3_Selected = cls_SubCategory3
        End Get
        Set(value As String)
            cls_SubCategory3 = value
        End Set
    End Property


    Public Property SubCategory4_Selected As String
        Get
            SubCategory4_Selected = cls_SubCategory4
        End Get
        Set(value As String)
            cls_SubCategory4 = value
        End Set
    End Property

    Public Property SubCategory5_Selected As String
        Get
            SubCategory5_Selected = cls_SubCategory5
        End Get
        Set(value As String)
            cls_SubCategory5 = value
        End Set
    End Property

    Public Property Tolerance_Selected As String
        Get
            Tolerance_Selected = cls_Tolerance
        End Get
        Set(value As String)
            cls_Tolerance = value
        End Set
    End Property

    Public Property Sample_Selected As String
        Get
            Sample_Selected = cls_Sample
        End Get
        Set(value As String)
            cls_Sample = value
        End Set
    End Property

    Public Property PreAlert_Selected As String
        Get
            PreAlert_Selected = cls_PreAlert
        End Get
        Set(value As String)
            cls_PreAlert = value
        End Set
    End Property

    Public Property NumSerial_Selected As String
        Get
            NumSerial_Selected = cls_NumSerial
        End Get
        Set(value As String)
            cls_NumSerial = value
        End Set
    End Property

    Public Property ShelfLife_Selected As String
        Get
            ShelfLife_Selected = cls_ShelfLife
        End Get
        Set(value As String)
            cls_ShelfLife = value
        End Set
    End Property

    Public Property StackFactor_Selected As String
        Get
            StackFactor_Selected = cls_StackFactor
        End Get
        Set(value As String)
            cls_StackFactor = value
        End Set
    End Property

    Public Property NestingFactor_Selected As String
        Get
            NestingFactor_Selected = cls_NestingFactor
        End Get
        Set(value As String)
            cls_NestingFactor = value
        End Set
    End Property
#End Region


    ''' <summary>
    ''' Replaces the list box contents with the Location column of each row that
    ''' location_available_get returns for the warehouse, zone, location, client and item passed in.
    ''' The optional zone, client and item arguments default to empty strings and are passed as they
    ''' are. The class's own fields are not used.
    ''' </summary>
    Public Sub Loadlocation(ByVal ctlBox As WebControls.ListBox, ByVal Connect As String,
                            ByVal UserID As String, ByVal Warehouse As String,
                            ByVal location As String, Optional ByVal zone As String = "",
                            Optional ByVal Client As String = "", Optional ByVal Item As String = "")

        Dim cn As OdbcConnection
        ' OpenConnection runs before the Try, so an exception from it reaches the caller and the
        ' Finally below does not run.
        cn = OpenConnection(Connect)
        ' The box is cleared before the query, so if the query fails or returns no rows the box
        ' ends up empty instead of keeping old entries.
        ctlBox.Items.Clear()

        Dim dread As OdbcDataReader = Nothing

        Try
            ' The procedure takes these by position: warehouse, zone, location, the fixed values
            ' AVAIL and S, then client and item, each of size 50. Reordering the array changes
            ' what each argument means.
            Dim sqlParms = New sp_Parms() {New sp_Parms(Warehouse, 50),
                                           New sp_Parms(zone, 50),
                                           New sp_Parms(location, 50),
                                           New sp_Parms("AVAIL", 50),
                                           New sp_Parms("S", 50),
                                           New sp_Parms(Client, 50),
                                           New sp_Parms(Item, 50)}
            dread = DBQuery(cn, "location_available_get ", sqlParms, CommandType.StoredProcedure)
            ' If DBQuery returns Nothing, the loop is skipped and the box stays empty.
            If dread IsNot Nothing Then
                While dread.Read
                    ' Each row adds one entry, in the order the procedure returns them, and a
                    ' location that appears twice is added twice.
                    ctlBox.Items.Add(FieldToString(dread("Location")))
                End While
                dread.Close()
            End If

        Catch ex As Exception
            ' The error is shown, not rethrown. If the failure comes part way through the rows,
            ' the entries already added stay in the box.
            Msgbox(Nothing, Nothing, ex.Message)
        Finally
            ' Finally closes the reader before the connection on every path, including after an
            ' exception.
            If dread IsNot Nothing Then
                dread.Close()
            End If
            If cn IsNot Nothing Then
                cn.Close()
                cn.Dispose()
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Sends the pick unit, four measures and quantity of the current client and item to
    ''' product_uom_2_level_update, then keeps the status and message from its first result row. Set
    ''' Client_Selected, Item_Selected, PickUnit_Selected and the ItemHeight, ItemDepth, ItemWidth,
    ''' ItemWeight and ItemQty properties before calling.
    ''' </summary>
    Public Sub ItemUOM2LevelUpdate(ByVal Connect As String, ByVal UserID As String)
        Dim cn As OdbcConnection
        ' The reset below comes after opening, so an exception from OpenConnection leaves the
        ' previous call's status and message in place and reaches the caller.
        cn = OpenConnection(Connect)
        ' A call that fails before the procedure answers reports -1, not an earlier call's result.
        cls_SQLstatus = SQL_Failure : cls_SQLmsg = ""
        Dim dread As OdbcDataReader = Nothing
        Try
            ' Positional order is client, item, pick unit, height, depth, width, weight, quantity,
            ' user, then the fixed Y; the five measures go as Numeric with size 15.
            Dim sqlParms = New sp_Parms() {New sp_Parms(cls_Client, 50),
                                           New sp_Parms(cls_Item, 50),
                                           New sp_Parms(cls_PickUnit, 50),
                                           New sp_Parms(cls_ItemHeight, 15, OdbcType.Numeric),
                                           New sp_Parms(cls_ItemDepth, 15, OdbcType.Numeric),
                                           New sp_Parms(cls_ItemWidth, 15, OdbcType.Numeric),
                                           New sp_Parms(cls_ItemWeight, 15, OdbcType.Numeric),
                                           New sp_Parms(cls_ItemQty, 15, OdbcType.Numeric),
                                           New sp_Parms(UserID, 50),
                                           New sp_Parms("Y", 50)}
            dread = DBQuery(cn, "product_uom_2_level_update ", sqlParms, CommandType.StoredProcedure)
            If dread IsNot Nothing Then
                ' The return value of Read is not checked. If the procedure returns no row,
                ' reading sqlstatus throws and the Catch shows the error. SQLstatus_Selected then
                ' stays -1.
                dread.Read()
                ' If reading sqlmsg fails after this line has run, the new status is kept
                ' alongside the empty message set before the call.
                cls_SQLstatus = FieldToInteger(dread("sqlstatus"))
                cls_SQLmsg = FieldToString(dread("sqlmsg"))
            End If

        Catch ex As Exception
            ' The caller learns of the failure only through SQLstatus_Selected and
            ' SQLmsg_Selected, since nothing is thrown.
            Msgbox(Nothing, Nothing, ex.Message)
        Finally
            If dread IsNot Nothing Then
                dread.Close()
            End If
            ' The connection is closed and disposed after the reader, so no connection outlives
            ' the call.
            If cn IsNot Nothing Then
                cn.Close()
                cn.Dispose()
            End If
        End Try
    End Sub


    ''' <summary>
    ''' Sets the preferred location for the current client and item, for the given warehouse, row
    ''' number and location, through product_prefer_location_update. It shows the procedure's
    ''' messages when the status is negative. It keeps sqlstatus in a local until the call ends and
    ''' never writes cls_SQLmsg.
    ''' </summary>
    Public Sub PreferredLocationUpdate(ByVal Warehouse As String, ByVal iRow As Long, ByVal Location As String,
                                       ByVal Connect As String, ByVal UserID As String)
        ' -1 until the procedure answers, so a call with no reader does not look successful.
        Dim SQLstatus As Long = SQL_Failure

        Dim cn As OdbcConnection
        ' OpenConnection runs before the Try and before the status is published, so an exception
        ' from it reaches the caller and leaves SQLstatus_Selected as it was.
        cn = OpenConnection(Connect)
        Dim dread As OdbcDataReader = Nothing
        Dim SQLmsg As String = ""
        Dim SQLmsg2 As String = ""
        Dim dispmsg As String
        cls_SQLstatus = SQLstatus
        Try
            ' If Client_Selected was never set, cls_Client is Nothing and ToString throws into the
            ' Catch before the procedure runs, leaving the status at -1. iRow goes as Numeric with
            ' size 1, and the other values go as strings of size 50.
            Dim sqlParms = New sp_Parms() {New sp_Parms(cls_Client.ToString, 50),
                                           New sp_Parms(cls_Item, 50),
                                           New sp_Parms(Warehouse, 50),
                                           New sp_Parms(iRow, 1, OdbcType.Numeric),
                                           New sp_Parms(Location, 50),
                                           New sp_Parms(UserID, 50)}
            dread = DBQuery(cn, "product_prefer_location_update ", sqlParms, CommandType.StoredProcedure)
            If dread IsNot Nothing Then
                ' Only the first row is read. Besides sqlstatus and sqlmsg it supplies sqlmsg2,
                ' which may be empty and is handled below.
                dread.Read()
                SQLstatus = FieldToInteger(dread("sqlstatus"))
                SQLmsg = FieldToString(dread("sqlmsg"))
                SQLmsg2 = FieldToString(dread("sqlmsg2"))
            End If

            ' The status is copied whether or not a reader came back. With no reader it is still
            ' -1, which takes the negative branch below and shows an empty message.
            cls_SQLstatus = SQLstatus

            ' Any negative status counts as failure. Zero and positive values finish silently, and
            ' both messages are dropped.
            If SQLstatus < 0 Then
                ' Worked case: with sqlmsg "Location in use" and sqlmsg2 "Row 3", the text shown
                ' is "Location in use" followed by the \r\n - separator and "Row 3". With an empty
                ' sqlmsg2, only sqlmsg is shown.
                If SQLmsg2 <> "" Then
                    SQLmsg2 = "\r\n - " & SQLmsg2
                Else
                    SQLmsg2 = ""
                End If

                dispmsg = SQLmsg & SQLmsg2
                Msgbox(Nothing, Nothing, dispmsg)
                ' Exit Sub inside the Try still runs Finally, so the reader and connection are
                ' closed on this path too.
                Exit Sub
            End If

        Catch ex As Exception
            ' If the exception happens before the status is copied, SQLstatus_Selected stays -1.
            Msgbox(Nothing, Nothing, ex.Message)
        Finally
            If dread IsNot Nothing Then
                dread.Close()
            End If
            ' As in the other methods, the connection is closed and disposed last.
            If cn IsNot Nothing Then
                cn.Close()
                cn.Dispose()
            End If
        End Try


    End Sub


    ''' <summary>
    ''' Deletes the product named by Client_Selected and Item_Selected through delete_product,
    ''' passing the user, and leaves the procedure's status and message in SQLstatus_Selected and
    ''' SQLmsg_Selected. This method does not check the status itself, so the caller must read it.
    ''' </summary>
    Public Sub ItemCodeDelete(ByVal Connect As String, ByVal UserID As String)

        Dim cn As OdbcConnection
        ' An exception from OpenConnection reaches the caller before the reset below runs, so the
        ' previous status and message remain.
        cn = OpenConnection(Connect)
        Dim dread As OdbcDataReader = Nothing
        ' A call that fails before the procedure answers reports -1, not an earlier call's result.
        cls_SQLstatus = SQL_Failure : cls_SQLmsg = ""

        Try
            ' The order is client, item, user. An unset client makes ToString throw into the Catch
            ' before delete_product runs.
            Dim sqlParms = New sp_Parms() {New sp_Parms(cls_Client.ToString, 50),
                                           New sp_Parms(cls_Item, 50),
                                           New sp_Parms(UserID, 50)}

            dread = DBQuery(cn, "delete_product ", sqlParms, CommandType.StoredProcedure)
            If dread IsNot Nothing Then
                ' Only the first row is read. If no row comes back, reading sqlstatus throws into
                ' the Catch and the status stays -1.
                dread.Read()
                cls_SQLstatus = FieldToInteger(dread("sqlstatus"))
                cls_SQLmsg = FieldToString(dread("sqlmsg"))
            End If

        Catch ex As Exception
            ' The error is shown, not thrown. Unless the status line has already run,
            ' SQLstatus_Selected stays at the -1 set before the call.
            Msgbox(Nothing, Nothing, ex.Message)
        Finally
            If dread IsNot Nothing Then
                dread.Close()
            End If
            ' The reader is closed before the connection on every path, including the exception
            ' path.
            If cn IsNot Nothing Then
                cn.Close()
                cn.Dispose()
            End If
        End Try

    End Sub


    ''' <summary>
    ''' Saves the current product through upd_product and leaves its status and message in the SQL
    ''' properties. Only client, item, product class, description, product group, reorder, max
    ''' stock, grade, status, retail, image file, user and brand come from this object; every other
    ''' slot gets an empty string or 0.
    ''' </summary>
    Public Sub ItemCodeUpdate(ByVal Connect As String, ByVal UserID As String)
        Dim cn As OdbcConnection
        ' An exception from OpenConnection reaches the caller before the reset below runs, so the
        ' previous status and message remain.
        cn = OpenConnection(Connect)
        Dim dread As OdbcDataReader = Nothing
        ' A call that fails before the procedure answers reports -1, not an earlier call's result.
        cls_SQLstatus = SQL_Failure : cls_SQLmsg = ""
        Try
            ' The array has 67 entries, bound by position, so each value's place decides which
            ' procedure argument it fills. To send another property, replace the placeholder at
            ' the right position rather than adding an entry, which would shift every later
            ' argument.
            Dim sqlParms = New sp_Parms() {New sp_Parms(cls_Client, 50),
                                           New sp_Parms(cls_Item, 50),
                                           New sp_Parms(cls_ProductClass, 50),
                                           New sp_Parms(cls_ItemDescription, 80),
                                           New sp_Parms("", 50),
                                           New sp_Parms(cls_ProdGrp, 50),
                                           New sp_Parms("", 50),
                                           New sp_Parms("", 50),
                                           New sp_Parms("", 50),
                                           New sp_Parms("", 50),
                                           New sp_Parms("", 50),
                                           New sp_Parms("", 50),
                                           New sp_Parms("", 50),
                                           New sp_Parms(0),
                                           New sp_Parms(cls_Reorder, 20, OdbcType.Numeric),
                                           New sp_Parms(cls_MaxStock, 20, OdbcType.Numeric),
                                           New sp_Parms(0),
                                           New sp_Parms(0),
                                           New sp_Parms(0),
                                           New sp_Parms(0),
                                           New sp_Parms("", 1),
                                           New sp_Parms(0),
                                           New sp_Parms("", 1),
                                           New sp_Parms("", 1),
                                           New sp_Parms("", 1),
                                           New sp_Parms("", 1),
                                           New sp_Parms("", 1),
                                           New sp_Parms("", 1),
                                           New sp_Parms("", 1),
                                           New sp_Parms("", 1),
                                           New sp_Parms("", 1),
                                           New sp_Parms("", 1),
                                           New sp_Parms("", 1),
                                           New sp_Parms("", 1),
                                           New sp_Parms("", 1),
                                           New sp_Parms("", 1),
                                           New sp_Parms("", 1),
                                           New sp_Parms("", 1),
                                           New sp_Parms("", 50),
                                           New sp_Parms("", 50),
                                           New sp_Parms("", 50),
                                           New sp_Parms("", 50),
                                           New sp_Parms("", 50),
                                           New sp_Parms("", 50),
                                           New sp_Parms(cls_Grade, 50),
                                           New sp_Parms("", 50),
                                           New sp_Parms(cls_Status, 50),
                                           New sp_Parms("", 50),
                                           New sp_Parms(0),
                                           New sp_Parms(0),
                                           New sp_Parms(0),
                                           New sp_Parms(cls_Retail, 15, OdbcType.Numeric),
                                           New sp_Parms(0),
                                           New sp_Parms(0),
                                           New sp_Parms("", 50),
                                           New sp_Parms("", 50),
                                           New sp_Parms(0),
                                           New sp_Parms(cls_ImageFile, 50),
                                           New sp_Parms("", 50),
                                           New sp_Parms("", 50),
                                           New sp_Parms("", 50),
                                           New sp_Parms("", 50),
                                           New sp_Parms(UserID, 50),
                                           New sp_Parms(0),
                                           New sp_Parms(0),
                                           New sp_Parms(cls_Brand, 50),
                                           New sp_Parms(0)}
            dread = DBQuery(cn, "upd_product ", sqlParms, CommandType.StoredProcedure)
            If dread IsNot Nothing Then
                ' If upd_product returns no row, reading sqlstatus throws into the Catch and
                ' SQLstatus_Selected stays -1.
                dread.Read()
                ' As in the other updates, only the first row's sqlstatus and sqlmsg are kept, and
                ' any further rows are ignored.
                cls_SQLstatus = FieldToInteger(dread("sqlstatus"))
                cls_SQLmsg = FieldToString(dread("sqlmsg"))
            End If

        Catch ex As Exception
            ' The error is shown, not thrown, so callers should check SQLstatus_Selected after the
            ' call.
            Msgbox(Nothing, Nothing, ex.Message)
        Finally
            If dread IsNot Nothing Then
                dread.Close()
            End If
            ' The connection is closed and disposed last, so every path releases it.
            If cn IsNot Nothing Then
                cn.Close()
                cn.Dispose()
            End If
        End Try
    End Sub

End Class
