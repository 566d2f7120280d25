Namespace Json

    ''' <summary>
    ''' Reads a server reply: one JSON object of strings, numbers and nested objects. Anything else
    ''' throws a FormatException.
    ''' </summary>
    Public Class JsonDocument
        ''' <summary>
        ''' Root is set only when the whole text parses, so a JsonDocument that exists always has an
        ''' outer object.
        ''' </summary>
        Public Root As JsonObjectNode
        Private Text As String
        ''' <summary>
        ''' Pos is the cursor shared by every reader; each one starts at Pos and leaves it just past
        ''' what it consumed, so the readers must run in text order.
        ''' </summary>
        Private Pos As Integer

        Public Sub New(ByVal tx As String)
            Me.Text = tx
            Me.Pos = 0
            ' The outer value must be an object, so a reply such as an HTML error page fails at
            ' its first character.
            Me.Root = Me.ReadObject()
            Me.SkipSpace()
            ' Only white space may follow the outer object; with "{} {}" the first object is read
            ' and this check throws at the second brace.
            If Me.Pos < Me.Text.Length Then Throw Me.Fault("end of text")
        End Sub

        ''' <summary>
        ''' The message carries Pos, so it points where reading stopped unless the caller moves Pos
        ''' back first.
        ''' </summary>
        Private Function Fault(ByVal wanted As String) As FormatException
            Return New FormatException("JSON: " & wanted & " expected at position " & Me.Pos.ToString)
        End Function

        Private Sub SkipSpace()
            While Me.Pos < Me.Text.Length AndAlso Char.IsWhiteSpace(Me.Text.Chars(Me.Pos))
                Me.Pos += 1
            End While
        End Sub

        ''' <summary>
        ''' Skips white space and takes ch, or throws.
        ''' </summary>
        Private Sub Expect(ByVal ch As Char)
            Me.SkipSpace()
            If Me.Pos >= Me.Text.Length OrElse Me.Text.Chars(Me.Pos) <> ch Then Throw Me.Fault("'" & ch & "'")
            Me.Pos += 1
        End Sub

        Private Function ReadObject() As JsonObjectNode
            Dim ob As New JsonObjectNode
            Me.Expect("{"c)
            Me.SkipSpace()
            ' An empty object returns here, so the loop below never sees a closing brace in place
            ' of a name.
            If Me.Pos < Me.Text.Length AndAlso Me.Text.Chars(Me.Pos) = "}"c Then
                Me.Pos += 1
                Return ob
            End If
            Do
                ' ReadString expects the quote at Pos itself, so white space before a name is
                ' skipped here.
                Me.SkipSpace()
                Dim nm As String = Me.ReadString()
                Me.Expect(":"c)
                ' Each pair is appended as read, so duplicate names are both kept, in text order.
                ob.Properties.Add(New KeyValuePair(Of String, JsonNode)(nm, Me.ReadValue()))
                Me.SkipSpace()
                ' A comma starts another pair, so a trailing comma sends a closing brace to
                ' ReadString, which throws.
                If Me.Pos < Me.Text.Length AndAlso Me.Text.Chars(Me.Pos) = ","c Then
                    Me.Pos += 1
                Else
                    ' Without a comma the object must end, and Expect below throws if anything
                    ' else follows.
                    Exit Do
                End If
            Loop
            Me.Expect("}"c)
            Return ob
        End Function

        Private Function ReadValue() As JsonNode
            Me.SkipSpace()
            If Me.Pos >= Me.Text.Length Then Throw Me.Fault("a value")
            Dim ch As Char = Me.Text.Chars(Me.Pos)
            If ch = "{"c Then Return Me.ReadObject()
            If ch = """"c Then Return New JsonStringNode(Me.ReadString())
            Dim st As Integer = Me.Pos
            ' Every character that can appear in a number is gathered, and Double.TryParse decides
            ' if the run is one; "3" gives 3.0, while true gathers nothing and fails.
            While Me.Pos < Me.Text.Length AndAlso "+-.0123456789eE".IndexOf(Me.Text.Chars(Me.Pos)) >= 0
                Me.Pos += 1
            End While
            Dim nv As Double
            If Not Double.TryParse(Me.Text.Substring(st, Me.Pos - st), System.Globalization.NumberStyles.Float, System.Globalization.CultureInfo.InvariantCulture, nv) Then
                ' Pos goes back to the token's start, so the message points at the bad value
                ' rather than past it.
                Me.Pos = st
                Throw Me.Fault("a string, number or object")
            End If
            Return New JsonNumberNode(nv)
        End Function

        ''' <summary>
        ''' Reads a quoted string at Pos and decodes its escapes.
        ''' </summary>
        Private Function ReadString() As String
            If Me.Pos >= Me.Text.Length OrElse Me.Text.Chars(Me.Pos) <> """"c Then Throw Me.Fault("a string")
            Me.Pos += 1
            Dim sb As New System.Text.StringBuilder
            Do
                ' Reaching the end before a closing quote throws, so an unterminated string is
                ' never returned.
                If Me.Pos >= Me.Text.Length Then Throw Me.Fault("'""'")
                Dim ch As Char = Me.Text.Chars(Me.Pos)
                Me.Pos += 1
                If ch = """"c Then Return sb.ToString()
                If ch <> "\"c Then
                    sb.Append(ch)
                    Continue Do
                End If
                If Me.Pos >= Me.Text.Length Then Throw Me.Fault("an escape")
                ch = Me.Text.Chars(Me.Pos)
                Me.Pos += 1
                Select Case ch
                    Case "b"c
                        sb.Append(ChrW(8))
                    Case "f"c
                        sb.Append(ChrW(12))
                    Case "n"c
                        sb.Append(ChrW(10))
                    Case "r"c
                        sb.Append(ChrW(13))
                    Case "t"c
                        sb.Append(ChrW(9))
                    Case "u"c
                        Dim cp As Integer
                        If Me.Pos + 4 > Me.Text.Length OrElse Not Integer.TryParse(Me.Text.Substring(Me.Pos, 4), System.Globalization.NumberStyles.AllowHexSpecifier, System.Globalization.CultureInfo.InvariantCulture, cp) Then Throw Me.Fault("four hex digits")
                        sb.Append(ChrW(cp))
                        Me.Pos += 4
                    ' An escaped quote, backslash or slash stands for itself, and any other escape
                    ' letter throws.
                    Case """"c, "\"c, "/"c
                        sb.Append(ch)
                    Case Else
                        Throw Me.Fault("an escape")
                End Select
            Loop
        End Function
    End Class

    Public MustInherit Class JsonNode
    End Class

    ''' <summary>
    ''' Properties keep the order of the text.
    ''' </summary>
    Public Class JsonObjectNode
        Inherits JsonNode
        ''' <summary>
        ''' A List keeps the text's order and any duplicate names, unlike a dictionary.
        ''' </summary>
        Public Properties As New List(Of KeyValuePair(Of String, JsonNode))
    End Class

    Public Class JsonStringNode
        Inherits JsonNode
        Public Value As String
        Public Sub New(ByVal vl As String)
            Me.Value = vl
        End Sub
    End Class

    Public Class JsonNumberNode
        Inherits JsonNode
        Public Value As Double
        Public Sub New(ByVal vl As Double)
            Me.Value = vl
        End Sub
    End Class

End Namespace
