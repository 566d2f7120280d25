''' <summary>
''' Checks that JsonDocument reads keys in text order with numbers, escapes and nested or empty
''' objects, and that non-JSON text, a missing closing brace, a bare word, an unknown escape or
''' trailing text each throw FormatException.
''' </summary>
Public Class JsonTests
    <Fact>
    Sub ReadsPropertiesInOrderWithEscapes()
        Dim jd As New Json.JsonDocument("{ ""level"": 3, ""hints"": ""a \""b\""\n\u00e9"", ""cells"": {""1"": ""0""}, ""e"": {} }")
        Dim pr = jd.Root.Properties
        Assert.Equal({"level", "hints", "cells", "e"}, pr.Select(Function(kv) kv.Key).ToArray())
        Assert.Equal("3", CType(pr(0).Value, Json.JsonNumberNode).Value.ToString)
        Assert.Equal("a ""b""" & vbLf & "é", CType(pr(1).Value, Json.JsonStringNode).Value)
        Assert.Equal("0", CType(CType(pr(2).Value, Json.JsonObjectNode).Properties(0).Value, Json.JsonStringNode).Value)
    End Sub

    <Fact>
    Sub TextThatIsNotJsonThrows()
        Assert.Throws(Of FormatException)(Function() New Json.JsonDocument("<html>Not found</html>"))
        Assert.Throws(Of FormatException)(Function() New Json.JsonDocument("{""uid"": ""x"""))
        ' A bare true gathers no number characters, so ReadValue throws.
        Assert.Throws(Of FormatException)(Function() New Json.JsonDocument("{""ok"": true}"))
        Assert.Throws(Of FormatException)(Function() New Json.JsonDocument("{""a"": ""\q""}"))
        Assert.Throws(Of FormatException)(Function() New Json.JsonDocument("{} {}"))
    End Sub
End Class
