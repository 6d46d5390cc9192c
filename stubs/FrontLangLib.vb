Option Strict On
Option Explicit On

Namespace FrontCenterObjectLib

    ''' <summary>
    ''' Stand-in for the front library's language class: a language file holds one Text element a
    ''' caption, with its ID and its text for each language ID (L1 Thai, L2 English). Also lays out
    ''' the stand-ins' dialogs.
    ''' </summary>
    Public Class FrontLangLib

        Public Shared dtLangInfo As DataTable
        Public Shared iLangID As Integer

        Public Shared Function LoadLanguageXmlFile(ByVal sFileName As String) As DataTable
            Dim dsLang As New DataSet
            dsLang.ReadXml(sFileName)
            Return dsLang.Tables("Text")
        End Function

        ''' <summary>
        ''' The caption for iLanguageID, or sID itself when no file is loaded or it lacks the caption.
        ''' </summary>
        Friend Shared Function GetText(ByVal dtLang As DataTable, ByVal sID As String, ByVal iLanguageID As Integer) As String
            If dtLang Is Nothing OrElse Not dtLang.Columns.Contains("L" & iLanguageID) Then Return sID
            For Each drText As DataRow In dtLang.Select("ID='" & sID & "'")
                Return CStr(drText("L" & iLanguageID))
            Next
            Return sID
        End Function

        Friend Shared Sub SetupDialog(ByVal frm As Form, ByVal sTitle As String)
            frm.Text = sTitle
            frm.StartPosition = FormStartPosition.CenterScreen
            frm.AutoSize = True
        End Sub

        Friend Shared Function AddField(ByVal frm As Form, ByVal sCaption As String, ByVal iRow As Integer) As TextBox
            frm.Controls.Add(New Label With {.Text = sCaption, .Left = 10, .Top = 13 + iRow * 30, .Width = 120})
            Dim txtField As New TextBox With {.Left = 135, .Top = 10 + iRow * 30, .Width = 250}
            frm.Controls.Add(txtField)
            Return txtField
        End Function

        Friend Shared Function AddButton(ByVal frm As Form, ByVal sCaption As String, ByVal iRow As Integer, ByVal iColumn As Integer, ByVal result As DialogResult) As Button
            Dim btnAdded As New Button With {.Text = sCaption, .Left = 135 + iColumn * 130, .Top = 10 + iRow * 30, .Width = 120, .Height = 28, .DialogResult = result}
            frm.Controls.Add(btnAdded)
            Return btnAdded
        End Function
    End Class
End Namespace
