Imports NodeObject
Imports Xunit

Public Class OggettoTests

    ''' <summary>
    ''' Reads a private instance field by name through reflection, so tests can check internal state
    ''' such as the icon path and the flash flag. A misspelt name makes GetField return Nothing, and
    ''' the GetValue call then throws.
    ''' </summary>
    Private Shared Function Field(ByVal node As Oggetto, ByVal name As String) As Object
        Return GetType(Oggetto).GetField(name, BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(node)
    End Function

    <Fact>
    Public Sub NewNodeIsA50x50Circle()
        Using node As New Oggetto(10, 1)
            Assert.Equal(New System.Drawing.Size(50, 50), node.Size)
            ' The centre point (25,25) is inside the region and the corner (0,0) is outside it, so
            ' the clipping shape is round rather than the full square.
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
            ' Type is converted to a number when it is set, so text with no number fails instead
            ' of being ignored.
            Assert.Throws(Of InvalidCastException)(Sub() node.Type = "abc")
        End Using
    End Sub

    ' The second status is set after the first: an unknown one (9) keeps the previous icon,
    ' except for the coordinator, which falls back to COO_NORMAL.
    <Theory>
    <InlineData("OBJ0", "2", 3, 3, "COO_YELLOW")>
    <InlineData("OBJ0", "2", 5, 9, "COO_NORMAL")>
    <InlineData("OBJ1", "2", 4, 4, "NET_RED")>
    <InlineData("OBJ1", "2", 2, 9, "NET_GREEN")>
    <InlineData("OBJ1", "1", 3, 3, "NET_SENSOR_YELLOW")>
    <InlineData("OBJ1", "5", 3, 3, "NET_GHOST_RED")>
    Public Sub IconFollowsKindAndStatus(ByVal name As String, ByVal type As String, ByVal status As Byte, ByVal nextStatus As Byte, ByVal icon As String)
        Using node As New Oggetto(10, 1)
            ' The name, not the type, selects the coordinator icons: OBJ0 and OBJ1 share type "2"
            ' yet end up with COO_ and NET_ icons.
            node.Name = name
            node.Type = type
            node.Status = status
            node.Status = nextStatus
            ' Only the tail of the stored path is compared, so the test does not depend on the
            ' base folder.
            Assert.EndsWith("\Icon\" & icon & ".ico", CStr(Field(node, "nomeicona")))
        End Using
    End Sub

    ' The node is shown on a form and read back from the screen: only the MAC is drawn in red.
    <Theory>
    <InlineData("N1", True)>
    <InlineData("COO", False)>
    Public Sub RedrawShowsTheMacInRedUnlessTheLabelIsCOOAndKeepsItWhole(ByVal label As String, ByVal shown As Boolean)
        Using form As New Form With {.StartPosition = FormStartPosition.Manual, .Location = New Point(0, 0)}
            Dim node As New Oggetto(10, 1)
            node.SHORTLabel = label
            node.MAC = "0013A20040A1B2C3"
            form.Controls.Add(node)
            ' Showing the form and pumping its messages puts the node on screen before Type and
            ' Status change.
            form.Show()
            Application.DoEvents()
            node.Type = "2"
            node.Status = 2
            Dim red As Integer = 0
            Using shot As New Bitmap(50, 50)
                Using g As Graphics = Graphics.FromImage(shot)
                    ' Copies the node's 50x50 area from the screen, so the result depends on the
                    ' form being visible and uncovered at the top-left corner.
                    g.CopyFromScreen(node.PointToScreen(Point.Empty), Point.Empty, node.Size)
                End Using
                For x As Integer = 0 To 49
                    For y As Integer = 0 To 49
                        Dim c As Color = shot.GetPixel(x, y)
                        ' A pixel counts as red when its red channel is over 200 and green and
                        ' blue are under 120. For example, (220, 40, 40) counts and (220, 180,
                        ' 180) does not.
                        If c.R > 200 AndAlso c.G < 120 AndAlso c.B < 120 Then red += 1
                    Next
                Next
            End Using
            Assert.Equal(shown, red > 0)
            Assert.Equal("0013A20040A1B2C3", node.MAC)
        End Using
    End Sub

    ' The tick is handled on the control's own thread, so the flash stays set until that thread
    ' pumps its messages.
    <Fact>
    Public Sub FlashLastsOneTickOnTheControlsThread()
        Using node As New Oggetto(10, 1)
            node.Type = "2"
            node.Status = 2
            node.FlashObject()
            ' The sleep blocks the test thread, which owns the control, so no tick can run and the
            ' flag is still set after 300 ms.
            Threading.Thread.Sleep(300)
            Assert.True(CBool(Field(node, "eccita")))
            Dim waited As Integer = 0
            ' Pumps messages every 20 ms until the tick clears the flag. The 3000 ms cap ends the
            ' loop if it never does.
            While CBool(Field(node, "eccita")) AndAlso waited < 3000
                Application.DoEvents()
                Threading.Thread.Sleep(20)
                waited += 20
            End While
            Assert.False(CBool(Field(node, "eccita")))
        End Using
    End Sub

End Class
