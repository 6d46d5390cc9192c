Option Strict On
Option Explicit On

Namespace FrontUtil

    ''' <summary>
    ''' Stand-in for the front utilities' language class: the captions of the invoice module, from
    ''' LangModuleRes.xml in the language folder.
    ''' </summary>
    Public Class POSLanguageFunction

        Public Shared POSLangID As Integer
        Friend Shared dtModuleLang As DataTable

        Public Shared Sub SetLanguageXMLFile(ByVal sLangFolder As String)
            dtModuleLang = FrontCenterObjectLib.FrontLangLib.LoadLanguageXmlFile(sLangFolder & "LangModuleRes.xml")
        End Sub
    End Class
End Namespace
