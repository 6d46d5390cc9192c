Option Strict On
Option Explicit On

Imports POSMySQL.POSControl

Namespace FrontUtil

    ''' <summary>
    ''' Stand-in for the front utilities' data class: loads what the invoice module shows and uses.
    ''' Devices this machine lacks: the card reader is not set up; the receipt printer appends to
    ''' ReceiptPrinter.txt beside the exe, and an OPOS one holds that file open until released.
    ''' </summary>
    Public Class clsUtilData

        Public Shared POSProfileXMLFile As String
        Public Shared POSPrintReceiptFromOPOS As Boolean
        Friend Shared ProgramFont As Font
        Friend Shared AmountFormat As String
        Friend Shared ShopID, ComputerID, StaffID As Integer
        Friend Shared ShopName, ShopAddress, ShopTaxID, ComputerName, StaffName As String
        Friend Shared VATPercent As Decimal
        Friend Shared CurrentSessionDate As Date
        Private Shared oposPrinter As IO.StreamWriter

        Public Shared Sub SetFontVariable(ByVal sXMLFile As String)
            Dim xmlFile As New AMS.Profile.Xml With {.Name = sXMLFile}
            ProgramFont = New Font(xmlFile.GetValue("FontSetting", "FontName", "Tahoma"), CSng(xmlFile.GetValue("FontSetting", "FontSize", "10")))
        End Sub

        ''' <summary>
        ''' The printer stand-in has no header logo, so the two flags are not used.
        ''' </summary>
        Public Shared Sub SetReceiptPrinterVariableAndHeaderLogo(ByVal sXMLFile As String, ByVal bFlag1 As Boolean, ByVal bFlag2 As Boolean)
            POSPrintReceiptFromOPOS = (New AMS.Profile.Xml With {.Name = sXMLFile}).GetValue("PrinterSetting", "PrintFromOPOS", "0") = "1"
        End Sub

        ''' <summary>
        ''' No card reader here: nothing to set up.
        ''' </summary>
        Public Shared Sub SetMagneticReaderProperty(ByVal dbUtil As CDBUtil, ByVal conn As MySqlConnection)
        End Sub

        Public Shared Sub SetPOSMainProperty(ByVal dbUtil As CDBUtil, ByVal conn As MySqlConnection)
            AmountFormat = "N" & CStr(dbUtil.List("SELECT DecimalDigit FROM posproperty", conn).Rows(0)(0))
        End Sub

        ''' <summary>
        ''' Payment types are not used by the invoice module.
        ''' </summary>
        Public Shared Sub SetPOSComputerPropertyAndPaymentAvailable(ByVal dbUtil As CDBUtil, ByVal conn As MySqlConnection, ByVal iComputerID As Integer, ByVal iStaffID As Integer)
            ComputerID = iComputerID
            ComputerName = CStr(dbUtil.List("SELECT ComputerName FROM computer WHERE ComputerID = @p0", conn, iComputerID).Rows(0)(0))
        End Sub

        Public Shared Sub SetShopPropertyAndOperateTimeVAT(ByVal dbUtil As CDBUtil, ByVal conn As MySqlConnection, ByVal iShopID As Integer, ByVal iComputerID As Integer)
            Dim drShop As DataRow = dbUtil.List("SELECT ShopName, Address, TaxID, VATPercent FROM shop WHERE ShopID = @p0", conn, iShopID).Rows(0)
            ShopID = iShopID
            ShopName = CStr(drShop(0))
            ShopAddress = CStr(drShop(1))
            ShopTaxID = CStr(drShop(2))
            VATPercent = CDec(drShop(3))
        End Sub

        Public Shared Sub SetStaffDetail(ByVal dbUtil As CDBUtil, ByVal conn As MySqlConnection, ByVal iStaffID As Integer)
            StaffID = iStaffID
            StaffName = CStr(dbUtil.List("SELECT StaffName FROM staff WHERE StaffID = @p0", conn, iStaffID).Rows(0)(0))
        End Sub

        ''' <summary>
        ''' The date of the shop's open session; today when none is open.
        ''' </summary>
        Public Shared Sub SetCurrentSessionDate(ByVal dbUtil As CDBUtil, ByVal conn As MySqlConnection, ByVal iShopID As Integer)
            CurrentSessionDate = CDate(dbUtil.List("SELECT IFNULL(MAX(SessionDate), CURDATE()) FROM session WHERE ShopID = @p0 AND CloseTime IS NULL", conn, iShopID).Rows(0)(0))
        End Sub

        Friend Shared Sub PrintReceipt(ByVal sText As String)
            Dim sPrinterFile As String = IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "ReceiptPrinter.txt")
            If oposPrinter Is Nothing Then oposPrinter = New IO.StreamWriter(sPrinterFile, True) With {.AutoFlush = True}
            oposPrinter.Write(sText)
            If Not POSPrintReceiptFromOPOS Then ReleaseOPOSPrinter()
        End Sub

        Public Shared Sub ReleaseOPOSPrinter()
            If oposPrinter IsNot Nothing Then oposPrinter.Close()
            oposPrinter = Nothing
        End Sub
    End Class
End Namespace
