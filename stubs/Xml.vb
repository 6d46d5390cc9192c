Option Strict On
Option Explicit On

Namespace AMS.Profile

    ''' <summary>
    ''' Stand-in for the third-party AMS.Profile settings-file class: a plain XML file whose root
    ''' holds one element a section, each holding one element an entry with its value as text.
    ''' </summary>
    Public Class Xml

        Public Property Name As String

        ''' <summary>
        ''' The entry's value, or sDefault when the file, section or entry is missing.
        ''' </summary>
        Public Function GetValue(ByVal sSection As String, ByVal sEntry As String, ByVal sDefault As String) As String
            Dim xEntry As System.Xml.XmlNode = FindEntry(sSection, sEntry)
            Return If(xEntry Is Nothing, sDefault, xEntry.InnerText)
        End Function

        Public Function HasEntry(ByVal sSection As String, ByVal sEntry As String) As Boolean
            Return FindEntry(sSection, sEntry) IsNot Nothing
        End Function

        ''' <summary>
        ''' Writes the entry, creating the file, section and entry as needed.
        ''' </summary>
        Public Sub SetValue(ByVal sSection As String, ByVal sEntry As String, ByVal sValue As String)
            Dim xDoc As System.Xml.XmlDocument = Load()
            If xDoc.DocumentElement Is Nothing Then xDoc.AppendChild(xDoc.CreateElement("profile"))
            Dim xSection As System.Xml.XmlNode = xDoc.DocumentElement(sSection)
            If xSection Is Nothing Then xSection = xDoc.DocumentElement.AppendChild(xDoc.CreateElement(sSection))
            If xSection(sEntry) Is Nothing Then xSection.AppendChild(xDoc.CreateElement(sEntry))
            xSection(sEntry).InnerText = sValue
            xDoc.Save(Name)
        End Sub

        Private Function Load() As System.Xml.XmlDocument
            Dim xDoc As New System.Xml.XmlDocument
            If IO.File.Exists(Name) Then xDoc.Load(Name)
            Return xDoc
        End Function

        Private Function FindEntry(ByVal sSection As String, ByVal sEntry As String) As System.Xml.XmlNode
            Return Load().SelectSingleNode("/*/" & sSection & "/" & sEntry)
        End Function
    End Class
End Namespace
