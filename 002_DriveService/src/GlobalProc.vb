Imports System.IO

Module GlobalProc
    ''' <summary>
    ''' Text number Number of section [Form.Section] in the language file Languages\Language.lng,
    ''' which ships inside DriveService, with %1 to %4 replaced by P1 to P4; "" when it is missing.
    ''' </summary>
    Public Function Translate(ByVal Language As String, ByVal Form As String, ByVal Section As String, ByVal Number As Integer, _
            ByVal P1 As String, ByVal P2 As String, ByVal P3 As String, ByVal P4 As String) As String
        Dim InSection As Boolean = False
        Dim Lines() As String

        Using Reader As New StreamReader(GetType(GlobalProc).Assembly.GetManifestResourceStream("Languages." & Language & ".lng"))
            Lines = Reader.ReadToEnd.Split({vbCrLf, vbLf}, StringSplitOptions.None)
        End Using
        For Each Line As String In Lines
            If Line.StartsWith("[") Then
                InSection = (Line.Trim = "[" & Form & "." & Section & "]")
            ElseIf InSection And Line.StartsWith(Number & "=") Then
                Return Mid(Line, Len(Number & "=") + 1).Replace("%1", P1).Replace("%2", P2).Replace("%3", P3).Replace("%4", P4)
            End If
        Next
        Return ""
    End Function
End Module
