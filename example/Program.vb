Imports NodeObject

' Opens a form with a coordinator, a router, a sensor and a ghost node; a click flashes a node.
Module Program

    ''' <summary>
    ''' Each call builds one node and places it 70 pixels right of the previous one, all on the same
    ''' row; for index 2, x = 20 + 70 * 2 = 160.
    ''' </summary>
    Private Sub AddNode(ByVal form As Form, ByVal index As Integer, ByVal label As String, ByVal mac As String, ByVal type As String, ByVal status As Byte)
        Dim node As New Oggetto(10, index)
        node.Name = "OBJ" & index
        node.Location = New Point(20 + 70 * index, 40)
        node.SHORTLabel = label
        node.MAC = mac
        form.Controls.Add(node)
        ' Type must be numeric text. The tests show that a value such as "abc" throws
        ' InvalidCastException.
        node.Type = type
        node.Status = status
        ' The lambda captures this call's own node, so a click flashes only the node that was
        ' clicked.
        AddHandler node.Click, Sub(sender, e) node.FlashObject()
    End Sub

    <STAThread>
    Sub Main()
        Dim form As New Form With {.Text = "NodeObject example", .ClientSize = New Size(310, 130)}
        AddNode(form, 0, "COO", "0013A20040000000", "0", 2)
        AddNode(form, 1, "R1", "0013A20040A1B2C3", "2", 2)
        AddNode(form, 2, "S2", "0013A20040D4E5F6", "1", 3)
        AddNode(form, 3, "G3", "0013A2004012AB34", "5", 1)
        ' Application.Run blocks until the form closes.
        Application.Run(form)
    End Sub

End Module
