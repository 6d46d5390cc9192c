Option Strict On
Option Explicit On

Imports FullTaxInvoice
Imports FrontUtil

''' <summary>
''' Runs the program's jobs against the sample database of stubs/pos.sql, loaded afresh before the
''' tests. Each test starts as main does after a login: settings file, connection, then the loaders.
''' </summary>
Public Class TaxInvoiceTests

    Private ReadOnly sSettingFile As String = IO.Path.Combine(IO.Path.GetTempPath(), "FullTaxInvoiceTests.xml")

    ''' <summary>
    ''' xUnit builds a new instance for each test, so this runs before every test. It deletes the
    ''' settings file first so entries written by an earlier test, such as the language ID, don't
    ''' carry over. The loaders must follow the CallMain step, since they use LoginShopID and
    ''' LoginComputerID, and SaveFullTax needs ShopID, VATPercent, AmountFormat and
    ''' CurrentSessionDate from them.
    ''' </summary>
    Public Sub New()
        IO.File.Delete(sSettingFile)
        WriteSetting("localhost", "pos", "1", "1")
        Assert.True(CallMain("SetDatabaseConnectionAndLoginComputerShopID"))
        clsUtilData.SetPOSMainProperty(DefaultDBUtil, DefaultConn)
        clsUtilData.SetPOSComputerPropertyAndPaymentAvailable(DefaultDBUtil, DefaultConn, LoginComputerID, 1)
        clsUtilData.SetShopPropertyAndOperateTimeVAT(DefaultDBUtil, DefaultConn, LoginShopID, LoginComputerID)
        clsUtilData.SetStaffDetail(DefaultDBUtil, DefaultConn, 1)
        clsUtilData.SetCurrentSessionDate(DefaultDBUtil, DefaultConn, LoginShopID)
    End Sub

    ''' <summary>
    ''' Values pair with the entry names by position, so fewer than four values write only the first
    ''' entries, and more than four would run past asEntry.
    ''' </summary>
    Private Sub WriteSetting(ByVal ParamArray asValue() As String)
        Dim xmlFile As New AMS.Profile.Xml With {.Name = sSettingFile}
        Dim asEntry() As String = {"IPAddress", "DBName", "ComputerID", "ShopID"}
        For i As Integer = 0 To asValue.Length - 1
            xmlFile.SetValue(XML_DATABASENODENAME, asEntry(i), asValue(i))
        Next
    End Sub

    ''' <summary>
    ''' Finds a non-public Shared method of the main module by name and calls it with the settings
    ''' file path. True.Equals gives False for a False result or for Nothing, which is what a Sub
    ''' returns.
    ''' </summary>
    Private Function CallMain(ByVal sMethod As String) As Boolean
        Return True.Equals(GetType(TaxInvoiceMainModule).GetMethod(sMethod, Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Static).Invoke(Nothing, {sSettingFile}))
    End Function

    <Fact>
    Public Sub StartupFallsBackOnBlankAddressAndNonNumericIDs()
        ' A blank address, a numeric ComputerID and a non-numeric ShopID. The assertions below
        ' expect localhost, 3 and 1.
        WriteSetting("", "pos", "3", "shop")
        Assert.True(CallMain("SetDatabaseConnectionAndLoginComputerShopID"))
        Assert.Equal("localhost", DefaultIPAddress)
        Assert.Equal(ConnectionState.Open, DefaultConn.State)
        Assert.Equal(3, LoginComputerID)
        Assert.Equal(1, LoginShopID)
    End Sub

    <Fact>
    Public Sub StartupWritesLanguageID2WhenMissing()
        ' Set to 1 first, so reading 2 afterwards shows the method wrote it, since the constructor
        ' left the file with no language entry.
        DefaultLangID = 1
        CallMain("SetProgamLanguage")
        Assert.Equal(2, DefaultLangID)
        Assert.Equal("2", New AMS.Profile.Xml With {.Name = sSettingFile}.GetValue(XML_FULLTAXSETTINGNODENAME, "FullTaxLangID", ""))
    End Sub

    <Fact>
    Public Sub LoginNeedsTheRightPasswordAndPermission90()
        Using frmLogin As New FrontCenterObjectLib.FormUserPwd(DefaultConn, DefaultDBUtil, LoginShopID, True, PERMISSION_FULLTAXINVOICE, True, True)
            Assert.Equal("Wrong staff code or password.", frmLogin.CheckLogin("manager", "4321"))
            ' The password matches, so a row comes back, but the LEFT JOIN finds no rolepermission
            ' row for this role and the permission, which leaves PermissionID null.
            Assert.Equal("This staff has no permission to use full tax invoice.", frmLogin.CheckLogin("cashier", "1234"))
            ' Refused logins never touch xOutStaffInfo, so iStaffID keeps its default 0.
            Assert.Equal(0, frmLogin.xOutStaffInfo.iStaffID)
            Assert.Equal("", frmLogin.CheckLogin("manager", "1234"))
            Assert.Equal(1, frmLogin.xOutStaffInfo.iStaffID)
        End Using
    End Sub

    <Fact>
    Public Sub InvoicesGetConsecutiveNumbersAndArePrinted()
        ' PrintReceipt appends to this file, so it is deleted first. POSPrintReceiptFromOPOS is
        ' never set here and stays False, so each print closes the file, which lets ReadAllText
        ' open it.
        Dim sPrinterFile As String = IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "ReceiptPrinter.txt")
        IO.File.Delete(sPrinterFile)
        Dim fullTaxModule As New POSFullTaxInvoice.POSFullTaxModule(DefaultDBUtil, DefaultConn, DefaultLangID, False)
        ' Read before saving, so the expected numbers don't depend on invoices other tests have
        ' already stored.
        Dim iNextNo As Integer = CInt(DefaultDBUtil.List("SELECT IFNULL(MAX(FullTaxNo), 0) + 1 FROM fulltaxinvoice", DefaultConn).Rows(0)(0))
        ' Each receipt can be invoiced only once, so these saves pass only on sample data where
        ' R0002 and R0003 have no invoice yet.
        Assert.Equal("", fullTaxModule.SaveFullTax("R0002", "Somchai", "9 Silom Road", "0105559999999"))
        Assert.Equal("", fullTaxModule.SaveFullTax("R0003", "Malee", "", ""))
        Dim dtInvoice As DataTable = DefaultDBUtil.List("SELECT FullTaxNo FROM fulltaxinvoice WHERE ReceiptNo IN ('R0002', 'R0003') ORDER BY ReceiptNo", DefaultConn)
        ' ORDER BY ReceiptNo puts R0002 first, so the numbers must rise in save order.
        Assert.Equal({iNextNo, iNextNo + 1}, {CInt(dtInvoice.Rows(0)(0)), CInt(dtInvoice.Rows(1)(0))})
        Dim sPrinted As String = IO.File.ReadAllText(sPrinterFile)
        ' The space after the number is there because the invoice line goes on with two spaces and
        ' the session date.
        Assert.Contains("Sample Shop" & vbLf & "1 Main Road, Bangkok 10100" & vbLf & "Tax ID 0105551234567" & vbLf & "FULL TAX INVOICE No. " & iNextNo & " ", sPrinted)
        ' With Total 535.50 and VAT 7%: 535.50 × 100 / 107 = 500.467…, which rounds to 500.47, and
        ' VAT = 535.50 − 500.47 = 35.03. VATPercent prints as "7" through "0.##".
        Assert.Contains("Amount before VAT 500.47" & vbLf & "VAT 7% 35.03" & vbLf & "Total 535.50", sPrinted)
    End Sub

    <Fact>
    Public Sub UnknownInvoicedAndNamelessReceiptsAreRefused()
        Dim fullTaxModule As New POSFullTaxInvoice.POSFullTaxModule(DefaultDBUtil, DefaultConn, DefaultLangID, False)
        ' The receipt lookup runs before the name check, so an unknown receipt is refused even
        ' with a name.
        Assert.StartsWith("Receipt R0000 is not found", fullTaxModule.SaveFullTax("R0000", "Somchai", "", ""))
        ' A blank-only name trims to "" and is refused before a number is taken or a row is
        ' written.
        Assert.Equal("Please type the customer's name.", fullTaxModule.SaveFullTax("R0001", " ", "", ""))
        Assert.Equal("", fullTaxModule.SaveFullTax("R0001", "Somchai", "", ""))
        ' The second save finds the stored invoice through the LEFT JOIN. \d+ is used because the
        ' number depends on invoices stored by other tests.
        Assert.Matches("^Receipt R0001 already has full tax invoice No. \d+\.$", fullTaxModule.SaveFullTax("R0001", "Somchai", "", ""))
    End Sub
End Class
