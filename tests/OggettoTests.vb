Imports NodeObject
Imports Xunit

Public Class OggettoTests

    Private Shared Function Field(ByVal node As Oggetto, ByVal name As String) As Object
        Return GetType(Oggetto).GetField(name, BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(node)
    End Function

    <Fact>
    Public Sub NewNodeIsA50x50Circle()
        Using node As New Oggetto(10, 1)
            Assert.Equal(New System.Drawing.Size(50, 50), node.Size)
            Assert.True(node.Region.IsVisible(25, 25))
            Assert.False(node.Region.IsVisible(0, 0))
        End Using
    End Sub

    <Fact>
    Public Sub LogicIDLabelStoresZeroForEmptyAndNothing()
        Using node As New Oggetto(10, 1)
            node.LogicIDLabel = ""
            Assert.Equal("0", node.LogicIDLabel)
            node.LogicIDLabel = "7"
            node.LogicIDLabel = Nothing
            Assert.Equal("0", node.LogicIDLabel)
        End Using
    End Sub

    <Fact>
    Public Sub TypeThatIsNotANumberThrows()
        Using node As New Oggetto(10, 1)
            Assert.Throws(Of InvalidCastException)(Sub() node.Type = "abc")
        End Using
    End Sub

End Class
