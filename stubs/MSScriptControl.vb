' Plain stand-in for the Windows script control that DirInfo.ProcessFile runs the folder's
' VBScript through; no VBScript engine is to be had here. It runs only what the project's
' scripts need: global assignments, Function ... End Function blocks, and assignments of string
' expressions made of literals and variables joined with &, the function's value being the one
' assigned to its name. Dim lines, comments and functions that are not run pass; any other
' statement raises an error.
Imports System.Collections.Generic
Imports System.Text
Imports System.Text.RegularExpressions

Namespace MSScriptControl

    Public Class ScriptControl

        Private Class ScriptFunction
            Public Parameters As String()
            Public Body As New List(Of String)
        End Class

        ''' <summary>
        ''' Language is never read in this stub: code always goes to the small interpreter below,
        ''' whereas the Windows control hands it to the script engine that Language names.
        ''' </summary>
        Public Language As String
        Private m_colGlobals As New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase)
        Private m_colFunctions As New Dictionary(Of String, ScriptFunction)(StringComparer.OrdinalIgnoreCase)

        Public Sub AddCode(ByVal strCode As String)
            Dim objFunction As ScriptFunction = Nothing
            Dim objMatch As Match

            For Each strLine As String In strCode.Split(ControlChars.Lf)
                strLine = StripComment(strLine).Trim
                objMatch = Regex.Match(strLine, "^(?:(?:Public|Private)\s+)?Function\s+(\w+)\s*\((.*)\)$", RegexOptions.IgnoreCase)
                If objFunction Is Nothing And objMatch.Success Then
                    objFunction = New ScriptFunction
                    objFunction.Parameters = Regex.Split(objMatch.Groups(2).Value.Trim, "\s*,\s*")
                    m_colFunctions(objMatch.Groups(1).Value) = objFunction
                ElseIf objFunction Is Nothing Then
                    Execute(strLine, m_colGlobals)
                ElseIf Regex.IsMatch(strLine, "^End\s+Function$", RegexOptions.IgnoreCase) Then
                    objFunction = Nothing
                Else
                    objFunction.Body.Add(strLine)
                End If
            Next
            If Not objFunction Is Nothing Then
                Throw New Exception("Expected 'End Function'")
            End If
        End Sub

        Public Function Run(ByVal strName As String, ByVal ParamArray arrArgs() As Object) As Object
            Dim objFunction As ScriptFunction
            Dim colLocals As New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase)

            If Not m_colFunctions.TryGetValue(strName, objFunction) Then
                Throw New Exception("Procedure not defined: '" & strName & "'")
            End If
            ' Arguments are paired by position up to the shorter count, so too few or too many
            ' raise no error here, unlike VBScript, which reports a wrong number of arguments.
            For intIndex As Integer = 0 To Math.Min(objFunction.Parameters.Length, arrArgs.Length) - 1
                ' Each argument is turned into a string, unlike VBScript's variants, so the
                ' function's value always comes back as a String.
                colLocals(objFunction.Parameters(intIndex)) = CStr(arrArgs(intIndex))
            Next
            colLocals(strName) = ""
            For Each strLine As String In objFunction.Body
                Execute(strLine, colLocals)
            Next
            Return colLocals(strName)
        End Function

        Private Sub Execute(ByVal strLine As String, ByVal colVariables As Dictionary(Of String, String))
            Dim objMatch As Match
            If strLine.Length = 0 Or Regex.IsMatch(strLine, "^Dim\s", RegexOptions.IgnoreCase) Then Exit Sub
            objMatch = Regex.Match(strLine, "^(\w+)\s*=\s*(.+)$")
            If Not objMatch.Success Then
                Throw New Exception("Statement not supported: " & strLine)
            End If
            colVariables(objMatch.Groups(1).Value) = Evaluate(objMatch.Groups(2).Value, colVariables)
        End Sub

        ''' <summary>
        ''' Joins the literals and variables of an expression such as "a" &amp; strFile &amp; "b".
        ''' </summary>
        Private Function Evaluate(ByVal strExpression As String, ByVal colVariables As Dictionary(Of String, String)) As String
            Dim sbResult As New StringBuilder
            Dim strValue As String = Nothing
            For Each objPart As Match In Regex.Matches(strExpression, "\G\s*(?:""((?:[^""]|"""")*)""|(\w+))\s*(&|$)")
                If objPart.Groups(1).Success Then
                    sbResult.Append(objPart.Groups(1).Value.Replace("""""", """"))
                ElseIf colVariables.TryGetValue(objPart.Groups(2).Value, strValue) OrElse m_colGlobals.TryGetValue(objPart.Groups(2).Value, strValue) Then
                    sbResult.Append(strValue)
                End If
                If objPart.Groups(3).Value.Length = 0 Then Return sbResult.ToString
            Next
            Throw New Exception("Expression not supported: " & strExpression)
        End Function

        Private Function StripComment(ByVal strLine As String) As String
            Dim blnInString As Boolean = False
            For intIndex As Integer = 0 To strLine.Length - 1
                If strLine(intIndex) = """"c Then
                    blnInString = Not blnInString
                ElseIf strLine(intIndex) = "'"c And Not blnInString Then
                    Return strLine.Substring(0, intIndex)
                End If
            Next
            If Regex.IsMatch(strLine, "^\s*Rem(\s|$)", RegexOptions.IgnoreCase) Then Return ""
            Return strLine
        End Function

    End Class

End Namespace
