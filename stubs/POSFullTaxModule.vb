' Collects the database address, database name and computer and shop IDs in a first-start dialog,
' prefilled from and saved to the FrontDataSetting section of the profile file. The invoice
' screen's Find button calls FindReceipt, which fills the shared decTotal, decBeforeVAT and decVAT
' fields. Save calls SaveFullTax, which reruns FindReceipt before numbering, so the stored and
' printed amounts belong to the receipt being saved. The invoice number is the shop's highest
' FullTaxNo plus one. VAT is taken out of the total, so a total of 107 at 7% gives 100.00 before
' VAT and 7.00 VAT.
Option Strict On
Option Explicit On

Imports FrontCenterObjectLib.FrontLangLib
Imports FrontUtil.clsUtilData
Imports FrontUtil.POSLanguageFunction

Namespace POSFullTaxInvoice

    ''' <summary>
    ''' Stand-in for the full tax invoice module: the first-start set-up dialog, and the screen that
    ''' issues a full tax invoice for a receipt of the current session, stores it and prints it.
    ''' </summary>
    Public Class POSFullTaxModule

        Private Shared ReadOnly asSettingEntry() As String = {"IPAddress", "DBName", "ComputerID", "ShopID"}
        Private ReadOnly dbUtil As POSMySQL.POSControl.CDBUtil
        Private ReadOnly conn As MySqlConnection
        Private ReadOnly iLangID As Integer
        Private decTotal, decBeforeVAT, decVAT As Decimal
        Private iFullTaxNo As Integer

        ''' <summary>
        ''' bFlag is not used by this stand-in.
        ''' </summary>
        Public Sub New(ByVal dbUtil As POSMySQL.POSControl.CDBUtil, ByVal conn As MySqlConnection, ByVal iLangID As Integer, ByVal bFlag As Boolean)
            Me.dbUtil = dbUtil
            Me.conn = conn
            Me.iLangID = iLangID
        End Sub

        ''' <summary>
        ''' Asks for the database and IDs, prefilled from the settings file; OK writes them there.
        ''' </summary>
        Public Shared Function SetProgramXMLWhenFirstStartProgram() As Boolean
            Dim xmlFile As New AMS.Profile.Xml With {.Name = POSProfileXMLFile}
            Dim aTextBox(3) As TextBox
            Dim iLang As Integer = POSLangID
            Using frm As New Form
                SetupDialog(frm, Caption("Setup", iLang))
                For i As Integer = 0 To 3
                    aTextBox(i) = AddField(frm, Caption(asSettingEntry(i), iLang), i)
                    aTextBox(i).Text = xmlFile.GetValue("FrontDataSetting", asSettingEntry(i), "")
                Next
                frm.AcceptButton = AddButton(frm, Caption("OK", iLang), 4, 0, DialogResult.OK)
                frm.CancelButton = AddButton(frm, Caption("Cancel", iLang), 4, 1, DialogResult.Cancel)
                If frm.ShowDialog() <> DialogResult.OK Then Return False
            End Using
            For i As Integer = 0 To 3
                xmlFile.SetValue("FrontDataSetting", asSettingEntry(i), aTextBox(i).Text)
            Next
            Return True
        End Function

        ''' <summary>
        ''' Shows the invoice screen until it is closed.
        ''' </summary>
        Public Sub FullTaxInvoice()
            Using frm As New Form
                SetupDialog(frm, Caption("FullTaxInvoice", iLangID))
                frm.Font = ProgramFont
                frm.Controls.Add(New Label With {.Left = 10, .Top = 10, .AutoSize = True, .Text = ShopName & " | " &
                    ComputerName & " | " & StaffName & " | " & CurrentSessionDate.ToShortDateString()})
                Dim txtReceiptNo As TextBox = AddField(frm, Caption("ReceiptNo", iLangID), 1)
                Dim btnFind As Button = AddButton(frm, Caption("Find", iLangID), 1, 2, DialogResult.None)
                Dim lblAmount As New Label With {.Left = 135, .Top = 73, .AutoSize = True}
                frm.Controls.Add(lblAmount)
                Dim txtName As TextBox = AddField(frm, Caption("CustomerName", iLangID), 3)
                Dim txtAddress As TextBox = AddField(frm, Caption("CustomerAddress", iLangID), 4)
                Dim txtTaxID As TextBox = AddField(frm, Caption("CustomerTaxID", iLangID), 5)
                Dim btnSave As Button = AddButton(frm, Caption("Save", iLangID), 6, 0, DialogResult.None)
                frm.CancelButton = AddButton(frm, Caption("Close", iLangID), 6, 1, DialogResult.Cancel)
                AddHandler btnFind.Click,
                    Sub()
                        Dim sMsg As String = FindReceipt(txtReceiptNo.Text)
                        lblAmount.Text = If(sMsg = "", Caption("BeforeVAT", iLangID) & " " & decBeforeVAT.ToString(AmountFormat) & "   " & Caption("VAT", iLangID) & " " &
                            decVAT.ToString(AmountFormat) & "   " & Caption("Total", iLangID) & " " & decTotal.ToString(AmountFormat), "")
                        If sMsg <> "" Then MessageBox.Show(sMsg, frm.Text, MessageBoxButtons.OK, MessageBoxIcon.Warning)
                    End Sub
                AddHandler btnSave.Click,
                    Sub()
                        Dim sMsg As String = SaveFullTax(txtReceiptNo.Text, txtName.Text, txtAddress.Text, txtTaxID.Text)
                        If sMsg = "" Then
                            sMsg = "Full tax invoice No. " & iFullTaxNo & " is saved and printed."
                            For Each txtField As TextBox In frm.Controls.OfType(Of TextBox)()
                                txtField.Clear()
                            Next
                            lblAmount.Text = ""
                        End If
                        MessageBox.Show(sMsg, frm.Text)
                    End Sub
                frm.ShowDialog()
            End Using
        End Sub

        ''' <summary>
        ''' Returns "" and sets the amounts when the receipt is of the current session and has no full
        ''' tax invoice yet, else the message that refuses it. VAT is included in the receipt's total.
        ''' </summary>
        Public Function FindReceipt(ByVal sReceiptNo As String) As String
            Dim dtReceipt As DataTable = dbUtil.List("SELECT r.Total, f.FullTaxNo FROM receipt r LEFT JOIN fulltaxinvoice f ON f.ShopID = r.ShopID " &
                "AND f.ReceiptNo = r.ReceiptNo WHERE r.ShopID = @p0 AND r.ReceiptNo = @p1 AND r.SaleDate = @p2", conn, ShopID, sReceiptNo, CurrentSessionDate)
            If dtReceipt.Rows.Count = 0 Then Return "Receipt " & sReceiptNo & " is not found in the session of " & CurrentSessionDate.ToShortDateString() & "."
            If Not IsDBNull(dtReceipt.Rows(0)("FullTaxNo")) Then Return "Receipt " & sReceiptNo & " already has full tax invoice No. " & CStr(dtReceipt.Rows(0)("FullTaxNo")) & "."
            decTotal = CDec(dtReceipt.Rows(0)("Total"))
            decBeforeVAT = Math.Round(decTotal * 100 / (100 + VATPercent), 2)
            decVAT = decTotal - decBeforeVAT
            Return ""
        End Function

        ''' <summary>
        ''' Returns "" when the invoice is numbered, stored and printed, else the message that refuses it.
        ''' </summary>
        Public Function SaveFullTax(ByVal sReceiptNo As String, ByVal sCustomerName As String, ByVal sCustomerAddress As String, ByVal sCustomerTaxID As String) As String
            Dim sMsg As String = FindReceipt(sReceiptNo)
            If sMsg = "" AndAlso sCustomerName.Trim() = "" Then sMsg = "Please type the customer's name."
            If sMsg <> "" Then Return sMsg
            iFullTaxNo = CInt(dbUtil.List("SELECT IFNULL(MAX(FullTaxNo), 0) + 1 FROM fulltaxinvoice WHERE ShopID = @p0", conn, ShopID).Rows(0)(0))
            dbUtil.List("INSERT INTO fulltaxinvoice (ShopID, FullTaxNo, ReceiptNo, CustomerName, CustomerAddress, CustomerTaxID, StaffID, ComputerID, InvoiceDate) " &
                "VALUES (@p0, @p1, @p2, @p3, @p4, @p5, @p6, @p7, @p8)", conn, ShopID, iFullTaxNo, sReceiptNo, sCustomerName,
                sCustomerAddress, sCustomerTaxID, StaffID, ComputerID, CurrentSessionDate)
            PrintReceipt(String.Join(vbLf, ShopName, ShopAddress, "Tax ID " & ShopTaxID,
                "FULL TAX INVOICE No. " & iFullTaxNo & "  " & CurrentSessionDate.ToShortDateString(), "Receipt " & sReceiptNo,
                "Customer " & sCustomerName, sCustomerAddress, "Tax ID " & sCustomerTaxID,
                "Amount before VAT " & decBeforeVAT.ToString(AmountFormat), "VAT " & VATPercent.ToString("0.##") & "% " & decVAT.ToString(AmountFormat),
                "Total " & decTotal.ToString(AmountFormat), "Staff " & StaffName & "  " & ComputerName, "", ""))
            Return ""
        End Function

        Private Shared Function Caption(ByVal sID As String, ByVal iLang As Integer) As String
            Return GetText(dtModuleLang, sID, iLang)
        End Function
    End Class
End Namespace
