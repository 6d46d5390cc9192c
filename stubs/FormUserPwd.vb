Option Strict On
Option Explicit On

Imports FrontCenterObjectLib.FrontLangLib

Namespace FrontCenterObjectLib

    ''' <summary>
    ''' Stand-in for the front library's login form: staff code and password, checked against the
    ''' staff table; OK closes it only on a valid login, with the permission when one is asked for.
    ''' </summary>
    Public Class FormUserPwd
        Inherits Form

        Public Class StaffInfo
            Public iStaffID As Integer
        End Class

        ''' <summary>
        ''' Set by a valid login.
        ''' </summary>
        Public xOutStaffInfo As New StaffInfo
        Private ReadOnly conn As MySqlConnection
        Private ReadOnly dbUtil As POSMySQL.POSControl.CDBUtil
        Private ReadOnly bCheckPermission As Boolean
        Private ReadOnly iPermissionID As Integer

        ''' <summary>
        ''' iShopID, bFlag1 and bFlag2 are not used by this stand-in.
        ''' </summary>
        Public Sub New(ByVal conn As MySqlConnection, ByVal dbUtil As POSMySQL.POSControl.CDBUtil, ByVal iShopID As Integer,
                       ByVal bCheckPermission As Boolean, ByVal iPermissionID As Integer, ByVal bFlag1 As Boolean, ByVal bFlag2 As Boolean)
            Me.conn = conn
            Me.dbUtil = dbUtil
            Me.bCheckPermission = bCheckPermission
            Me.iPermissionID = iPermissionID
            SetupDialog(Me, "")
            Dim txtStaffCode As TextBox = AddField(Me, Caption("StaffCode"), 0)
            Dim txtPassword As TextBox = AddField(Me, Caption("Password"), 1)
            txtPassword.UseSystemPasswordChar = True
            AcceptButton = AddButton(Me, Caption("OK"), 2, 0, DialogResult.None)
            CancelButton = AddButton(Me, Caption("Cancel"), 2, 1, DialogResult.Cancel)
            AddHandler CType(AcceptButton, Button).Click,
                Sub()
                    Dim sMsg As String = CheckLogin(txtStaffCode.Text, txtPassword.Text)
                    If sMsg = "" Then
                        DialogResult = DialogResult.OK
                    Else
                        MessageBox.Show(sMsg, Text, MessageBoxButtons.OK, MessageBoxIcon.Warning)
                    End If
                End Sub
        End Sub

        ''' <summary>
        ''' Returns "" and sets xOutStaffInfo on a valid login, else the message that refuses it.
        ''' </summary>
        Public Function CheckLogin(ByVal sStaffCode As String, ByVal sPassword As String) As String
            Dim dtStaff As DataTable = dbUtil.List("SELECT s.StaffID, p.PermissionID FROM staff s LEFT JOIN rolepermission p " &
                "ON p.RoleID = s.RoleID AND p.PermissionID = @p2 WHERE s.StaffCode = @p0 AND s.StaffPassword = @p1", conn, sStaffCode, sPassword, iPermissionID)
            If dtStaff.Rows.Count = 0 Then Return "Wrong staff code or password."
            If bCheckPermission AndAlso IsDBNull(dtStaff.Rows(0)("PermissionID")) Then Return "This staff has no permission to use full tax invoice."
            xOutStaffInfo.iStaffID = CInt(dtStaff.Rows(0)("StaffID"))
            Return ""
        End Function

        Private Shared Function Caption(ByVal sID As String) As String
            Return GetText(dtLangInfo, sID, iLangID)
        End Function
    End Class
End Namespace
