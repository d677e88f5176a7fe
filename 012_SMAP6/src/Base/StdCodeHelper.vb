Imports System.Collections.Specialized
Imports System.Xml
Imports AlleVia.Common
Imports AlleVia.Common.Streams

Namespace Base
    ''' <summary>
    ''' The standard part-type codes ("11.1.2.3", "7.1.2.3.1", "A.2", ...) with their texts per
    ''' language, catalogue and characteristics, read from StdCodes.xml (built into this assembly).
    ''' A code below a top node takes the top node's catalogue and the characteristics of its
    ''' nearest node that names some.
    ''' </summary>
    Public NotInheritable Class StdCodeHelper
        Private Const SEPARATOR As Char = "."c
        Private Shared m_Nodes As Dictionary(Of String, XmlElement)
        Private Shared m_Codes As List(Of String)

        Private Sub New()
        End Sub

        ''' <summary>Reads the nodes by code, and the codes in the file's order.</summary>
        Private Shared Sub Load()
            Dim doc As New XmlDocument
            Using s As IO.Stream = GetType(StdCodeHelper).Assembly.GetManifestResourceStream("SMAP6.Base.StdCodes.xml")
                doc.Load(s)
            End Using
            m_Nodes = New Dictionary(Of String, XmlElement)
            m_Codes = New List(Of String)
            For Each e As XmlElement In doc.DocumentElement.SelectNodes("Node")
                m_Nodes.Add(e.GetAttribute("Code"), e)
                m_Codes.Add(e.GetAttribute("Code"))
            Next
        End Sub

        Private Shared ReadOnly Property Nodes As Dictionary(Of String, XmlElement)
            Get
                If m_Nodes Is Nothing Then Load()
                Return m_Nodes
            End Get
        End Property

        Private Shared ReadOnly Property Codes As List(Of String)
            Get
                If m_Nodes Is Nothing Then Load()
                Return m_Codes
            End Get
        End Property

        ''' <summary>"7.1.2.3.1" gives "7".</summary>
        Public Shared Function GetTopNode(ByVal code As String) As String
            Return code.Split(SEPARATOR)(0)
        End Function

        ''' <summary>"A.3" gives "3".</summary>
        Public Shared Function GetNodeEnd(ByVal code As String) As String
            Return code.Substring(code.LastIndexOf(SEPARATOR) + 1)
        End Function

        ''' <summary>The node's text in the database language (with bWithCode after its code); Nothing for an unknown code.</summary>
        Public Shared Function GetNodeText(ByVal code As String, ByVal bWithCode As Boolean) As String
            Return GetNodeText(code, bWithCode, Core.DbLanguage)
        End Function

        ''' <summary>The text in lang, else in the default language, else the first one.</summary>
        Private Shared Function GetNodeText(ByVal code As String, ByVal bWithCode As Boolean, ByVal lang As Language) As String
            If code Is Nothing OrElse Not Nodes.ContainsKey(code) Then Return Nothing
            If lang = Language.Empty Then lang = Core.DbLanguage
            Dim t As XmlNode = Nodes(code).SelectSingleNode("Text[@Lang='" & lang.ToString & "']")
            If t Is Nothing Then t = Nodes(code).SelectSingleNode("Text[@Lang='" & Settings.DefaultLanguage.ToString & "']")
            If t Is Nothing Then t = Nodes(code).SelectSingleNode("Text")
            Dim s As String = If(t Is Nothing, code, t.InnerText)
            Return If(bWithCode, code & " " & s, s)
        End Function

        ''' <summary>
        ''' Text to code of the top node (first) and of every code below it, in the catalogue's
        ''' order; empty for an unknown top code.
        ''' </summary>
        Public Shared Function GetPartTypesByTopCode(ByVal topCode As String, ByVal bWithCode As Boolean, ByVal lang As Language) As OrderedDictionary
            Dim od As New OrderedDictionary
            If Not Nodes.ContainsKey(topCode) Then Return od
            od.Add(GetNodeText(topCode, bWithCode, lang), topCode)
            For Each code As String In Codes
                If code.StartsWith(topCode & SEPARATOR) Then od.Add(GetNodeText(code, bWithCode, lang), code)
            Next
            Return od
        End Function

        ''' <summary>Text to code of the part types below the top nodes of the catalogue, in the catalogue's order.</summary>
        Public Shared Function GetPartTypesByCatalog(ByVal catalog As CATALOG_ID, ByVal bWithCode As Boolean, ByVal lang As Language) As OrderedDictionary
            Dim od As New OrderedDictionary
            For Each code As String In Codes
                If code.Contains(SEPARATOR) AndAlso GetCatalogFromPartType(code) = catalog Then od.Add(GetNodeText(code, bWithCode, lang), code)
            Next
            Return od
        End Function

        ''' <summary>The catalogue of the code's top node; USER when it names none.</summary>
        Public Shared Function GetCatalogFromPartType(ByVal code As String) As CATALOG_ID
            Dim top As String = GetTopNode(code)
            If Not Nodes.ContainsKey(top) OrElse Not Nodes(top).HasAttribute("Catalog") Then Return CATALOG_ID.USER
            Return CType(CInt(Nodes(top).GetAttribute("Catalog")), CATALOG_ID)
        End Function

        ''' <summary>The characteristics (property GUIDs) of the nearest node along the code that names some.</summary>
        Public Shared Function GetChars(ByVal code As String) As List(Of String)
            Dim chars As New List(Of String)
            Do While Not String.IsNullOrEmpty(code)
                If Nodes.ContainsKey(code) AndAlso Nodes(code).HasAttribute("Chars") Then
                    chars.AddRange(Nodes(code).GetAttribute("Chars").Split(New Char() {";"c}, StringSplitOptions.RemoveEmptyEntries))
                    Exit Do
                End If
                code = If(code.Contains(SEPARATOR), code.Substring(0, code.LastIndexOf(SEPARATOR)), String.Empty)
            Loop
            Return chars
        End Function
    End Class
End Namespace
