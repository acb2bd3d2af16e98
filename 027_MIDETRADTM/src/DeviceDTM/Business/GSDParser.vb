' Reads GSD text held in a string and indexes its module blocks by hex code, so a module's type ID
' can be looked up from that code. The constructor splits the text into lines and finds each line
' starting with "Module". It hands the lines from there up to the next "EndModule" line to
' PBModule, which pulls the name, hex code and type ID out of them.
Namespace DeviceDTM.Business
    Public Class GSDParser
        Private m_ModuleList As Collection = New Collection

        Public Sub New(ByVal gsdFile As String)
            ' Lines are split on line feed only, so with CRLF files each line keeps a trailing
            ' carriage return, which the module's hex code and type ID drop.
            Dim fileLines() As String = gsdFile.Split(Chr(&HA))
            ' Scanning starts at the second line; lines inside a block are scanned too, but only
            ' one beginning with "Module" at column 0 opens a block.
            For i As Integer = 1 To fileLines.Length - 1
                If fileLines(i).Length > 0 AndAlso fileLines(i)(0) <> ";" _
                        AndAlso fileLines(i).IndexOf("Module") = 0 Then
                    Dim moduleEntry As New PBModule(GetModuleInfo(fileLines, i))
                    ' The hex code is the collection key, so two modules with the same code make
                    ' Add throw and abort the parse.
                    m_ModuleList.Add(moduleEntry, moduleEntry.HexValue)
                End If
            Next
        End Sub

        Private Function GetModuleInfo(ByVal gsdFileLines() As String, ByVal startIndex As Integer) As String()
            Dim moduleInfo As List(Of String) = New List(Of String)

            Dim i As Integer = startIndex
            ' The EndModule line itself is excluded; the block's first entry is always the Module
            ' line at startIndex.
            While Not gsdFileLines(i).IndexOf("EndModule") = 0
                moduleInfo.Add(gsdFileLines(i))
                i += 1
            End While

            Return moduleInfo.ToArray
        End Function

        Public Function GetModuleTypeId(ByVal moduleHexCode As String) As String
            Dim moduleId As String = String.Empty

            ' Collection keys compare without regard to case; an unknown code makes the lookup
            ' throw rather than return the empty string.
            moduleId = CType(m_ModuleList(moduleHexCode), PBModule).ModuleTypeId

            Return moduleId
        End Function
    End Class

    Public Class PBModule
        Private _Name As String
        Private _ModuleTypeId As String
        Private _HexValue As String

        Public Sub New(ByVal moduleInfo() As String)
            _Name = GetName(moduleInfo)
            _ModuleTypeId = GetModuleTypeId(moduleInfo)
            _HexValue = GetHexValue(moduleInfo)
        End Sub

        Private Function GetName(ByVal moduleInfo() As String) As String
            ' Takes the text between the first and last double quote of the Module line, e.g.
            ' Module = "Out 1" 0x20 gives Out 1.
            Return moduleInfo(0).Substring(moduleInfo(0).IndexOf("""") + 1, _
                moduleInfo(0).LastIndexOf("""") - moduleInfo(0).IndexOf("""") - 1)
        End Function

        Private Function GetModuleTypeId(ByVal moduleInfo() As String) As String
            ' The type ID is the second line of the block.
            Return moduleInfo(1).TrimEnd(Chr(&HD))
        End Function

        Private Function GetHexValue(ByVal moduleInfo() As String) As String
            ' Uses the first space-separated token starting with 0x: "0x20," becomes "20" once the
            ' prefix, commas and a trailing carriage return are removed; Nothing when no such
            ' token exists.
            Dim parts() As String = moduleInfo(0).Split(Char.Parse(" "))
            For i As Integer = 0 To parts.Length - 1
                If parts(i).IndexOf("0x") = 0 Then
                    Return parts(i).Replace("0x", "").Replace(",", "").TrimEnd(Chr(&HD))
                End If
            Next
            Return Nothing
        End Function

        Public ReadOnly Property Name() As String
            Get
                Return _Name
            End Get
        End Property

        Public ReadOnly Property ModuleTypeId() As String
            Get
                Return _ModuleTypeId
            End Get
        End Property

        Public ReadOnly Property HexValue() As String
            Get
                Return _HexValue
            End Get
        End Property
    End Class
End Namespace
