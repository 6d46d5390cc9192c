' Holds process-wide settings and session state shared by the startup module: XML profile file and
' node names, language folder and file names, the database connection and utility object, and the
' computer, shop and staff IDs that are filled in at startup and at login.
Option Strict On
Option Explicit On
Imports MySql.Data.MySqlClient

Module GlobalVariable

    Public FullTaxFullVersion As Boolean
    Public FullTaxLockLanguage As Boolean
    Public Const XML_FRONT_FILENAME As String = "pRoMiSeFrontRes.xml"
    Public Const XML_DATABASENODENAME As String = "FrontDataSetting"
    Public Const XML_FULLTAXSETTINGNODENAME As String = "FullTaxSetting"

    ''' <summary>
    ''' Assigned by the startup connection loop and closed after the login loop ends. WithEvents
    ''' lets handlers subscribe to the connection's events.
    ''' </summary>
    Public WithEvents DefaultConn As MySqlConnection
    Public DefaultDBUtil As POSMySQL.POSControl.CDBUtil
    Public DefaultIPAddress As String = "localhost"
    Public DefaultDBName As String = "POS"
    ''' <summary>
    ''' Replaced from the profile's FullTaxLangID entry when the profile file exists.
    ''' </summary>
    Public DefaultLangID As Integer = 1 'For show message in program
    Public LoginComputerID As Integer
    Public LoginShopID As Integer
    Public LoginStaffID As Integer


    Public Const PERMISSION_FULLTAXINVOICE As Integer = 90


#Region "Language String"
    Friend Const XML_FRONT_LANGFOLDER As String = "Resources\Lang"
    Friend Const XML_LANGFOLDER As String = "Lang"
    Friend Const XML_LANGFILE_FRONTRES As String = "LangFrontRes.xml"
    Friend Const XML_LANGFILE_MODULERES As String = "LangModuleRes.xml"

#End Region
End Module
