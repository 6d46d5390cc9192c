' Starts the full tax invoice program. It reads the language and database settings from the front
' XML profile in the startup folder, connects to the database, and then repeats a login dialog
' that checks the PERMISSION_FULLTAXINVOICE permission. After each successful login it loads the
' shop, computer, staff and session settings and runs the invoice module. Cancelling the login
' ends the loop, closes the connection and releases the OPOS printer when receipts print through
' OPOS. SetProgamLanguage runs before the connection is made, so DefaultLangID is already set when
' the login dialog first shows.
Option Strict On
Option Explicit On

Module TaxInvoiceMainModule

    ''' <summary>
    ''' Any exception from the startup sequence or the login loop is caught once at the end, shown
    ''' in a single error box, and ends the program.
    ''' </summary>
    <STAThread()> _
    Public Sub main()
        Try


            Dim LoginFrm As FrontCenterObjectLib.FormUserPwd

            Application.EnableVisualStyles()
            Application.DoEvents()

            'Get From Setting in some of this value
            GlobalVariable.FullTaxFullVersion = True
            GlobalVariable.FullTaxLockLanguage = True
            ' With a startup path of C:\App, this gives C:\App\ followed by the XML_FRONT_FILENAME
            ' name. The same path feeds the language, connection and settings loads.
            Dim sFrontFilename As String = System.Windows.Forms.Application.StartupPath & System.IO.Path.DirectorySeparatorChar & GlobalVariable.XML_FRONT_FILENAME
            Call SetProgamLanguage(sFrontFilename)

            ' False means the user abandoned setup or the second connection attempt failed, so the
            ' program ends without showing the login dialog.
            If Not SetDatabaseConnectionAndLoginComputerShopID(sFrontFilename) Then
                Return
            End If

            ' ********************
            ' *** Login To Use ***
            ' ********************
            Do While True
                ' A new dialog is built on each pass because the previous one is disposed after it
                ' closes. It receives the open connection, the shop ID and the required
                ' permission.
                LoginFrm = New FrontCenterObjectLib.FormUserPwd(DefaultConn, DefaultDBUtil, LoginShopID, True, GlobalVariable.PERMISSION_FULLTAXINVOICE, True, True)
                LoginFrm.Text = "Login To Use FullTax Invoice"
                LoginFrm.ShowInTaskbar = True

                ' Cancel is the only way out of the loop. Any other result counts as a login, and
                ' the staff ID is read before the form is disposed.
                If LoginFrm.ShowDialog = Windows.Forms.DialogResult.Cancel Then
                    LoginFrm.Dispose()
                    Exit Do
                Else
                    LoginStaffID = LoginFrm.xOutStaffInfo.iStaffID
                    LoginFrm.Dispose()
                    '******************************************************************************************************
                    ' *** First Time Load Every Information - Program need to get every information before start Program
                    '******************************************************************************************************
                    FrontUtil.clsUtilData.SetFontVariable(sFrontFilename)
                    FrontUtil.clsUtilData.SetReceiptPrinterVariableAndHeaderLogo(sFrontFilename, True, False)
                    FrontUtil.clsUtilData.SetMagneticReaderProperty(GlobalVariable.DefaultDBUtil, GlobalVariable.DefaultConn)
                    FrontUtil.clsUtilData.SetPOSMainProperty(GlobalVariable.DefaultDBUtil, GlobalVariable.DefaultConn)
                    ' These loads run again after every login, so a different staff member gets
                    ' their own staff and session data. They need LoginComputerID and LoginShopID
                    ' from the profile and LoginStaffID from the dialog.
                    FrontUtil.clsUtilData.SetPOSComputerPropertyAndPaymentAvailable(GlobalVariable.DefaultDBUtil, GlobalVariable.DefaultConn, LoginComputerID, LoginStaffID)
                    FrontUtil.clsUtilData.SetShopPropertyAndOperateTimeVAT(GlobalVariable.DefaultDBUtil, GlobalVariable.DefaultConn, GlobalVariable.LoginShopID, GlobalVariable.LoginComputerID)
                    FrontUtil.clsUtilData.SetStaffDetail(GlobalVariable.DefaultDBUtil, GlobalVariable.DefaultConn, GlobalVariable.LoginStaffID)
                    FrontUtil.clsUtilData.SetCurrentSessionDate(GlobalVariable.DefaultDBUtil, GlobalVariable.DefaultConn, GlobalVariable.LoginShopID)

                    ' A new module is created for each login. When FullTaxInvoice returns, the
                    ' loop shows the login dialog again.
                    Dim fullTaxInvoiceModule As New POSFullTaxInvoice.POSFullTaxModule(GlobalVariable.DefaultDBUtil, GlobalVariable.DefaultConn, GlobalVariable.DefaultLangID, False)
                    fullTaxInvoiceModule.FullTaxInvoice()
                End If
            Loop

            ' Reached only after the login is cancelled.
            GlobalVariable.DefaultConn.Close()
            If FrontUtil.clsUtilData.POSPrintReceiptFromOPOS Then
                FrontUtil.clsUtilData.ReleaseOPOSPrinter()
            End If

        Catch ex As Exception
            MessageBox.Show("Can not Start Program." & vbLf & ex.ToString, "Error When Open Program", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    ''' <summary>
    ''' Points the shared profile path at the file and runs the first-start setup if the file is
    ''' missing. It then tries to connect at most twice, rerunning setup between the attempts so
    ''' that corrected settings are reread on the second pass.
    ''' </summary>
    Private Function SetDatabaseConnectionAndLoginComputerShopID(ByVal xmlFileName As String) As Boolean
        Dim bHasConnection As Boolean
        Dim i As Integer
        Dim xmlFile As New AMS.Profile.Xml
        Dim sValue As String

        'Ref file
        FrontUtil.clsUtilData.POSProfileXMLFile = xmlFileName

        If Not IO.File.Exists(xmlFileName) Then
            MessageBox.Show("Can not find XML for FullTax Invoice Program. Program will go to setting config first.", "Set Config Program", MessageBoxButtons.OK, MessageBoxIcon.Information)
            If Not POSFullTaxInvoice.POSFullTaxModule.SetProgramXMLWhenFirstStartProgram() Then
                Return False
            End If
        End If
        xmlFile.Name = xmlFileName

        'Test Connection 2 times
        For i = 1 To 2
            ' Blank entries count as empty after Trim and fall back to localhost. The database
            ' name falls back the same way to promise.
            GlobalVariable.DefaultIPAddress = Trim(xmlFile.GetValue(GlobalVariable.XML_DATABASENODENAME, "IPAddress", "localhost"))
            If GlobalVariable.DefaultIPAddress = "" Then
                GlobalVariable.DefaultIPAddress = "localhost"
            End If

            GlobalVariable.DefaultDBName = Trim(xmlFile.GetValue(GlobalVariable.XML_DATABASENODENAME, "DBName", "promise"))
            If GlobalVariable.DefaultDBName = "" Then
                GlobalVariable.DefaultDBName = "promise"
            End If

            'establish connection in Database Utilities via Connection pool provided
            GlobalVariable.DefaultDBUtil = New POSMySQL.POSControl.CDBUtil

            Try
                GlobalVariable.DefaultConn = GlobalVariable.DefaultDBUtil.EstablishConnection(GlobalVariable.DefaultIPAddress, GlobalVariable.DefaultDBName)
                bHasConnection = True
            Catch ex As Exception
                MessageBox.Show("Connection Error." & ex.ToString, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
                bHasConnection = False
            End Try

            'Check Connection
            If bHasConnection Then
                Exit For
            Else
                'Can Not Connect to Database, Please Relogin
                If i = 2 Then 'check Twice time
                    Return False
                Else
                    If Not POSFullTaxInvoice.POSFullTaxModule.SetProgramXMLWhenFirstStartProgram() Then
                        Return False
                    End If

                End If
            End If
        Next

        'Set LoginComputerID and Login ShopID
        sValue = xmlFile.GetValue(GlobalVariable.XML_DATABASENODENAME, "ComputerID", "")
        ' A missing or non-numeric ID falls back to 1. IsNumeric accepts decimals and CInt rounds
        ' them, so "3.5" gives 4 and "abc" gives 1.
        If Not IsNumeric(sValue) Then
            sValue = "1"
        End If
        GlobalVariable.LoginComputerID = CInt(sValue)

        sValue = xmlFile.GetValue(GlobalVariable.XML_DATABASENODENAME, "ShopID", "")
        If Not IsNumeric(sValue) Then
            sValue = "1"
        End If
        GlobalVariable.LoginShopID = CInt(sValue)

        Return True
    End Function

    ''' <summary>
    ''' Reads FullTaxLangID from the profile, writing 2 into it when the entry is absent, and stores
    ''' the value in DefaultLangID. If the profile file is missing, the module default of 1 stays.
    ''' </summary>
    Private Sub SetProgamLanguage(ByVal xmlFileName As String)
        Dim sLangXmlFolder As String
        Dim bIsFound As Boolean
        Dim sLangFrontResFile As String
        Dim xmlFile As New AMS.Profile.Xml
        Dim sValue As String

        'Get langID From XML File
        If IO.File.Exists(xmlFileName) Then
            xmlFile.Name = xmlFileName

            If Not xmlFile.HasEntry(XML_FULLTAXSETTINGNODENAME, "FullTaxLangID") Then
                xmlFile.SetValue(XML_FULLTAXSETTINGNODENAME, "FullTaxLangID", "2")
            End If

            sValue = xmlFile.GetValue(XML_FULLTAXSETTINGNODENAME, "FullTaxLangID", "2") 'First Time is english

            ' A non-numeric entry such as "en" is treated as 2 rather than failing in CInt.
            If Not IsNumeric(sValue) Then
                sValue = "2"
            End If
            GlobalVariable.DefaultLangID = CInt(sValue)
        End If

        'Language
        sLangXmlFolder = System.Windows.Forms.Application.StartupPath & System.IO.Path.DirectorySeparatorChar & GlobalVariable.XML_FRONT_LANGFOLDER & System.IO.Path.DirectorySeparatorChar

        ' Prefers the Resources\Lang folder under the startup path. Otherwise it uses Lang and
        ' creates it if needed, so a folder always exists even when the language file does not.
        If IO.Directory.Exists(sLangXmlFolder) Then
            bIsFound = True
        Else
            bIsFound = False
        End If

        If bIsFound = False Then
            sLangXmlFolder = System.Windows.Forms.Application.StartupPath & System.IO.Path.DirectorySeparatorChar & GlobalVariable.XML_LANGFOLDER & System.IO.Path.DirectorySeparatorChar

            If Not IO.Directory.Exists(sLangXmlFolder) Then
                IO.Directory.CreateDirectory(sLangXmlFolder)
            End If
        End If
        sLangFrontResFile = sLangXmlFolder & GlobalVariable.XML_LANGFILE_FRONTRES

        ' Without the front language file, neither language library is loaded or given the
        ' language ID.
        If System.IO.File.Exists(sLangFrontResFile) Then
            FrontCenterObjectLib.FrontLangLib.dtLangInfo = FrontCenterObjectLib.FrontLangLib.LoadLanguageXmlFile(sLangFrontResFile)
            FrontCenterObjectLib.FrontLangLib.iLangID = GlobalVariable.DefaultLangID

            FrontUtil.POSLanguageFunction.SetLanguageXMLFile(sLangXmlFolder)
            FrontUtil.POSLanguageFunction.POSLangID = GlobalVariable.DefaultLangID
        End If

    End Sub

End Module
